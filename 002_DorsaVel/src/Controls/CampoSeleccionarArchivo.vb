' Lets the user pick a file path either by typing it into the text box or through a file dialog
' opened by the inherited button, and keeps the control's Value as a FileInfo in step with the
' text. The button command runs BuscarArchivo, which writes the chosen file straight into Value.
' Typed text flows back through UpdateFileFromText, either on every change or only when focus
' leaves, depending on UpdateFileOnTextChange. DisplayMemberPath is overridden to FullName, so a
' FileInfo value is shown by its full path.
Imports System.Windows
Imports System.IO

Namespace Controls
    ''' <summary>
    ''' Campo que permite seleccionar una ruta de fichero a través de un TextBox y de un botón que abre una ventana para elegir el archivo
    ''' </summary>
    Public Class CampoSeleccionarArchivo
        Inherits TextBoxConBoton

        ''' <summary>
        ''' Passed unchanged as the dialog's extension filter each time the button is pressed; no
        ''' default is registered, so it is Nothing unless set.
        ''' </summary>
        Public Shared ReadOnly AllowedExtensionsProperty As DependencyProperty = DependencyProperty.Register("AllowedExtensions", GetType(IEnumerable(Of Common.FileExtensions)), GetType(CampoSeleccionarArchivo))
        ''' <summary>
        ''' Defaults to True and is only forwarded as the dialog's CheckFileExists option; paths
        ''' typed into the text box are not checked for existence.
        ''' </summary>
        Public Shared ReadOnly CheckIfFileExistsProperty As DependencyProperty = DependencyProperty.Register("CheckIfFileExists", GetType(Boolean), GetType(CampoSeleccionarArchivo), New FrameworkPropertyMetadata(True))
        ''' <summary>
        ''' Defaults to True; when False, typed text is applied to Value only once the control loses
        ''' focus.
        ''' </summary>
        Public Shared ReadOnly UpdateFileOnTextChangeProperty As DependencyProperty = DependencyProperty.Register("UpdateFileOnTextChange", GetType(Boolean), GetType(CampoSeleccionarArchivo), New FrameworkPropertyMetadata(True))

        Sub New()
            ButtonCommand = New Comando(AddressOf BuscarArchivo)
        End Sub

        ''' <summary>
        ''' The overridden metadata also keeps ValueChanged as the callback, so changing the display
        ''' path on this type still runs it.
        ''' </summary>
        Shared Sub New()
            ' Redeclarate DisplayMemberPath
            DisplayMemberPathProperty.OverrideMetadata(GetType(CampoSeleccionarArchivo), New FrameworkPropertyMetadata("FullName", AddressOf ValueChanged))
        End Sub
        ''' <summary>
        ''' Extensiones de ficheros permitidas
        ''' </summary>
        Public Property AllowedExtensions() As IEnumerable(Of Common.FileExtensions)
            Get
                Return GetValue(AllowedExtensionsProperty)
            End Get
            Set(ByVal value As IEnumerable(Of Common.FileExtensions))
                SetValue(AllowedExtensionsProperty, value)
            End Set
        End Property
        Public Property CheckIfFileExists() As Boolean
            Get
                Return GetValue(CheckIfFileExistsProperty)
            End Get
            Set(ByVal value As Boolean)
                SetValue(CheckIfFileExistsProperty, value)
            End Set
        End Property
        Public Property UpdateFileOnTextChange() As Boolean
            Get
                Return GetValue(UpdateFileOnTextChangeProperty)
            End Get
            Set(ByVal value As Boolean)
                SetValue(UpdateFileOnTextChangeProperty, value)
            End Set
        End Property

        Public Sub BuscarArchivo()
            ' When SelectFile returns Nothing, Value is left as it was instead of being cleared.
            Dim Fichero As FileInfo = OpenFileDialog.SelectFile(New OpenFileDialogOptions With {.IsMultiselect = False, .Extensions = AllowedExtensions, .CheckFileExists = CheckIfFileExists})
            If Fichero IsNot Nothing Then
                Me.Value = Fichero
            End If
        End Sub

        Protected Overrides Sub OnTextChanged(e As System.Windows.Controls.TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            ' Skipped while the text is being written from Value, so setting Value does not parse
            ' its own text back into a new FileInfo.
            If UpdateFileOnTextChange AndAlso Not IsUpdatingTextFromValue Then UpdateFileFromText()
        End Sub

        Protected Overrides Sub OnLostFocus(e As RoutedEventArgs)
            MyBase.OnLostFocus(e)
            ' When per-keystroke updates are off, the typed path is applied here once, as focus
            ' leaves.
            If Not UpdateFileOnTextChange Then UpdateFileFromText()
        End Sub

        Protected Overridable Sub UpdateFileFromText()
            Dim FileTyped As FileInfo = GetCurrentFileInfo()
            ' The flag brackets the assignment, so code reacting to the Value change can see that
            ' it came from typed text.
            IsUpdatingValueFromText = True
            Me.Value = FileTyped
            IsUpdatingValueFromText = False
        End Sub

        Protected Overridable Function GetCurrentFileInfo() As FileInfo
            Try
                ' Only rooted paths are accepted: C:\Data\a.txt gives a FileInfo, while a.txt or
                ' empty text gives Nothing. An exception from FileInfo on a malformed path also
                ' yields Nothing, so invalid text clears Value.
                If IO.Path.IsPathRooted(Me.Text) Then
                    Return New FileInfo(Me.Text)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try

        End Function
    End Class
End Namespace
