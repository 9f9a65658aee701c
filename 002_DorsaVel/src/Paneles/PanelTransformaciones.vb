Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports ValmeZo
Imports ValmeZo.Language

Namespace Paneles
''' <summary>
''' The transformations of a query table model: each column of the Query of the DataContext with the
''' expression that computes it.
''' </summary>
Public Class PanelTransformaciones
    Inherits UserControl

    ''' <summary>
    ''' Any change to Query, whether set directly or through its binding, rebuilds the list through
    ''' Refresh.
    ''' </summary>
    Public Shared ReadOnly QueryProperty As DependencyProperty = DependencyProperty.Register("Query",
        GetType(Query), GetType(PanelTransformaciones), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, PanelTransformaciones).Refresh()))

    Public Property Query As Query
        Get
            Return GetValue(QueryProperty)
        End Get
        Set(value As Query)
            SetValue(QueryProperty, value)
        End Set
    End Property

    Private ReadOnly List As ListView

    Public Sub New()
        Dim view As New GridView
        view.Columns.Add(New GridViewColumn With {.Header = Literals.Name, .DisplayMemberBinding = New Binding("Alias")})
        ' The header reuses the expression literal without its trailing colon.
        view.Columns.Add(New GridViewColumn With {.Header = Literals.ExpressionColon.TrimEnd(":"c), .DisplayMemberBinding = New Binding("Expression")})
        List = New ListView With {.View = view}
        Content = List
        ' Query follows a Query property of the DataContext, so the panel tracks whatever model it
        ' sits under.
        SetBinding(QueryProperty, New Binding(NameOf(Query)))
    End Sub

    Private Sub Refresh()
        ' Each row is an anonymous object with Alias and Expression, matching the two column
        ' bindings; a Nothing Query clears the list, and a column without an expression shows an
        ' empty cell.
        List.ItemsSource = Query?.Columns.Cast(Of IQueryColumn).Select(Function(c) New With {c.Alias, .Expression = c.Expression?.ToString}).ToList
    End Sub

End Class
End Namespace
