' Wraps one value of a business item with a selection flag that can be bound, such as a checkbox
' row in a list. Display text comes from the business item's FormatValue. Only Seleccionado raises
' change notifications.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports ValmeZo

Namespace Controls
Public Class ItemSeleccionable
    Implements INotifyPropertyChanged

    Public Sub New(v As Object, bi As ICommonBusinessItem)
        BusinessItem = bi
        Valor = v
        Seleccionado = False
    End Sub

    Private ReadOnly BusinessItem As ICommonBusinessItem
    Public Property Valor As Object

    ''' <summary>
    ''' Nullable, so a three-state check can hold an undecided value; the constructor starts it at
    ''' False.
    ''' </summary>
    Private _Seleccionado As Boolean?
    Public Property Seleccionado As Boolean?
        Get
            Return _Seleccionado
        End Get
        Set(value As Boolean?)
            _Seleccionado = value
            ' The event is raised with the name "Seleccionado", supplied by CallerMemberName, even
            ' when the value is unchanged.
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Worked out again on every read, and no notification follows a change to Valor, so bound text
    ''' can lag behind it.
    ''' </summary>
    Public ReadOnly Property ValorFormateado As String
        Get
            Return BusinessItem.FormatValue(Valor)
        End Get
    End Property

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("{0}: {1}", Me.GetType().FullName, ValorFormateado)
    End Function

End Class

End Namespace
