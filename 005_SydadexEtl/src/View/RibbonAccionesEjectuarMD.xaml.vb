' Ribbon for a tab; it refreshes its data context once its XAML is loaded.
Namespace View

    Partial Public Class RibbonAccionesEjectuarMD
        Inherits TabCustomRibbonBase

        Public Sub New(tab As TabBase)
            MyBase.New(tab)
            InitializeComponent()
            ActualizarDataContext()
        End Sub

    End Class

End Namespace
