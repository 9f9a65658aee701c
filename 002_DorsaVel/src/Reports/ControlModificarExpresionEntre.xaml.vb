' Edits a Between expression, and adds the chosen values as new entries in its own Expresiones
' collection, which is registered as a dependency property on this type.
Imports System.Windows
Imports ValmeZo
Namespace Reports
''' <summary>
''' Muestra los controles que permiten modificar un objeto del tipo <see cref="Between"/>
''' </summary>
Partial Public Class ControlModificarExpresionEntre
    Inherits ControlModificarExpresionesConListaValores

    Public Sub New()
        MyBase.New
        InitializeComponent()
    End Sub

    Public Shared ReadOnly ExpresionesProperty As DependencyProperty = DependencyProperty.Register(NameOf(Expresiones), GetType(Expresiones), GetType(ControlModificarExpresionEntre))

    Public Shadows Property Expresiones As Expresiones
        Get
            Return GetValue(ExpresionesProperty)
        End Get
        Set(value As Expresiones)
            SetValue(ExpresionesProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Each value in the sequence is added in order as a separate expression, and an empty sequence
    ''' changes nothing.
    ''' </summary>
    Friend Overrides Sub AnadirValores(valores As IEnumerable)
        For Each v In valores
            Expresiones.AddNewExpression(v)
        Next
    End Sub
End Class
End Namespace
