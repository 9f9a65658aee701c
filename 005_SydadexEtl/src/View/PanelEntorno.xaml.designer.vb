Option Strict On
Option Explicit On


Namespace View
Partial Public Class PanelEntorno
    ' Its named elements are declared by the class's XAML.
End Class
End Namespace
