''' <summary>
''' Settings of the business-item engine that the views read: how many levels of relations a search
''' follows when it offers the properties of a business item for a filter.
''' </summary>
Public Class BusinessItemEngine

    Public Shared ReadOnly Property Settings As New EngineSettings

    Public Class EngineSettings
        Public ReadOnly Property LevelSettings As New SearchLevelSettings
    End Class

    Public Class SearchLevelSettings
        ''' <summary>
        ''' Levels of relations followed for the properties offered by a filter; 0 follows none.
        ''' </summary>
        Public Property LevelsForFilterProperties As Integer
    End Class

End Class
