''' <summary>
''' Makes an interface (or enumeration) an entity of a Database: the table that holds it and the
''' Database class it belongs to. The properties of the interface are the table columns.
''' </summary>
<AttributeUsage(AttributeTargets.Interface Or AttributeTargets.Class Or AttributeTargets.Enum, Inherited:=False)>
Public Class TableNameAttribute
    Inherits Attribute

    Public Sub New(name As String, databaseType As Type)
        Me.Name = name
        Me.DatabaseType = databaseType
    End Sub

    ''' <summary>
    ''' Table name, with or without schema: "Deploys" or "log.Deploys".
    ''' </summary>
    Public ReadOnly Property Name As String

    ''' <summary>
    ''' The class that inherits Database and holds this table.
    ''' </summary>
    Public ReadOnly Property DatabaseType As Type

End Class
