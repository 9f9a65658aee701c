Imports System.Runtime.CompilerServices

Partial Public Module ExtensionesDeString

    ''' <summary>
    ''' The SydadexSql of the text parsed against the catalog, as Sydadex.Sql's
    ''' ToExpression(sydadexSql, catalog As ICatalog). Callers write text.ToExpression(Nothing)
    ''' meaning "no catalog": Nothing also fits ToExpression(text, scalarType As ScalarDataType?),
    ''' so this overload is preferred within the module, and its ICommonCatalog (an ICatalog) is
    ''' closer than ICatalog: such calls parse the text wherever both modules are imported.
    ''' </summary>
    <Extension(), OverloadResolutionPriority(1)>
    Public Function ToExpression(sydadexSql As String, catalog As ICommonCatalog) As IExpression
        Return Global.Sydadex.Sql.ExtensionesDeString.ToExpression(sydadexSql, catalog)
    End Function

End Module
