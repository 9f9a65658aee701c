' Editor for a generic data source defined by a single connection string. It also offers a command
' that calls Start on a FileInfo, with the 32- and 64-bit ODBC administrator files exposed as
' properties.
Imports System.IO
Imports Crono.Sql
Imports ValmeZo

Namespace Controls
Partial Public Class GenericDatasourceControl
    Inherits DataSourceBaseControl

#Region " Propiedades "
    <ModelProperty>
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            ' A value that passes IsNotNullOrEmpty and has no '=' gets 'dsn=' prepended, so
            ' 'Ventas' is stored as 'dsn=Ventas'. A value such as 'Server=x;Database=y' is kept as
            ' is.
            If value.IsNotNullOrEmpty AndAlso Not value.Contains("=") Then value = "dsn=" & value
            _ConnectionString = value
        End Set
    End Property
    Dim _ConnectionString As String

    Public ReadOnly Property CurrentArchitectureString As String
        Get
            ' TrimStart removes only leading lowercase 'x' characters, so an architecture string
            ' of 'x64' gives '64'.
            Return String.Format(ValmeZo.Language.Literals.CurrentlyRunningAParameterBitArchitecture, Device.RunningProcessorArchitecture.ToString.TrimStart("x"c))
        End Get
    End Property

    Public ReadOnly Property Odbc32File As FileInfo = Files.OdbcAdministrator32
    Public ReadOnly Property Odbc64File As FileInfo = Files.OdbcAdministrator64

    Public Property OpenOdbcAdministratorCommand As Comando
#End Region
#Region " Contructor "
    Public Sub New()
        ' The command takes the file as its parameter and can run only when that file is not
        ' Nothing and exists on disk.
        OpenOdbcAdministratorCommand = New Comando(Sub(f As FileInfo) f.Start, Function(f As FileInfo) f IsNot Nothing AndAlso f.Exists)
        DataSource = New DatasourceGeneric
        InitializeComponent()
    End Sub
#End Region
#Region " Overrides "
    Protected Overrides Function CopiaDataSource() As IDataSource
        ' The copy carries only the connection string, already normalised by its setter.
        Return New DatasourceGeneric With {.ConnectionString = ConnectionString}
    End Function
#End Region
End Class
End Namespace
