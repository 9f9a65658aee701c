' A registered job made of a name and the file it refers to.
#Region "FIREWALL"

#Region "REGISTERED FILE"

<Sql.SDL("REGISTERED FILE", Sql.SerializationModes.Economy)>
Public Interface IRegisteredJob
    Property Name As String
    Property File As IO.FileInfo
End Interface

#End Region

#End Region
