' Delegate type for events that pass a sender and SaveEventArgs.
Namespace Controls
    Public Delegate Sub SaveEventHandler(sender As Object, e As SaveEventArgs)
End Namespace
