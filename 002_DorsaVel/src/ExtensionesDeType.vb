' Maps types to the editor class used to edit them, and maps types and SQL column types to
' 16-pixel icons.
Imports System.Runtime.CompilerServices
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports DorsaVel.Controls

Public Module ExtensionesDeType

#Region "Funciones públicas"
    ''' <summary>
    ''' Returns Nothing for a null type or when no rule matches. Otherwise the first check that
    ''' succeeds wins, so a type without a direct PropertyEditor match that has both SDL and
    ''' StringWideningAttribute gets SDLPropertyEditor.
    ''' </summary>
    <Extension>
    Public Function GetEditorType(t As Type) _
                                  As Type
        If t Is Nothing Then Return Nothing
        Dim editor As Type = t.FindConstruction(GetType(PropertyEditor(Of ))) 'buscamos un constructor que directamente derive de "PropertyEditor", normalmente se usa para los tipos básicos
        If editor Is Nothing AndAlso t.HasSdl Then
            editor = GetType(SDLPropertyEditor)
        End If
        If editor Is Nothing AndAlso
           t.HasAttribute(Of StringWideningAttribute) Then
            editor = GetType(StringWideningPropertyEditor)
        End If
        Return editor
    End Function
    ''' <summary>
    ''' Checks run in order. EngineAction also matches subclasses, DirectoryInfo and FileInfo match
    ''' only exactly, and ISheet implementers get a DevExpress image. Anything else uses its
    ''' ImageAttribute icon or the generic edit image.
    ''' </summary>
    <Extension>
    Public Function Icon(t As Type) As ImageSource
        If GetType(EngineAction).IsAssignableFrom(t) Then
            Return BitmapImage("/Resources/img/16x16/worker.png")
        ElseIf GetType(IO.DirectoryInfo) Is t Then
            Return BitmapImage("/Resources/img/16x16/folder.png")
        ElseIf GetType(IO.FileInfo) Is t Then
            Return BitmapImage("/Resources/img/16x16/document_plain.png")
        ElseIf GetType(ISheet).IsAssignableFrom(t) Then
            Return CargarImagenDevExpress("actions", "New_16x16.png")
        Else
            Return Image16(t).IfIsNull(BitmapImage("/Resources/img/16x16/edit.png"))
        End If
    End Function
    ''' <summary>
    ''' SQL types outside the numeric, date, string and boolean groups get Nothing, so callers must
    ''' allow for a missing icon.
    ''' </summary>
    <Extension>
    Public Function Icon(sqlType As SqlDbType) As ImageSource
        If sqlType.IsNumericType Then
            Return BitmapImage("/Resources/img/16x16/db_field_numeric.png")
        ElseIf sqlType.IsDate Then
            Return BitmapImage("/Resources/img/16x16/db_field_date.png")
        ElseIf sqlType.IsString Then
            Return BitmapImage("/Resources/img/16x16/db_field_text.png")
        ElseIf sqlType.IsBoolean Then
            Return BitmapImage("/Resources/img/16x16/db_field_boolean.png")
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns Nothing when the type has no ImageAttribute.
    ''' </summary>
    <Extension>
    Public Function Image32(t As Type) As BitmapImage
        Dim a = t.GetAttribute(Of ImageAttribute)
        If a Is Nothing Then Return Nothing
        Return a.GetBitmapImage32
    End Function
    <Extension>
    Public Function Image16(t As Type) As BitmapImage
        Dim a = t.GetAttribute(Of ImageAttribute)
        If a Is Nothing Then Return Nothing
        Return a.GetBitmapImage16
    End Function
#End Region

End Module
