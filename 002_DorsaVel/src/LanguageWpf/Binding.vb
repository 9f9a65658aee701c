Imports System.Globalization
Imports System.Windows.Markup

Namespace LanguageWpf
''' <summary>
''' {wpf:Binding Descripciones!Alias}: a localized text. The key is the part after '!' (the part
''' before it names the old resource set), looked up in <see cref="ValmeZo.Language.Literals"/>; Esp is the Spanish
''' text, used when the language is Spanish or when the resources have no such key. Language names
''' the culture to use; any other value (or none) means the current UI language.
''' </summary>
<MarkupExtensionReturnType(GetType(String))>
Public Class Binding
    Inherits MarkupExtension

    Public Property Path As String
    Public Property Language As String
    Public Property Esp As String

    Public Sub New()
    End Sub

    Public Sub New(path As String)
        Me.Path = path
    End Sub

    Public ReadOnly Property Key As String
        Get
            If String.IsNullOrEmpty(Path) Then Return String.Empty
            Return Path.Substring(Path.LastIndexOf("!"c) + 1)
        End Get
    End Property

    Private Function Cultura() As CultureInfo
        If Not String.IsNullOrEmpty(Language) Then
            Try
                Dim c = CultureInfo.GetCultureInfo(Language)
                If c.Name <> String.Empty Then Return c
            Catch ex As CultureNotFoundException
            End Try
        End If
        Return If(ValmeZo.Language.Literals.Culture, CultureInfo.CurrentUICulture)
    End Function

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim culture = Cultura()
        If Esp IsNot Nothing AndAlso culture.TwoLetterISOLanguageName = "es" Then Return Esp
        If Key = String.Empty Then Return If(Esp, String.Empty)
        Return If(ValmeZo.Language.Literals.ResourceManager.GetString(Key, culture), If(Esp, Key))
    End Function
End Class
End Namespace
