Imports System.ComponentModel

Namespace Model

    ''' <summary>
    ''' Base of the objects the views bind to: RaisePropertyChanged tells them a property changed
    ''' (all of them when no name is given).
    ''' </summary>
    Public MustInherit Class NotifyPropertyChanged
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub RaisePropertyChanged(Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Tells the views to read every property again.
        ''' </summary>
        Public Sub NotifySomePropertiesMightHaveChanged()
            RaisePropertyChanged(String.Empty)
        End Sub

    End Class

End Namespace
