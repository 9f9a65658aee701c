''' <summary>
''' Abstract engine action that holds an ETL environment for its subclasses.
''' </summary>
Public MustInherit Class EtlAction
    Inherits Common.EngineAction

    Public ReadOnly EtlEnvironment As EtlEnvironment

    Public Sub New(etlEnvironment As EtlEnvironment)
        Me.EtlEnvironment = etlEnvironment
    End Sub

End Class
