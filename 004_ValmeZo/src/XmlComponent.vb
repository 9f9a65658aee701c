Imports System.Xml.Linq
Imports Sydadex
Imports Sydadex.Sql
''' <summary>
''' Representa un componente xml de una interfaz de usuario web
''' </summary>
''' <remarks></remarks>
Public Class XmlComponent

    ''' <summary>
    ''' Contenido del componente
    ''' </summary>
    Private Content As String

    ''' <summary>
    ''' Nombre del componente
    ''' </summary>
    Private Name As String

    ''' <summary>
    ''' Crea una instancia de componente web a partir de su definición
    ''' </summary>
    ''' <param name="file">Archivo origen</param>
    Public Sub New(file As String)
        ' The path is used as the component name in error messages. The file is read here, not
        ' when the root is first needed.
        Me.Name = file
        Me.Content = file.ToFileLocation.ReadAllText
    End Sub


    ''' <summary>
    ''' Crea una instancia de componente web a partir de su definición
    ''' </summary>
    ''' <param name="file">Archivo origen</param>
    Public Sub New(file As System.IO.FileInfo)
        Me.Content = file.ReadAllText
        Me.Name = file.FullName
    End Sub

    ''' <summary>
    ''' Obtiene el elemento raíz
    ''' </summary>
    Private _Root As XElement
    Public ReadOnly Property Root As XElement
        Get
            ' The content is parsed once and the result is cached.
            If Me._Root Is Nothing Then
                ' Wrapping in <root> lets several top-level elements, such as template, style and
                ' script, parse as one XML document.
                Dim NewContent = $"<root>{Me.Content}</root>"

                ' Script bodies are wrapped in CDATA so that "<" and "&" in JavaScript are not
                ' parsed as XML. Only a bare "<script>" tag without attributes is handled this
                ' way.
                If NewContent.Contains("<script>") And NewContent.Contains("</script>") Then
                    NewContent = NewContent.Replace("<script>", "<script><![CDATA[")
                    NewContent = NewContent.Replace("</script>", "]]></script>")
                End If
                Try
                    Me._Root = NewContent.ToXml.Root
                Catch ex As Exception
                    ' Parse errors are rethrown with the component name so the faulty file can be
                    ' found.
                    Throw New SydadexException(String.Format(Language.Literals.TheComponentParameterBetweenQuotesNotHaveTheCorrectStructure, Me.Name), ex, False)
                End Try

            End If
            Return Me._Root
        End Get
    End Property

    ''' <summary>
    ''' Obtiene la hoja de estilos
    ''' </summary>
    Public ReadOnly Property StyleCSS As String
        Get
            Dim xChild = Me.Root.GetChild("style")
            If xChild Is Nothing Then Return Nothing
            Return xChild.Value
        End Get
    End Property


    Public ReadOnly Property ViewModelJS As String
        Get
            Dim xChild = Me.Root.GetChild("script")
            If xChild Is Nothing Then Return Nothing
            Return xChild.Value
        End Get
    End Property

    Public ReadOnly Property TemplateHTML As XElement
        Get
            Return Me.Root.GetChild("template")
        End Get
    End Property


End Class
