' A filter box that shows the name of a query's final filter and opens a panel to edit it. The
' shared constructor sets the template once for the type by overriding the default of
' TemplateProperty from a pack URI dictionary. The read-only Text is recomputed each time Query
' changes. PropertiesCommand opens PanelFinalFilter for the current query unless the box is
' read-only.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql



Namespace Reports
Partial Public Class FinalFilterBox
  Inherits PredicateBoxBase

  Shared Sub New()
    Dim resourceDictionary As ResourceDictionary = New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Controls/FinalFilterBoxTemplate.xaml", UriKind.Absolute)}
    ' Because this overrides the type's default Template, every instance gets it without a style.
    Control.TemplateProperty.OverrideMetadata(GetType(FinalFilterBox), New FrameworkPropertyMetadata(resourceDictionary(GetType(FinalFilterBox))))
  End Sub

#Region "Properties"
  ''' <summary>
  ''' Text is registered read-only, so only this class, which holds the key, can set it. Until Query
  ''' changes, it shows Literals.FinalFilter.
  ''' </summary>
  Private Shared TextPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("Text", GetType(String), GetType(FinalFilterBox), New FrameworkPropertyMetadata(Literals.FinalFilter))
  Public Shared TextProperty As DependencyProperty = TextPropertyKey.DependencyProperty
  Public Property Text As String
    Get
      Return CStr(GetValue(TextProperty))
    End Get
    Private Set(ByVal value As String)
      SetValue(TextPropertyKey, value)
    End Set
  End Property

  ''' <summary>
  ''' There is no change callback here, so setting FinalFilter never updates Text.
  ''' </summary>
  Private Shared ReadOnly FinalFilterProperty As DependencyProperty = DependencyProperty.Register("FinalFilter", GetType(ExpressionFilterable), GetType(FinalFilterBox), New FrameworkPropertyMetadata())
  Public Property FinalFilter As ExpressionFilterable
    Get
      Return CType(GetValue(FinalFilterProperty), ExpressionFilterable)
    End Get
    Set(ByVal value As ExpressionFilterable)
      SetValue(FinalFilterProperty, value)
    End Set
  End Property

  Private Shared ReadOnly QueryProperty As DependencyProperty = DependencyProperty.Register("Query", GetType(Query), GetType(FinalFilterBox), New FrameworkPropertyMetadata(AddressOf OnQueryPropertyChanged))
  Public Property Query As Query
    Get
      Return CType(GetValue(QueryProperty), Query)
    End Get
    Set(ByVal value As Query)
      SetValue(QueryProperty, value)
    End Set
  End Property

  Private Shared Sub OnQueryPropertyChanged(ByVal control As FinalFilterBox, ByVal e As DependencyPropertyChangedEventArgs)
    ' If Query or its name is Nothing, or NullIfEmpty turns an empty name into Nothing, Text falls
    ' back to Literals.FinalFilter.
    control.Text = (control.Query?.FinalFilterName).NullIfEmpty.IfIsNull(Literals.FinalFilter)
  End Sub

  Public Property PropertiesCommand As Comando = New Comando(AddressOf ShowProperties)
#End Region


  Private Sub ShowProperties()
    ' When IsReadOnly is True, the command does nothing.
    If Not IsReadOnly Then PanelFinalFilter.Show(Me.Query)
  End Sub

End Class
End Namespace
