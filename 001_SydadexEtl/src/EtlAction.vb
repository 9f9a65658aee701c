''' <summary>
''' Base for actions that need the ETL environment given at construction.
''' </summary>
Public MustInherit Class EtlAction
    Inherits Common.EngineAction

    Public ReadOnly EtlEnvironment As Entorno

    Public Sub New(etlEnvironment As Entorno)
        Me.EtlEnvironment = etlEnvironment
    End Sub

End Class
