' Lets the user pick a folder by typing into the text box or through a folder dialog opened by the
' inherited button, keeping Value as a DirectoryInfo. When RelativePathFromDirectory is set,
' folders inside it are displayed relative to it and relative text is resolved against it. This
' lets text and Value round-trip through TextoDelValue and GetCurrentDirectoryInfo. Unlike the
' file field, typed text updates Value on every change.
Imports System.Windows
Imports ValmeZo
Imports Sydadex.Sql

Namespace Controls
    ''' <summary>
    ''' Campo que permite seleccionar una ruta de carpeta a través de un TextBox y de un botón que abre una ventana para elegir la carpeta
    ''' </summary>
    Public Class CampoSeleccionarCarpeta
        Inherits TextBoxConBoton
        ''' <summary>
        ''' Base folder for relative display and parsing; when Nothing, only rooted paths are
        ''' accepted and full paths are shown.
        ''' </summary>
        Public Shared ReadOnly RelativePathFromDirectoryProperty As DependencyProperty = DependencyProperty.Register("RelativePathFromDirectory", GetType(IO.DirectoryInfo), GetType(CampoSeleccionarCarpeta))

        Sub New()
            ButtonCommand = New Comando(AddressOf BuscarDirectorio)
        End Sub

        Shared Sub New()
            ' Redeclarate DisplayMemberPath
            DisplayMemberPathProperty.OverrideMetadata(GetType(CampoSeleccionarCarpeta), New FrameworkPropertyMetadata("FullName", AddressOf ValueChanged))
        End Sub

        Public Property RelativePathFromDirectory() As IO.DirectoryInfo
            Get
                Return GetValue(RelativePathFromDirectoryProperty)
            End Get
            Set(ByVal value As IO.DirectoryInfo)
                SetValue(RelativePathFromDirectoryProperty, value)
            End Set
        End Property

        Public Property CarpetaInicial As String
        Private _titulo As String
        Public Property Titulo As String
            Get
                ' An unset or empty title falls back to the localized default literal.
                If String.IsNullOrEmpty(_titulo) Then
                    Return ValmeZo.Language.Literals.SelectADirectory
                Else
                    Return _titulo
                End If
            End Get
            Set
                _titulo = value
            End Set
        End Property

        Private Sub BuscarDirectorio()
            Dim Directorio As IO.DirectoryInfo
            Dim opcs As New SelectFolderDialogOptions
            opcs.Title = Titulo
            ' The dialog starts at the folder currently typed if it resolves, otherwise at
            ' CarpetaInicial converted to a DirectoryInfo.
            opcs.InitialDirectory = {GetCurrentDirectoryInfo(), CarpetaInicial.ToDirectoryInfo}.FirstNotNull
            ' Owner window for the dialog; GetWindow returns Nothing when the control is not
            ' inside a window.
            opcs.CallingWindow = System.Windows.Window.GetWindow(Me)
            Directorio = SelectFolderDialog.SelectFolder(opcs)
            If Directorio IsNot Nothing Then Me.Value = Directorio
        End Sub

        Protected Overrides Sub OnTextChanged(e As System.Windows.Controls.TextChangedEventArgs)
            MyBase.OnTextChanged(e)

            ' Text written from Value is not parsed back; typed text that cannot be resolved sets
            ' Value to Nothing.
            If Not IsUpdatingTextFromValue Then
                Dim DirectoryTyped As IO.DirectoryInfo = GetCurrentDirectoryInfo()
                IsUpdatingValueFromText = True
                Me.Value = DirectoryTyped
                IsUpdatingValueFromText = False
            End If
        End Sub

        Protected Overrides Function TextoDelValue() As String
            Dim Archivo As IO.DirectoryInfo = TryCast(Value, IO.DirectoryInfo)
            Dim RelativePath As String

            ' The relative form is used only when both the base folder and the value exist and the
            ' value lies inside the base, e.g. base C:\Proj with value C:\Proj\Out; otherwise the
            ' base class text is used.
            If RelativePathFromDirectory IsNot Nothing AndAlso Archivo IsNot Nothing AndAlso RelativePathFromDirectory.Contains(Archivo) Then
                RelativePath = RelativePathFromDirectory.RutaRelativa(Archivo)
            Else
                RelativePath = MyBase.TextoDelValue()
            End If

            Return RelativePath
        End Function

        Private Function GetCurrentDirectoryInfo() As IO.DirectoryInfo
            Try
                ' Rooted text wins; otherwise the text is combined with the base folder. With
                ' neither available, or on an exception, the result is Nothing.
                If IO.Path.IsPathRooted(Me.Text) Then
                    Return New IO.DirectoryInfo(Me.Text)
                ElseIf RelativePathFromDirectory IsNot Nothing Then
                    Return RelativePathFromDirectory.CombineDirectory(Me.Text)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
