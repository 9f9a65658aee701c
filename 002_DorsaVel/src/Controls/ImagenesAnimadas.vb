' Holds one shared loading GIF, read once through Recursos.BitmapImage into a shared field.
Namespace Controls
Public Class ImagenesAnimadas
	Public Shared LoadingAnimado As System.Windows.Media.Imaging.BitmapImage = Recursos.BitmapImage("/Resources/img/loading4.gif")
End Class
End Namespace
