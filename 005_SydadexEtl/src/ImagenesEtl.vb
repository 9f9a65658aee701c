' Shared bitmap images for the ETL user interface. Each one is loaded from an application resource
' path through Recursos.BitmapImage when the class is first used, and every caller then shares
' that same instance.
Imports System.Windows.Media.Imaging
Imports DorsaVel

Public Class ImagenesEtl
	''' <summary>
	''' The size comes from the path: this unedited saved-file image is 32x32, while the edited and
	''' read-only variants below are 16x16.
	''' </summary>
	Public Shared FicheroGuardadoSinEditar As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/disk_blue.png")
	Public Shared FicheroGuardadoEditado As BitmapImage = Recursos.BitmapImage("/Resources/img/16x16/disk_blue_edit.png")
	Public Shared FicheroGuardadoSoloLectura As BitmapImage = Recursos.BitmapImage("/Resources/img/16x16/lock.png")
	Public Shared IcoEntorno As BitmapImage = Recursos.BitmapImage("/Resources/img/16x16/data.png")
	''' <summary>
	''' The error, delete, check and warning images are 24x24; most of the rest are 32x32.
	''' </summary>
	Public Shared IcoError As BitmapImage = Recursos.BitmapImage("/Resources/img/24x24/error.png")
	Public Shared IcoFolderUp As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/folder_up.png")
	Public Shared IcoDelete As BitmapImage = Recursos.BitmapImage("/Resources/img/24x24/delete.png")
	Public Shared Check As BitmapImage = Recursos.BitmapImage("/Resources/img/24x24/check.png")
	''' <summary>
	''' Warning loads the 24x24 image, and IcoWarning at the end loads the 16x16 one.
	''' </summary>
	Public Shared Warning As BitmapImage = Recursos.BitmapImage("/Resources/img/24x24/warning.png")
	Public Shared IcoDocument As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/document.png")
	Public Shared IcoDocumentOut As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/document_out.png")
	Public Shared IcoPaquete As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/box_tall.png")
	Public Shared IcoPlay As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/media_play.png")
	Public Shared IcoCancel As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/media_stop_red.png")
	Public Shared IcoExit As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/exit.png")
	Public Shared IcoEmailOut As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/mail_out.png")
	Public Shared IcoEmailOk As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/mail_ok.png")
	Public Shared IcoEmailError As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/mail_error.png")
	''' <summary>
	''' This field and IcoServerDocument are declared without As, so their type is Object, and code
	''' that uses them as BitmapImage needs a cast or late binding.
	''' </summary>
	Public Shared IcoServer = Recursos.BitmapImage("/Resources/img/32x32/server.png")
	Public Shared IcoServerDocument = Recursos.BitmapImage("/Resources/img/32x32/server_document.png")
	Public Shared IcoServerError As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/server_error.png")
	Public Shared IcoServerFromClient As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/server_from_client.png")
	Public Shared IcoTextCode As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/text_code.png")
	Public Shared IcoWindow As BitmapImage = Recursos.BitmapImage("/Resources/img/32x32/window.png")
	
	''' <summary>
	''' This field is also typed Object, since it has no As clause.
	''' </summary>
	Public Shared IcoWarning = Recursos.BitmapImage("/Resources/img/16x16/warning.png")
End Class
