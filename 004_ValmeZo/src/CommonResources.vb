Imports System.IO
Imports Sydadex.Sql

''' <summary>
''' Files shipped inside this assembly (folder Resources, embedded as "ValmeZo.CommonResources.name"):
''' the update info of this build, the pages the web server and the sign-in listener answer with,
''' the markdown page template, the help sitemap, the word lists and the SQL editor scheme.
''' </summary>
Public MustInherit Class CommonResources
    Implements IStatic

    Protected Sub New()
    End Sub

    Private Const Prefix As String = "ValmeZo.CommonResources."

    ''' <summary>
    ''' The text of an embedded file; Nothing when the assembly does not hold it.
    ''' </summary>
    Public Shared Function ReadText(fileName As String) As String
        Using s = GetType(CommonResources).Assembly.GetManifestResourceStream(Prefix & fileName)
            If s Is Nothing Then Return Nothing
            Using r As New StreamReader(s, System.Text.Encoding.UTF8)
                Return r.ReadToEnd
            End Using
        End Using
    End Function

    Private Shared Function ReadLines(fileName As String) As List(Of String)
        Return ReadText(fileName).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(l) l.Trim).Where(Function(l) l.Length > 0).ToList
    End Function

    Private Shared _UpdateInfo As Global.ValmeZo.UpdateInfo

    ''' <summary>
    ''' The update info of this build (file UPDATES, in the text the release writes), read once.
    ''' </summary>
    Public Shared ReadOnly Property UpdateInfo As Global.ValmeZo.UpdateInfo
        Get
            If _UpdateInfo Is Nothing Then _UpdateInfo = ReadText(Global.ValmeZo.UpdateInfo.Filename).SydadexDeserialize(Of Global.ValmeZo.UpdateInfo)
            Return _UpdateInfo
        End Get
    End Property

    ''' <summary>
    ''' Page shown in the browser after signing in or out; {Title}, {Message} and {EndMessage} are
    ''' replaced by the caller.
    ''' </summary>
    Public Shared ReadOnly Property AuthRedirectPage As String
        Get
            Return ReadText("AuthRedirectPage.html")
        End Get
    End Property

    ''' <summary>
    ''' A new document on each read, so a caller may change it.
    ''' </summary>
    Public Shared ReadOnly Property Response404 As XDocument
        Get
            Return XDocument.Parse(ReadText("Response404.html"))
        End Get
    End Property

    Public Shared ReadOnly Property Response500 As XDocument
        Get
            Return XDocument.Parse(ReadText("Response500.html"))
        End Get
    End Property

    ''' <summary>
    ''' Addresses of the help pages, one a line; those ending in "/" are folders.
    ''' </summary>
    Public Shared ReadOnly Property HelpSitemap As IEnumerable(Of String)
        Get
            Return ReadLines("HelpSitemap.txt")
        End Get
    End Property

    ''' <summary>
    ''' Spanish words with their accents, one a line.
    ''' </summary>
    Public Shared ReadOnly Property LemarioES As String
        Get
            Return ReadText("LemarioES.txt")
        End Get
    End Property

    ''' <summary>
    ''' Catalan words with their accents, one a line.
    ''' </summary>
    Public Shared ReadOnly Property LemarioCA As String
        Get
            Return ReadText("LemarioCA.txt")
        End Get
    End Property

    ''' <summary>
    ''' The page a markdown document is rendered into: one head, and one div in the body that
    ''' receives the content. A new document on each read, as callers add to it.
    ''' </summary>
    Public Shared ReadOnly Property DefaultMarkdownTemplateHtml As XDocument
        Get
            Return XDocument.Parse(ReadText("DefaultMarkdownTemplate.html"))
        End Get
    End Property

    ''' <summary>
    ''' The root component of markdown pages: one div whose "component content" placeholder takes
    ''' the elements of the page that uses it.
    ''' </summary>
    Public Shared ReadOnly Property DefaultMarkdownTemplate As ICmlElement
        Get
            Dim element As New CmlElement With {.Name = "COMPONENT", .Attributes = New StringDictionary(Of IExpression)}
            element.Attributes.Add("Name", ExtensionesDeObject_Sql.SydadexSerialize(CmlComponent.DefaultMarkdownTemplateName).ToExpression)
            element.Items = {New CmlElement With {.Name = "div", .Attributes = New StringDictionary(Of IExpression), .Items = {New CmlElement With {.Name = "component content", .Attributes = New StringDictionary(Of IExpression)}}}}
            Return element
        End Get
    End Property

    ''' <summary>
    ''' Lexer scheme of the SQL editor (Transact-SQL).
    ''' </summary>
    Public Shared ReadOnly Property MsSqlXml As String
        Get
            Return ReadText("MsSql.xml")
        End Get
    End Property

    Public Shared ReadOnly Property EULA As String
        Get
            Return ReadText("EULA.txt")
        End Get
    End Property

End Class
