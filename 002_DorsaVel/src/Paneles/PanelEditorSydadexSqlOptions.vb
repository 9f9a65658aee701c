Namespace Paneles
''' <summary>
''' Options holder. By default no code-type validation is done and both buttons are shown.
''' </summary>
Public Class PanelEditorSydadexSqlOptions
    Public Property SydadexSql As String
    Public Property NameOfCreate As String
    Public Property ValidateCodeType As PanelEditorSydadexSqlCodeTypes = PanelEditorSydadexSqlCodeTypes.None
    Public Property ShowAcceptButton As Boolean = True
    Public Property ShowCancelButton As Boolean = True
    ''' <summary>The variables replaced in the code the panel runs (a project's active environment's); Nothing for none.</summary>
    Public Property Replacements As IEnumerable(Of Replacement)
End Class
End Namespace
