Imports Sydadex.Sql
Imports System.Text

''' <summary>
''' Builds user-facing text chosen by the type of the inner exception.
''' </summary>
Public Class ReadingCatalogException
    Inherits SydadexException
    ''' <summary>
    ''' Read by both Message and AdditionalInfo without a null check, so it must be set before
    ''' either is accessed.
    ''' </summary>
    Public Property CatalogLocation As IReadableFileLocation
    ''' <summary>
    ''' Shown only in the download-failure and 404 texts; the other branches identify the catalog by
    ''' its locator instead.
    ''' </summary>
    Public Property FileName As String

    Public Sub New(ex As Exception, catLocation As IReadableFileLocation, fileName As String)
        MyBase.New(ex, False)
        Me.CatalogLocation = catLocation
        Me.FileName = fileName
    End Sub

    Public Overrides ReadOnly Property Message As String
        Get
            Dim ex = Me.InnerException
            ' The locator string is used by every branch that names the catalog, and in the
            ' download branch it is also reduced to a server address.
            Dim locator = Me.CatalogLocation.Localizator
            Dim sb = New StringBuilder
            ' Test more specific types before general ones: FileNotFoundException derives from
            ' IOException, so it must be checked before the IOException branch.
            If TypeOf ex Is Sydadex.Sql.DownloadingException OrElse TypeOf ex Is Net.WebException Then
                Dim uri = locator.TryToUri
                Dim server = If(String.IsNullOrEmpty(uri?.PathAndQuery), locator, locator.Replace(uri.PathAndQuery, String.Empty))
                ' The file name and the server are shown separately, so the user sees which host
                ' to check.
                sb.AppendLine(String.Format(Language.Literals.CouldNotOpenTheCatalogParameterBetweenQuotesOnTheServerParameter, Me.FileName, server).AddCrLf)
                sb.AppendLine(Language.Literals.CheckTheInternetConnectionAndThatTheServerIsWorkingProperly)
            ElseIf TypeOf ex Is SydadexWebException Then
                Dim sydadexWebException = DirectCast(ex, SydadexWebException)
                ' Only 500, 401 and 404 get their own text; any other status shows the exception's
                ' own message.
                If sydadexWebException.Response.StatusCode = Net.HttpStatusCode.InternalServerError Then
                    sb.AppendLine(Language.Literals.CouldNotDownloadTheCatalogDueToAServerError)
                ElseIf sydadexWebException.Response.StatusCode = Net.HttpStatusCode.Unauthorized Then
                    sb.AppendLine(Language.Literals.YouDoNotHavePermissionsToUseTheCatalog)
                ElseIf sydadexWebException.Response.StatusCode = Net.HttpStatusCode.NotFound Then
                    sb.AppendLine(String.Format(Language.Literals.CouldNotFindTheCatalogParameterOnTheServer.AddCrLf, Me.FileName.EntrecomillaSimple))
                    sb.AppendLine(Language.Literals.PerhapsHasBeenMoverOrDeleted)
                Else
                    ' Unlisted statuses fall back to the inner exception's own text, with no
                    ' catalog or server named.
                    sb.AppendLine(ex.Message)
                End If
            ElseIf TypeOf ex Is SydadexException Then
                ' A heading that names the catalog location comes first, and the inner exception's
                ' message follows it unchanged as the detail.
                sb.AppendLine(String.Format(Language.Literals.CouldNotReadTheCatalogParameterBetweenQuotes.AddCrLf, locator))
                sb.AppendLine(ex.Message)
            ElseIf TypeOf ex Is System.IO.FileNotFoundException Then
                sb.AppendLine(String.Format(Language.Literals.CouldNotfindTheCatalogParameter.AddCrLf, locator.EntrecomillaDoble))
                sb.AppendLine(Language.Literals.PerhapsHasBeenMoverOrDeleted)
            ElseIf TypeOf ex Is System.IO.IOException Then
                sb.AppendLine(String.Format(Language.Literals.CouldNotOpenTheCatalogParameterBetweenQuotes, locator).AddCrLf)
                sb.AppendLine(Language.Literals.PerhapsBeingUsedByAnotherProgram)
            Else
                ' This is the catch-all for every other exception type, and the inner message is
                ' not included.
                sb.AppendLine(String.Format(Language.Literals.TheCatalogParameterBetweenParenthesesIsBadDefined, locator))
            End If
            Return sb.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property AdditionalInfo As String
        Get
            ' Gives the serialized catalog location as extra detail, separate from the user-facing
            ' Message.
            Return Me.CatalogLocation.TrySydadexSerialize
        End Get
    End Property
End Class
