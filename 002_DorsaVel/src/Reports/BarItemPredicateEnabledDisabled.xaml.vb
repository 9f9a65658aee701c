' A DevExpress bar sub-item with three commands, each of which sets both IsEnabled and IsInverted
' on the bound Predicate. Together they leave the predicate in one of three states: enabled,
' disabled or inverted. Predicate is a dependency property so XAML can bind it, and each command
' does nothing while Predicate is Nothing.
Imports ValmeZo
Imports System.Windows
Imports System.Windows.Markup

Namespace Reports
''' <summary>
''' Interaction logic for BarItemPredicateEnabledDisabled.xaml
''' </summary>
Partial Public Class BarItemPredicateEnabledDisabled
    Inherits DevExpress.Xpf.Bars.BarSubItem

#Region "Propiedades de dependencia"

    Public Shared ReadOnly PredicateProperty As DependencyProperty =
        DependencyProperty.Register("Predicate", GetType(PredicateBase), GetType(BarItemPredicateEnabledDisabled))

#End Region

    Public Property Predicate As PredicateBase
        Get
            Return GetValue(PredicateProperty)
        End Get
        Set(value As PredicateBase)
            SetValue(PredicateProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Each instance builds its three commands once, and they call the private methods below.
    ''' </summary>
    Public ReadOnly Property EnablePredicateCommand As Comando = New Comando(AddressOf EnablePredicate)

    Public ReadOnly Property DisablePredicateCommand As Comando = New Comando(AddressOf DisablePredicate)

    Public ReadOnly Property InvertPredicateCommand As Comando = New Comando(AddressOf InvertPredicate)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub EnablePredicate()
        If Predicate IsNot Nothing Then
            Predicate.IsEnabled = True
            Predicate.IsInverted = False
        End If
    End Sub

    ''' <summary>
    ''' Disabling also clears IsInverted, so a later EnablePredicate never starts from a leftover
    ''' inverted state.
    ''' </summary>
    Private Sub DisablePredicate()
        If Predicate IsNot Nothing Then
            Predicate.IsEnabled = False
            Predicate.IsInverted = False
        End If
    End Sub

    Private Sub InvertPredicate()
        If Predicate IsNot Nothing Then
            Predicate.IsEnabled = True
            Predicate.IsInverted = True
        End If
    End Sub

End Class
End Namespace
