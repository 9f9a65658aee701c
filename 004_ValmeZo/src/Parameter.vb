Imports Sydadex.Sql
Imports System.Text.RegularExpressions

''' <summary>
''' Parameter of a catalog, dashboard or printable report: a variable (@Key) that the queries
''' use and whose value the user chooses.
''' </summary>
<SDL("PARAMETER")>
Public Class Parameter

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Name of the variable as the queries write it, without the leading @.
    ''' </summary>
    Public Property Key As String
    Public Property Description As String
    Public Property DataType As ParametersDataType
    ''' <summary>
    ''' Value of the parameter; Nothing gives NULL.
    ''' </summary>
    Public Property Value As IExpression
    ''' <summary>
    ''' The value as its text, as the parameter panel edits it (empty text: no value).
    ''' </summary>
    <NoSerialize>
    Public Property ValueSql As String
        Get
            Return Value?.SydadexSql
        End Get
        Set(text As String)
            Value = If(String.IsNullOrWhiteSpace(text), Nothing, Global.Sydadex.Sql.ExtensionesDeString.ToExpression(text))
        End Set
    End Property
    ''' <summary>
    ''' Business item whose values are offered as the list of values to choose from.
    ''' </summary>
    Public Property LOVObjectGUID As String
    ''' <summary>
    ''' For a BusinessItem parameter, the guids of the items the user may choose from.
    ''' </summary>
    Public Property AvailableBusinessItemsGuids As List(Of String)

    ''' <summary>
    ''' The key without spaces around it nor the leading @, as variables are compared.
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property ParamKey As String
        Get
            Return Key?.Trim.TrimStart("@"c)
        End Get
    End Property

    ''' <summary>
    ''' True when the value refers to the parameter itself (@Key inside its own value), which
    ''' could never be resolved.
    ''' </summary>
    Public Function IsRecursive() As Boolean
        If Value Is Nothing OrElse String.IsNullOrEmpty(ParamKey) Then Return False
        Dim sql = Value.SydadexSql
        If sql Is Nothing Then Return False
        Return Regex.IsMatch(sql, "@" & Regex.Escape(ParamKey) & "(?![\w@#$])", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Takes the value of the given parameter; Nothing clears it.
    ''' </summary>
    Public Sub CopyValue(source As Parameter)
        Me.Value = source?.Value
    End Sub

    ''' <summary>
    ''' Takes every setting of the given parameter.
    ''' </summary>
    Public Sub CopyAllFrom(source As Parameter)
        If source Is Nothing Then Return
        Me.Key = source.Key
        Me.Description = source.Description
        Me.DataType = source.DataType
        Me.Value = source.Value
        Me.LOVObjectGUID = source.LOVObjectGUID
        Me.AvailableBusinessItemsGuids = source.AvailableBusinessItemsGuids?.ToList
    End Sub

    ''' <summary>
    ''' A copy that shares no list with this parameter; the value expression is shared, as
    ''' expressions are replaced, not changed, when a value is chosen.
    ''' </summary>
    Public Function Clone() As Parameter
        Dim res As New Parameter
        res.CopyAllFrom(Me)
        Return res
    End Function

    ''' <summary>
    ''' The value is read against the given catalog (its business items and tables).
    ''' </summary>
    Public Sub UpdateCatalog(cat As ICatalog)
        If Value IsNot Nothing Then Value.Catalog = cat
    End Sub

    Public Overrides Function ToString() As String
        Return If(Description, Key)
    End Function
End Class
