' Code-behind that builds the panel from its XAML through InitializeComponent.
Namespace Controls
    Public Class PanelArchivoInformacion

        Public Sub New()
            InitializeComponent()

        End Sub
    End Class
End Namespace
