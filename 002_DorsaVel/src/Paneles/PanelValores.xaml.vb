' Shows the rows of a query in a window and returns the row the user selected. Each public Mostrar
' overload builds a panel from a data source and query text, either SELECT * over a table's full
' name or a given text. The catalog overload first transpiles the text and takes the data source
' from the catalog. The private Mostrar shows the panel modally and reads SelectedRow only when
' the window reports acceptance.
Imports System.Data
Imports ValmeZo.Language
Imports ValmeZo

Namespace Paneles
Partial Public Class PanelValores
    Inherits PanelBase

    Public ReadOnly Property SelectedRow As DataRow
        Get
            ' Returns Nothing when nothing is selected or the item is not a DataRowView.
            Return TryCast(valores.SelectedItem, DataRowView)?.Row
        End Get
    End Property
    Private Sub New(ByVal conn As Sydadex.Sql.IDataSource, ByVal cronoSqlText As String, Optional rowLimit As Integer = 1000000)
        MyBase.New(ValmeZo.Language.Literals.TableValues)
        InitializeComponent()
        StartSize = New System.Windows.Size(900, 650)
        Connection = conn
        MaxRows = rowLimit
        MostrarBtnCancelar = False
        BtnAceptarSoloCierra = True
        CronoSql = cronoSqlText
        Clon = New Clon(Me)
        DataContext = Clon
    End Sub

    ''' <summary>
    ''' Because p is typed Object, SelectedRow is looked up late-bound at run time, so p must expose
    ''' that property.
    ''' </summary>
    Private Shared Function Mostrar(ByVal p As Object) As DataRow
        If VentanaBase.MostrarVentana(p) Then
            Return p.SelectedRow
        End If
        Return Nothing
    End Function

    Public Shared Function Mostrar(ByVal conn As Sydadex.Sql.IDataSource, ByVal tabla As TableInfo) As DataRow
        Return Mostrar(New PanelValores(conn, $"SELECT * FROM {tabla.FullTableName}"))
    End Function
    Public Shared Function Mostrar(ByVal conn As Sydadex.Sql.IDataSource, ByVal tabla As TableInfo, maxRows As Integer) As DataRow
        Return Mostrar(New PanelValores(conn, $"SELECT * FROM {tabla.FullTableName}", maxRows))
    End Function
    Public Shared Function Mostrar(ByVal conn As Sydadex.Sql.IDataSource, ByVal cronoSql As String) As DataRow
        Return Mostrar(New PanelValores(conn, cronoSql))
    End Function
    Public Shared Function Mostrar(ByVal cat As ICommonCatalog, ByVal cronoSql As String) As DataRow
        Return Mostrar(New PanelValores(CType(cat, Sydadex.Sql.ICatalog).DataSource, cat.TranspileSingle(cronoSql)))
    End Function
    Public Shared Sub MostrarNoModal(ByVal conn As Sydadex.Sql.IDataSource, ByVal cronoSql As String)
        VentanaBase.MostrarVentanaNoModal(New PanelValores(conn, cronoSql))
    End Sub
    Public Property MaxRows As Integer
    Public Property Connection As Sydadex.Sql.IDataSource
    Public Property CronoSql As String

    Private Sub PanelBase_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Without a connection the grid is never refreshed, so the panel stays empty after the
        ' warning.
        If Connection Is Nothing Then
            UserInteraction.BoxWarning(ValmeZo.Language.Literals.ThereIsNoEstablishedConnectionAtThisTime)
            Return
        End If
        valores.Actualizar
    End Sub
End Class
End Namespace
