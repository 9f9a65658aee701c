''' <summary>
''' A recent entry of the ETL program: a project folder (EtlRecentProject).
''' </summary>
Public Interface IEtlRecentProject
End Interface
