' Base control that edits a business item given through Objeto. Whenever Objeto is replaced, the
' change callback calls OnObjetoChanged, which refreshes the read-only ListaValores from the
' item's TryListOfValues. ListaValores becomes Nothing when Objeto is cleared. ShowListOfValues is
' an independent display switch that defaults to True. This class loads no template of its own.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo

Namespace Controls
Public Class ControlModificarExpresionesBase
    Inherits Control

    ''' <summary>
    ''' The change callback casts the sender to this type and forwards to the overridable
    ''' OnObjetoChanged, so subclasses react to the change without registering their own callback.
    ''' </summary>
    Public Shared ReadOnly ObjetoProperty As DependencyProperty = DependencyProperty.Register("Objeto", GetType(ICommonBusinessItem), GetType(ControlModificarExpresionesBase), New FrameworkPropertyMetadata(Sub(obj, e) CType(obj, ControlModificarExpresionesBase).OnObjetoChanged(e)))

    Public Property Objeto As ICommonBusinessItem
        Get
            Return CType(GetValue(ObjetoProperty), ICommonBusinessItem)
        End Get
        Set
            SetValue(ObjetoProperty, Value)
        End Set
    End Property

    ''' <summary>
    ''' An override that skips the base call leaves ListaValores holding the previous item's list.
    ''' </summary>
    Protected Overridable Sub OnObjetoChanged(e As DependencyPropertyChangedEventArgs)
        ListaValores = Objeto?.TryListOfValues
    End Sub

    ''' <summary>
    ''' Registered as read-only: outside code can read or bind to it, but only this class and its
    ''' subclasses can write it, through the protected setter that uses the key.
    ''' </summary>
    Private Shared ReadOnly ListaValoresPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("ListaValores", GetType(List(Of Object)), GetType(ControlModificarExpresionesBase), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ListaValoresProperty As DependencyProperty = ListaValoresPropertyKey.DependencyProperty
    Public Property ListaValores As List(Of Object)
        Get
            Return CType(GetValue(ListaValoresProperty), List(Of Object))
        End Get
        Protected Set
            SetValue(ListaValoresPropertyKey, Value)
        End Set
    End Property

    Public Shared ReadOnly ShowListOfValuesProperty As DependencyProperty = DependencyProperty.Register("ShowListOfValues", GetType(Boolean), GetType(ControlModificarExpresionesBase), New FrameworkPropertyMetadata(True))
    Public Property ShowListOfValues As Boolean
        Get
            Return GetValue(ShowListOfValuesProperty)
        End Get
        Set
            SetValue(ShowListOfValuesProperty, Value)
        End Set
    End Property

End Class
End Namespace
