' Wraps a failure to save a configuration file, naming its full path in the message.
Imports Sydadex.Sql
Imports System.IO

Public Class SaveConfigException
    Inherits SydadexException
    Public Sub New(fi As FileInfo, innerException As Exception)
        ' The null-conditional lets a Nothing file through; String.Format then leaves that slot
        ' empty.
        MyBase.New(String.Format(Language.Literals.UnexpectedProblemSavingParameterBetweenQuotes, fi?.FullName), innerException, False)
    End Sub
End Class
