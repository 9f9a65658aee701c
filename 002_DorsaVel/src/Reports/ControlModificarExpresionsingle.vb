' Single-value variant: AnadirValores takes the first non-null value chosen. A constant Expresion
' keeps the same object and only its Value changes. Otherwise a new SydadexExpression built from
' that value replaces the bound one.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql

Namespace Reports
Partial Public Class ControlModificarExpresionSingle
    Inherits ControlModificarExpresionesConListaValores

    Public Shared ReadOnly ExpresionProperty As DependencyProperty = DependencyProperty.Register("Expresion", GetType(SydadexExpression), GetType(ControlModificarExpresionSingle))
    Public Property Expresion As SydadexExpression
        Get
            Return GetValue(ExpresionProperty)
        End Get
        Set(value As SydadexExpression)
            SetValue(ExpresionProperty, value)
        End Set
    End Property

    Friend Overrides Sub AnadirValores(valores As IEnumerable)
        ' Expresion must already be set, because IsConstant is read without a Nothing check.
        If Expresion.IsConstant Then
            Expresion.Value = valores.FirstNotNull(Of Object)()
        Else
            Expresion = New SydadexExpression(valores.FirstNotNull(Of Object)())
        End If
    End Sub

End Class
End Namespace
