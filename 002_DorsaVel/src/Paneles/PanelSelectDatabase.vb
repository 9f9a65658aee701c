Imports ValmeZo
Imports Sydadex.Sql

Namespace Paneles
''' <summary>
''' Lists the user databases of a server (system databases left out) and lets one be chosen. Show
''' returns the chosen name when accepted, and the current name when cancelled.
''' </summary>
Public Class PanelSelectDatabase
    Inherits PanelBase

    Private ReadOnly Lista As New ListBox With {.Margin = New Thickness(2)}

    Private Sub New(databases As IEnumerable(Of String), current As String)
        MyBase.New(ValmeZo.Language.Literals.Database)
        Lista.ItemsSource = databases.ToList
        Lista.SelectedItem = databases.FirstOrDefault(Function(db) String.Equals(db, current, StringComparison.OrdinalIgnoreCase))
        ' A double click chooses the database and closes the window.
        AddHandler Lista.MouseDoubleClick, Sub()
                                               If Lista.SelectedItem IsNot Nothing Then Window.GetWindow(Me).DialogResult = True
                                           End Sub
        Content = Lista
        StartSize = New System.Windows.Size(300, 400)
        AcceptIconVisible = False
    End Sub

    Public ReadOnly Property SelectedDatabase As String
        Get
            Return TryCast(Lista.SelectedItem, String)
        End Get
    End Property

    Public Overrides Function GuardarCambios() As Boolean
        Return SelectedDatabase IsNot Nothing
    End Function

    ''' <summary>
    ''' The databases of the server the source points at, read with its server and credentials.
    ''' </summary>
    Public Shared Function Show(ds As IDataSource, current As String) As String
        Dim panel As New PanelSelectDatabase(ValmeZo.ExtensionesDeDataSource.Databases(ds), current)
        If VentanaBase.MostrarVentana(panel) Then Return panel.SelectedDatabase
        Return current
    End Function
End Class
End Namespace
