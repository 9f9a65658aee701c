' Static wrappers over the calling thread's cultures. The setters change only the thread that
' calls them, and SystemCulture keeps the culture that was current when the type was first
' initialized.
Imports Sydadex.Sql

Public MustInherit Class CurrentThread
    Implements IStatic

    ''' <summary>
    ''' Read once by the shared initializer, so later assignments to CurrentCulture do not change
    ''' it.
    ''' </summary>
    Public Shared ReadOnly Property SystemCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Shared Property CurrentUICulture As Globalization.CultureInfo
        Get
            Return Threading.Thread.CurrentThread.CurrentUICulture
        End Get
        Set
            Threading.Thread.CurrentThread.CurrentUICulture = Value
        End Set
    End Property

    Public Shared Property CurrentCulture As Globalization.CultureInfo
        Get
            Return Threading.Thread.CurrentThread.CurrentCulture
        End Get
        Set
            Threading.Thread.CurrentThread.CurrentCulture = Value
        End Set
    End Property

    Private Sub New()
    End Sub
End Class
