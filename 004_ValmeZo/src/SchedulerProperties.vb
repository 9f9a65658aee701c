''' <summary>
''' Scheduler display settings, defaulting to the Month view and the StartEnd representation mode.
''' </summary>
Public Class SchedulerProperties
  Implements ISchedulerProperties
  Sub New()
    Me.View = SchedulerViewType.Month
    Me.RepresentationMode = SchedulerRepresentationMode.StartEnd
  End Sub

  Public Property View As SchedulerViewType Implements ISchedulerProperties.View
  Public Property RepresentationMode As SchedulerRepresentationMode Implements ISchedulerProperties.RepresentationMode
End Class
