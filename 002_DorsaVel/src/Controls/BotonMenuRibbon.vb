' On click, runs its Command with CommandParameter only if CanExecute returns true.
Namespace Controls
Public Class BotonMenuRibbon : Inherits DevExpress.Xpf.Ribbon.BackstageButtonItem

    Protected Overrides Sub OnClick()
        If Command IsNot Nothing AndAlso Command.CanExecute(CommandParameter) Then Command.Execute(CommandParameter)
    End Sub

End Class
End Namespace
