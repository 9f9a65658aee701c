''' <summary>
''' Scheduler display settings: a representation mode and a view type.
''' </summary>
<Sql.SDL("SCHEDULER PROPERTIES", Sql.SerializationModes.Economy)>
Public Interface ISchedulerProperties
    Property RepresentationMode As SchedulerRepresentationMode
    Property View As SchedulerViewType
End Interface
