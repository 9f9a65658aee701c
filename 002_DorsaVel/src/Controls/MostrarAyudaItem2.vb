Namespace Controls
''' <summary>
''' A toolbar button for a help topic: the information glyph with the topic as its text; the command
''' opens the help.
''' </summary>
Public Class MostrarAyudaItem2
    Inherits DevExpress.Xpf.Bars.BarButtonItem

    Public Sub New()
        Glyph = Recursos.BitmapImage("/Resources/img/16x16/information2.png")
    End Sub
End Class
End Namespace
