Imports System.Collections
Imports DorsaVel.Reports

Namespace Paneles
''' <summary>
''' The advanced view of a filter: the list of comparison operators (Operators, by default those of
''' <see cref="PredicateOperators"/>); the one picked is Operator.
''' </summary>
Public Class PanelPropiedadesFiltroAvanzado
    Inherits ListBox

    ''' <summary>
    ''' Setting Operators replaces the list shown through OnOperatorsChanged.
    ''' </summary>
    Public Shared ReadOnly OperatorsProperty As DependencyProperty = DependencyProperty.Register("Operators", GetType(IEnumerable), GetType(PanelPropiedadesFiltroAvanzado), New FrameworkPropertyMetadata(Nothing, AddressOf OnOperatorsChanged))
    Public Shared ReadOnly OperatorProperty As DependencyProperty = DependencyProperty.Register("Operator", GetType(Object), GetType(PanelPropiedadesFiltroAvanzado), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property Operators As IEnumerable
        Get
            Return GetValue(OperatorsProperty)
        End Get
        Set(value As IEnumerable)
            SetValue(OperatorsProperty, value)
        End Set
    End Property

    Public Property [Operator] As Object
        Get
            Return GetValue(OperatorProperty)
        End Get
        Set(value As Object)
            SetValue(OperatorProperty, value)
        End Set
    End Property

    Public Sub New()
        ' Rows show their Display text. SelectedValue, and so Operator, holds each row's Value
        ' rather than the row itself.
        DisplayMemberPath = "Display"
        SelectedValuePath = "Value"
        ' This is the default list used until Operators is set. Nothing entries are dropped
        ' because they would break the Display and Value paths.
        ItemsSource = PredicateOperators.Operators.Where(Function(op) op IsNot Nothing).ToList
        SetBinding(SelectedValueProperty, New Binding(NameOf([Operator])) With {.Source = Me, .Mode = BindingMode.TwoWay})
    End Sub

    Private Shared Sub OnOperatorsChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim panel = DirectCast(d, PanelPropiedadesFiltroAvanzado)
        Dim operadores = TryCast(e.NewValue, IEnumerable)
        ' If the new value is Nothing or not enumerable, operadores is Nothing and the list falls
        ' back to PredicateOperators.Operators. Nothing entries are removed on both paths.
        panel.ItemsSource = If(operadores?.Cast(Of Object).Where(Function(op) op IsNot Nothing).ToList, PredicateOperators.Operators.Where(Function(op) op IsNot Nothing).Cast(Of Object).ToList)
    End Sub
End Class
End Namespace
