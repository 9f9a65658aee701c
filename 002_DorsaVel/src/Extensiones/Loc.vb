Imports System.Windows.Markup

Namespace Global.Sydadex.Extensiones
''' <summary>
''' {ext:Loc Name}: the text of Literals.Name in the current UI language (the key itself when the
''' resources have no such text).
''' </summary>
<MarkupExtensionReturnType(GetType(String))>
Public Class Loc
    Inherits MarkupExtension

    Public Property Key As String

    Public Sub New()
    End Sub

    Public Sub New(key As String)
        Me.Key = key
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        If String.IsNullOrEmpty(Key) Then Return String.Empty
        Return If(ValmeZo.Language.Literals.ResourceManager.GetString(Key, ValmeZo.Language.Literals.Culture), Key)
    End Function
End Class
End Namespace
