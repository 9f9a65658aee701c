' Edits a data-source value through a text box whose button opens the data-source selection panel,
' seeded with the current value and the allowed source types, and writes the panel's result back
' to Value. The displayed text is built per kind of source: SQL Server, generic and named sources
' are formatted from their own fields, and anything else is left to the base class.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace Controls
Public Class CampoDataSource
  Inherits TextBoxConBoton

  ''' <summary>
  ''' The default list comes from PanelDataSource.AllDataSourceTypes and is shared by every instance
  ''' that does not set its own list.
  ''' </summary>
  Public Shared ReadOnly AvailableDataSourceTypesProperty As DependencyProperty =
    DependencyProperty.Register("AvailableDataSourceTypes", GetType(IEnumerable(Of Type)),
                               GetType(CampoDataSource), New FrameworkPropertyMetadata(PanelDataSource.AllDataSourceTypes))

  Public Property AvailableDataSourceTypes As IEnumerable(Of Type)
    Get
      Return GetValue(AvailableDataSourceTypesProperty)
    End Get
    Set(value As IEnumerable(Of Type))
      SetValue(AvailableDataSourceTypesProperty, value)
    End Set
  End Property

  Private ReadOnly CambiarDataSourceCommand As New Comando(AddressOf CambiarDataSource)

  Public Sub New()
    ButtonCommand = CambiarDataSourceCommand
  End Sub

  Private Sub CambiarDataSource()
    ' Whatever the panel returns replaces Value; the current Value must be an IDataSource or
    ' Nothing, because DirectCast fails on any other type.
    Value = PanelDataSource.Select(New PanelDataSourceOptions With {
                                   .DefaultValue = DirectCast(Value, IDataSource),
                                   .AvailableDataSourceTypes = AvailableDataSourceTypes})
    OnValueChanged(Nothing)
  End Sub

  Protected Overrides Function TextoDelValue() As String
    If TypeOf Value Is DatasourceSqlServer Then
      Dim ds As DatasourceSqlServer = DirectCast(Value, DatasourceSqlServer)
      Return String.Format(ValmeZo.Language.Literals.SqlServerColonParameterParameterBetweenParentheses, ds.Server, ds.DatabaseName)
    ElseIf TypeOf Value Is DatasourceGeneric Then
      Return String.Format(ValmeZo.Language.Literals.GenericColonParameter, DirectCast(Value, DatasourceGeneric).ConnectionString)
    ElseIf TypeOf Value Is DatasourceNamed Then
      Return String.Format(ValmeZo.Language.Literals.ComputerConnectionColonParameter, DirectCast(Value, DatasourceNamed).DatasourceName)
    End If
    ' Values of any other type, including Nothing, fall through to the base text.
    Return MyBase.TextoDelValue
  End Function
End Class
End Namespace
