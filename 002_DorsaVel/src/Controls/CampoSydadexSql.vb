' Holds Sydadex SQL text in a text box with a button. Typing copies the text into Value, and the
' button opens the SQL editor with a context built from Catalog and Connection, putting the edited
' result back into Value.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace Controls
Public Class CampoSydadexSql
  Inherits TextBoxConBoton

  Public Shared ReadOnly CatalogProperty As DependencyProperty =
    DependencyProperty.Register("Catalog", GetType(ICommonCatalog), GetType(CampoSydadexSql))

  Public Property Catalog As ICommonCatalog
    Get
      Return GetValue(CatalogProperty)
    End Get
    Set(value As ICommonCatalog)
      SetValue(CatalogProperty, value)
    End Set
  End Property

  Public Shared ReadOnly ConnectionProperty As DependencyProperty =
    DependencyProperty.Register("Connection", GetType(IDataSource), GetType(CampoSydadexSql))

  Public Property Connection As IDataSource
    Get
      Return GetValue(ConnectionProperty)
    End Get
    Set(value As IDataSource)
      SetValue(ConnectionProperty, value)
    End Set
  End Property

  Public Sub New()
    ButtonCommand = New Comando(AddressOf EditCode)
  End Sub

  Private Sub EditCode()
    Dim context As New EngineContext With {
      .Catalogs = {Catalog}.SkipNulls,
      .Connection = Connection}
    ' The editor's return value replaces Value whatever it is.
    Value = PanelEditorSydadexSQL.EditSydadexSql(Value, context)
  End Sub

  Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
    MyBase.OnTextChanged(e)
    ' Keeps Value equal to the typed text after every change, so manual edits are what EditCode
    ' hands to the editor next time.
    Value = [Text]
  End Sub

End Class
End Namespace
