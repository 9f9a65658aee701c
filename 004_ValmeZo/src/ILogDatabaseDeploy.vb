''' <summary>
''' Un despliegue de la base de datos del log. DeployCode, la primera propiedad, es la clave
''' (identidad).
''' </summary>
<TableName("LogDatabaseDeploy", GetType(LogDatabase))>
Public Interface ILogDatabaseDeploy

    Property DeployCode As Integer

    Property [Date] As Date

    Property Version As String

    Property DeployHash As String

End Interface
