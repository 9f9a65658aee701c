Imports ValmeZo.Language

Namespace Global.DorsaVel.Labels.Config
''' <summary>
''' Texts of the cube database connection panel (x:Static labels:Config.Cubos.X): the text of the
''' key in <see cref="Literals"/> when the resources have it, else the English text.
''' </summary>
Public NotInheritable Class Cubos
    ''' <summary>
    ''' The private constructor means no instance is ever made; every text is read through the
    ''' shared properties.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Function Texto(key As String, english As String) As String
        ' GetString gives Nothing when neither Literals.Culture nor its fallback resources have
        ' the key, and If then returns the English text. The lookup runs on every read, so a
        ' change of Literals.Culture shows at the next read.
        Return If(Literals.ResourceManager.GetString(key, Literals.Culture), english)
    End Function

    Public Shared ReadOnly Property IntegratedSecurityToolTip As String
        Get
            ' NameOf makes the resource key the property's own name, here
            ' "IntegratedSecurityToolTip", so renaming a property changes the key it looks up.
            Return Texto(NameOf(IntegratedSecurityToolTip), "Connect with the Windows account of the current user instead of a SQL Server login")
        End Get
    End Property

    Public Shared ReadOnly Property TestConnectionToolTip As String
        Get
            Return Texto(NameOf(TestConnectionToolTip), "Open a connection to the server with these settings")
        End Get
    End Property

    Public Shared ReadOnly Property CreateDatabaseToolTip As String
        Get
            Return Texto(NameOf(CreateDatabaseToolTip), "Create the database on the server")
        End Get
    End Property

    Public Shared ReadOnly Property DropDatabaseToolTip As String
        Get
            Return Texto(NameOf(DropDatabaseToolTip), "Drop the database from the server")
        End Get
    End Property

    Public Shared ReadOnly Property DatabaseManagement As String
        Get
            Return Texto(NameOf(DatabaseManagement), "Database management")
        End Get
    End Property

    Public Shared ReadOnly Property DatabaseManagementText As String
        Get
            Return Texto(NameOf(DatabaseManagementText), "Test the connection, or create or drop the database on the server.")
        End Get
    End Property
End Class
End Namespace
