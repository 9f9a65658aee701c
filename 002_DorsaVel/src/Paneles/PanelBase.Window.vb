Imports System.Windows

Namespace Paneles
Partial Public Class PanelBase

    ''' <summary>
    ''' The ribbon the panel shows above its content; the window hosting the panel docks it at the top.
    ''' </summary>
    Public Shared ReadOnly RibbonPanelProperty As DependencyProperty = DependencyProperty.Register("RibbonPanel",
        GetType(UIElement), GetType(PanelBase))

    Public Property RibbonPanel As UIElement
        Get
            Return GetValue(RibbonPanelProperty)
        End Get
        Set(value As UIElement)
            SetValue(RibbonPanelProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Whether the panel's content has edits not saved yet; a panel sets it back to False once its
    ''' model is loaded.
    ''' </summary>
    Public Property Modificado As Boolean

    ''' <summary>
    ''' Shows the panel in a modal window; True when it was accepted.
    ''' </summary>
    Public Function MostrarVentana() As Boolean
        Return VentanaBase.MostrarVentana(Me)
    End Function

    ''' <summary>
    ''' Marks a property of a panel whose changes are view state (a test running, a status text), not
    ''' edits of the model: they do not make the panel's content modified.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class EvitarModificado
        Inherits Attribute
    End Class

End Class
End Namespace
