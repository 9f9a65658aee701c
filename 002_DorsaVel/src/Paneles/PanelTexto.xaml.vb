' Shows a text in a window with a copy-to-clipboard command, configured by a PanelTextOptions
' object. Every Show overload ends in the options overload, which builds the panel and hands it to
' VentanaBase.MostrarVentana. The constructor copies the options into the panel's own properties
' before wrapping the panel in Clon as its DataContext.
Imports System.Windows
Imports ValmeZo.Language
Namespace Paneles
Public Class PanelTextOptions

    Public Property Title As String = "Crono Analysis"
    Public Property IsReadOnly As Boolean
    Public Property IsEnabled As Boolean
    Public Property UseTextWrap As Boolean
    Public Property ShowHorizontalScrollBar As Boolean = True
    Public Property ShowVerticalScrollBar As Boolean = True
    ''' <summary>
    ''' Size.Empty means no preferred size, and the panel then keeps its inherited StartSize.
    ''' </summary>
    Public Property Size As Size = Size.Empty
End Class

Partial Public Class PanelTexto
    Inherits PanelBase

    Public Property Texto As String
    Public Property EsReadOnly As Boolean
    Public Property UseTextWrap As Boolean
    Public Property ShowHorizontalScrollBar As Boolean
    Public Property ShowVerticalScrollBar As Boolean
    Public Property CopiarCommand As Comando = New Comando(Sub() Copiar())

    Public Sub New(ByVal text As String, ByVal options As PanelTextOptions)
        MyBase.New(options.Title)
        InitializeComponent()
        Texto = text
        EsReadOnly = options.IsReadOnly
        UseTextWrap = options.UseTextWrap
        If Not options.Size.IsEmpty Then
            StartSize = options.Size
        End If
        ShowHorizontalScrollBar = options.ShowHorizontalScrollBar
        ShowVerticalScrollBar = options.ShowVerticalScrollBar
        DataContext = New Clon(Me)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
    End Sub

    Private Sub Copiar()
        SystemClipboard.Copy(Texto, ValmeZo.Language.Literals.TheTextHasBeenCopiedToClipboard)
    End Sub
    Public Shared Sub Show(ByVal text As String, ByVal options As PanelTextOptions)
        VentanaBase.MostrarVentana(New PanelTexto(text, options))
    End Sub
    Public Shared Sub Show(ByVal text As String, Optional ByVal isReadOnly As Boolean = True)
        ' Only IsReadOnly is set, so the default title and both scroll bars are kept.
        Show(text, New PanelTextOptions With {.IsReadOnly = isReadOnly})
    End Sub
    ''' <summary>
    ''' With two strings this overload wins, and the first string is the title, not the text; a
    ''' single string goes to the Boolean overload instead.
    ''' </summary>
    Public Shared Sub Show(ByVal title As String, ByVal text As String)
        Show(text, New PanelTextOptions With {.Title = title, .IsReadOnly = True})
    End Sub

End Class
End Namespace
