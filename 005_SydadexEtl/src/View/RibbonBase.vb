Namespace View
''' <summary>
''' The ribbon at the top of a panel: only its pages, without the application menu, quick access
''' toolbar or customization.
''' </summary>
Public Class RibbonBase
    Inherits DevExpress.Xpf.Ribbon.RibbonControl

    Public Sub New()
        ShowApplicationButton = False
        ToolbarShowCustomizationButton = False
        AllowCustomization = False
    End Sub

End Class
End Namespace
