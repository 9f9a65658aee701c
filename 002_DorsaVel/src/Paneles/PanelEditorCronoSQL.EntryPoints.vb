Imports ValmeZo

Namespace Paneles
''' <summary>
''' The editor's entry points under their Sydadex names (PanelEditorSydadexSQL is the project's alias of this
''' class).
''' </summary>
Partial Public Class PanelEditorCronoSQL

    ''' <summary>
    ''' The commands shown as buttons in the panel's right corner (style botonComando).
    ''' </summary>
    Public ReadOnly Property Actions As IEnumerable(Of Comando)
        Get
            Return {ExecuteCommand, VerifyCommand}
        End Get
    End Property

    Public Shared Function EditSydadexSql(sydadexSql As String, context As EngineContext) As String
        Return EditCronoSql(sydadexSql, context)
    End Function

    ''' <summary>
    ''' Opens the editor with options given under the new name; they are copied into the old-named options
    ''' the panel reads.
    ''' </summary>
    Public Shared Function Show(options As PanelEditorSydadexSqlOptions, context As EngineContext) As PanelResult(Of String)
        Dim cronoOptions = TryCast(options, PanelEditorCronoSqlOptions)
        If cronoOptions Is Nothing Then
            cronoOptions = New PanelEditorCronoSqlOptions With {
                .SydadexSql = options?.SydadexSql,
                .NameOfCreate = options?.NameOfCreate,
                .ValidateCodeType = If(options Is Nothing, PanelEditorSydadexSqlCodeTypes.None, options.ValidateCodeType),
                .ShowAcceptButton = options Is Nothing OrElse options.ShowAcceptButton,
                .ShowCancelButton = options Is Nothing OrElse options.ShowCancelButton,
                .Replacements = options?.Replacements}
        End If
        Return Show(cronoOptions, context)
    End Function
End Class
End Namespace
