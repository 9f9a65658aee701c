' Backstage tab item that adds no members to its DevExpress base class.
Namespace Controls
Public Class BackstageTabItemSupport : Inherits DevExpress.Xpf.Ribbon.BackstageTabItem

End Class
End Namespace
