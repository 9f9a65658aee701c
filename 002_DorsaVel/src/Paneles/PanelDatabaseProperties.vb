Imports System.Data.Common
Imports ValmeZo.Language

Namespace Paneles
''' <summary>
''' The properties of a database connection, read only: its name, kind and dialect, and each part
''' of its connection string (passwords hidden).
''' </summary>
Public Class PanelDatabaseProperties
    Inherits PanelBase

    ''' <summary>
    ''' Keys are lower-cased before this lookup, so "Password", "PWD" and "pwd" are all masked.
    ''' </summary>
    Private Shared ReadOnly Ocultas As String() = {"password", "pwd"}

    Public Sub New(ds As IDataSource)
        MyBase.New(Literals.Properties)
        Dim filas As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)(NameOf(ds.Name), ds.Name),
            New KeyValuePair(Of String, String)("Type", ds.GetType.Name),
            New KeyValuePair(Of String, String)(NameOf(ds.Dialect), $"{ds.Dialect}")
        }
        Dim builder As New DbConnectionStringBuilder
        Try
            ' A string the builder cannot parse raises ArgumentException. The builder is then
            ' cleared, so only the name, type and dialect rows are shown.
            builder.ConnectionString = ds.ConnectionString
        Catch ex As ArgumentException
            builder.Clear()
        End Try
        For Each key As String In builder.Keys
            Dim value = If(Ocultas.Contains(key.ToLowerInvariant), "********", $"{builder(key)}")
            filas.Add(New KeyValuePair(Of String, String)(key, value))
        Next
        ' Each KeyValuePair generates a Key column and a Value column. Hiding the headers makes
        ' the grid read as a plain two-column list.
        Content = New DataGrid With {.ItemsSource = filas, .IsReadOnly = True, .AutoGenerateColumns = True, .HeadersVisibility = DataGridHeadersVisibility.None, .Margin = New Thickness(3)}
        StartSize = New System.Windows.Size(450, 350)
        AcceptIconVisible = False
        ' With no cancel button and an accept button that only closes, the window cannot change
        ' anything.
        MostrarBtnCancelar = False
        BtnAceptarSoloCierra = True
    End Sub

    Public Shared Sub ShowDialog(ds As IDataSource)
        ' A Nothing source opens no window.
        If ds Is Nothing Then Return
        VentanaBase.MostrarVentana(New PanelDatabaseProperties(ds))
    End Sub
End Class
End Namespace
