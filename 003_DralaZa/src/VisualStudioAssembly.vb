' Reads and edits assembly attributes in a project's AssemblyInfo file by running regular
' expressions over its raw text. The constructor picks the file: an AssemblyInfo.vb in the top
' directory, else a single one anywhere below, else a single AssemblyInfo.cs. When none qualifies,
' File stays Nothing and GetValue returns Nothing. Product, company and description are captured
' once at construction, while the other properties read the file again on each access. Setters go
' through SetProperty, which writes the file at once and checks the result by reading it back.
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

Public Class VisualStudioAssembly

    Private ReadOnly File As IO.FileInfo

    Property AssemblyProduct As String

    Property Company As String

    Property AssemblyDescription As String

    Sub New(dir As IO.DirectoryInfo)

        ' SingleOrDefault throws when more than one AssemblyInfo.vb is found at a level.
        File = dir.FindFilesTopDirectory("AssemblyInfo.vb").SingleOrDefault

        If File Is Nothing Then
            File = dir.FindFilesAllDirectories("AssemblyInfo.vb").SingleOrDefault
            If File Is Nothing Then
                Dim candidates = dir.FindFilesAllDirectories("AssemblyInfo.cs").ToList
                ' Several C# candidates leave File as Nothing instead of throwing.
                If candidates.Count = 1 Then File = candidates.Single
            End If
        End If

        If Not File Is Nothing Then
            AssemblyProduct = GetValue("AssemblyProduct")
            Company = GetValue("Company")
            AssemblyDescription = GetValue("AssemblyDescription")

        End If

    End Sub

    Property AssemblyInformationalVersion() As String
        Get
            Dim InformationalVersionText = GetValue("AssemblyInformationalVersion")
            Dim v = InformationalVersionText?.TryToVersion
            ' Falls back to AssemblyFileVersion when the informational text is missing or
            ' TryToVersion cannot parse it.
            Return v.IfIsNull(AssemblyFileVersion)?.ToString
        End Get
        Set(value As String)
            SetProperty("AssemblyInformationalVersion", value)
        End Set
    End Property

    Property AssemblyFileVersion() As Version
        Get
            Return GetValue("AssemblyFileVersion").TryToVersion
        End Get
        Set(value As Version)
            SetProperty("AssemblyFileVersion", value.ToString)
        End Set
    End Property

    Property Title() As String
        Get
            Return GetValue("Title")
        End Get
        Set(value As String)
            SetProperty("Title", value)
        End Set
    End Property

    ''' <exception cref="Sydadex.Sql.SydadexException">Propiedad no encontrada o más de una encontrada</exception>
    Property AssemblyVersion() As Version
        Get
            Return GetValue("AssemblyVersion").TryToVersion
        End Get
        Set(value As Version)
            SetProperty("AssemblyVersion", value.ToString)
        End Set
    End Property


    ReadOnly Property MainColor() As Color?
        Get
            Dim n = GetValue("ThemeColor")
            ' Without a ThemeColor attribute the result is an empty Color?.
            Return If(n Is Nothing, New Color?, New NamedColor(n).ToDrawingColor)
        End Get
    End Property

    Private Function GetValue(name As String) As String
        Dim rx = RegExFor(name)
        Dim s = EmptyIfNull(File?.ReadAllText)
        ' No file, or zero or several matches, give Nothing. The pattern also matches inside longer
        ' names, so Title matches AssemblyTitle("x") and Company matches AssemblyCompany.
        If rx.Matches(s).Count = 1 Then
            Return rx.Match(s).Groups.Item(1).Value
        Else
            Return Nothing
        End If

    End Function

    Friend Sub SetProperty(name As String, value As String)

        Dim rx = RegExFor(name)
        Dim contenido = EmptyIfNull(File?.ReadAllText)
        If rx.Matches(contenido).Count = 1 Then
            ' value is used as a Regex replacement string, so "$" in it is doubled to be written
            ' literally.
            contenido = rx.Replace(contenido, String.Format("{0}(""{1}"")", name, value?.Replace("$", "$$")))
            ' Only name("...") is matched, so a prefix is kept: replacing Title in
            ' AssemblyTitle("a") gives AssemblyTitle("b"). The file is written before the check
            ' below.
            File.WriteText(contenido)
            ' A value containing a double quote no longer matches, so GetValue gives Nothing and
            ' this throws. Nothing is written as "" and passes, since VB compares Nothing equal to
            ' an empty string.
            If GetValue(name) <> value Then Throw New SydadexException(String.Format(Literals.PropertyPArameterBetweenQuotesasNotBeenProperlyAssignedInParameter, name, File.FullName))
        Else
            Throw New SydadexException(String.Format(Literals.PropertyParameterBetweenQuotesNotFoundInParameter, name, If(File?.FullName, "AssemblyInfo")))
        End If

    End Sub

    ReadOnly Property AssemblyMetadata As Dictionary(Of String, String)
        Get
            Dim dictionary = New Dictionary(Of String, String)
            ' Each line containing AssemblyMetadata is parsed against the exact attribute layout;
            ' a repeated key makes Add throw.
            For Each linea As String In (File?.ReadAllText).Lineas
                If linea.Contains("AssemblyMetadata") Then
                    Dim s = linea.UnFormat("<Assembly: AssemblyMetadata(""{0}"", ""{1}"")>", True)
                    dictionary.Add(s(0), s(1))
                End If
            Next
            Return dictionary
        End Get
    End Property

    Private Function RegExFor(name As String) As Regex
        Dim format As String = String.Format("{0}(""{{0}}"")", name)
        ' Escapes the parentheses so they match literally; the doubled braces leave {0} in place
        ' for the capture group.
        format = format.Replace("(", "\(").Replace(")", "\)")
        ' For example, AssemblyVersion gives AssemblyVersion\("([^"]*)"\), capturing
        ' 1.0.0.0. A value containing a double quote does not match, nor does a line commented
        ' out with ' or //, as the template's ' <Assembly: AssemblyVersion("1.0.*")>.
        Return New Regex("(?<!^[ \t]*(?:'|//).*)" & String.Format(format, "([^""]*)"), RegexOptions.Multiline)
    End Function

    ''' <exception cref="Sydadex.Sql.SydadexException">Propiedad no encontrada o más de una encontrada</exception>
    Property AssemblyCopyright() As String
        Get
            Return GetValue("AssemblyCopyright")
        End Get
        Set(value As String)
            SetProperty("AssemblyCopyright", value)
        End Set
    End Property

    Property Trademark As String
        Get
            Return GetValue("Trademark")
        End Get
        Set(value As String)
            SetProperty("Trademark", value)
        End Set
    End Property


End Class
