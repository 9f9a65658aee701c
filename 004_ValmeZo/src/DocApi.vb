' Describes an API response as a tree and the HTTP request that asks for it. ApiData nodes are
' either directories, which hold child items or borrow them from a referenced entity, or leaves,
' which carry a SQL expression. Leaves take their nullability and auto-increment flags from table
' metadata, and DecodeDictionary uses those flags to map an incoming dictionary onto main-table
' columns. ApiPredicate turns an expression and a value into an equality filter; when built from a
' DataRow, it can later match rows through a derived column name. ApiRequest copies the parts of
' an HTTP request and keeps the list of SQL variables, and setting User replaces the user variable
' in that list.
Imports Microsoft.AspNetCore.Http
Imports Sydadex.Sql

Public Class ApiData
    Implements IApiData

    Public Property DirectoryKind As ApiDirectoryKind Implements IApiData.DirectoryKind

    Public ReadOnly Property IsDirectory As Boolean Implements IApiData.IsDirectory
        Get
            ' Any kind other than None makes the node a directory, so it holds children instead of
            ' a value of its own.
            Return Me.DirectoryKind<>ApiDirectoryKind.None
        End Get
    End Property

    Public Property Predicate As Sql.IExpression

    Public Property Expression As Sql.IExpression Implements IApiData.Expression
    Public Property Visible As Boolean = True Implements IApiData.Visible
    Public Property Name As String Implements IApiData.Name
    Public Property IsDescending As Boolean?
    Public Property OrderPosition As Integer?


    Friend Function PredicateSql(variables As IEnumerable(Of Sql.ISqlVariable)) As String
        Dim predicateText As String = Me.Predicate?.SydadexSql
        ' Returns the raw text, possibly Nothing, when there is no predicate or no variables;
        ' otherwise the text is parsed again so the variables can be applied.
        If (predicateText.IsNullOrEmpty) Or (variables.IsNullOrEmpty) Then Return predicateText
        Return predicateText.ToExpression.ApplyVariables(variables)
    End Function

    ''' <summary>
    ''' Keys are matched against the Name of each column in Columns, which can come from a
    ''' referenced entity, and are written back under the last part of the column name. For example,
    ''' an auto-increment column "id" with value Nothing is left out on insert, a value of 5 is kept
    ''' on insert, and the column is always left out on update.
    ''' </summary>
    Public Function DecodeDictionary(dic As ObjectDictionary, mainTable As Sql.ITable, Optional isUpdate As Boolean = False) As ObjectDictionary
        Dim retval As New ObjectDictionary
        If dic IsNot Nothing Then
            For Each column In Me.Columns
                Dim key As String = column.Name
                Dim bi As Sql.IBusinessItem = column.Expression?.BusinessItem
                ' Only keys present in dic whose business item is a column of mainTable are
                ' copied. Everything else is dropped.
                ' An AutoIncrement column with no value is left out, so the source gives its id; an
                ' update never sets it (the predicate finds the row).
                If dic.ContainsKey(key) AndAlso bi.IsColumnFrom(mainTable) AndAlso Not ((isUpdate OrElse dic(key) Is Nothing) AndAlso column.IsDataAutoIncrement) Then
                    Dim colname As String = bi.Definition.ColumnName.DividePorPuntosConsiderandoCorchetes.Last
                    retval.Add(colname, dic(key))
                End If
            Next
        End If
        Return retval
    End Function


    Public ReadOnly Property IsDimension As Boolean
        Get
            ' Directories and nodes without an expression are never dimensions; any other node is
            ' one unless its expression is a measure.
            If Me.IsDirectory Then Return False
            If Me.Expression Is Nothing Then Return False
            Return Not Me.Expression.IsMeasure
        End Get
    End Property

    Public ReadOnly Property Columns As IEnumerable(Of ApiData)
        Get
            ' Only non-directory children count as columns, so nested objects and arrays are
            ' skipped.
            Return Me.ActualItems.EmptyIfNull.Where(Function(i) Not i.IsDirectory).Cast(Of ApiData)
        End Get
    End Property

    Public Property TopFilter As TopFilter Implements IApiData.TopFilter
    Public Property IsNullable As Boolean? Implements IApiData.IsNullable

    ''' <summary>
    ''' Checked in this order: an explicit IsNullable, then the table column, then a fallback. For
    ''' example, with no explicit flag, no table column and an expression that has a business item,
    ''' the result is False.
    ''' </summary>
    Public Function IsDataNullable() As Boolean
        Dim col As ICommonTableColumn = Me.TableColumn
        If Me.IsNullable.HasValue Then
            Return Me.IsNullable
        ElseIf col IsNot Nothing Then
            Return col.IsNullable
        End If
        Return (Me.Expression?.BusinessItem Is Nothing)
    End Function

    ''' <summary>
    ''' Whether the source gives the value of a new row: an identity column of the catalog, or a
    ''' column the source's schema marks AutoIncrement.
    ''' </summary>
    Public Function IsDataAutoIncrement() As Boolean
        If If(Me.TableColumn?.IsIdentity, False) Then Return True
        Dim bi As ICommonBusinessItem = Me.Expression?.BusinessItem
        ' The schema lookup is wrapped in Try with a default of False, so any failure while
        ' reading it counts as not auto-increment; only the first schema column is checked.
        Return bi IsNot Nothing AndAlso [Try](Function() bi.Catalog.Cast(Of ICommonCatalog).GetSchema(bi.QueryLov).Columns(0).AutoIncrement, False)
    End Function

    Public Function TableColumn() As ICommonTableColumn
        Dim expr As Sql.IExpression = Me.Expression
        If expr IsNot Nothing Then
            ' A business item is replaced by its definition so that a column name beneath it can
            ' be resolved.
            If expr.IsBusinessItem Then expr = expr.BusinessItem.Definition
            If expr.IsColumnName Then
                ' Single requires the expression to name exactly one column.
                Dim c As Sql.ITableColumn = expr.TableColumns.Single
                ' Looks the column up again by equivalent name in its table's own column list, so
                ' the result carries metadata such as IsIdentity and IsNullable.
                If c?.Table IsNot Nothing Then Return c.Table.TableColumns.Where(Function(c1) c1.Name.EsEquivalente(c.Name)).FirstOrDefault
            End If
        End If
        Return Nothing
    End Function





    Public Function GetClassDefinition(lang As GeneratorLanguages) As String
        Return LanguageGenerator.Create(lang).GetClassDefinition(Me)
    End Function

    Public ReadOnly Property IsEntity As Boolean
        Get
            Return Not EntityName.IsNullOrEmpty
        End Get
    End Property

    Public Property EntityName As String Implements IApiData.EntityName
    Public ReadOnly Property FullEntityName As String
        Get
            ' For example, ObjectArray with EntityName "Order" gives "Array<Order>", and kind None
            ' gives an empty string.
            Select Case Me.DirectoryKind
                Case ApiDirectoryKind.Scalar
                    Return "Scalar"
                Case ApiDirectoryKind.Array
                    Return "Array<Scalar>"
                Case ApiDirectoryKind.Object : Return Me.EntityName
                Case ApiDirectoryKind.ObjectArray : Return $"Array<{Me.EntityName}>"
                Case ApiDirectoryKind.Dictionary : Return "Dictionary"
                Case Else : Return String.Empty
            End Select
        End Get
    End Property
    Public Property ReferencedEntityName As String Implements IApiData.ReferencedEntityName
    Public Property ReferencedEntity As ApiData

    Public ReadOnly Property ActualItems As IEnumerable(Of IApiData) Implements IApiData.ActualItems
        Get
            ' Follows the ReferencedEntity chain to the first node that has no reference and uses
            ' that node's Items.
            Dim r As ApiData = Me.ReferencedEntity
            If r Is Nothing Then
                Return Me.Items.EmptyIfNull
            Else
                Return r?.ActualItems.EmptyIfNull
            End If
        End Get
    End Property

    Public Property Items As IEnumerable(Of IApiData) Implements IApiData.Items

    Public Iterator Function AllEntities() As IEnumerable(Of ApiData)
        For Each di In Me.AllItems
            ' DirectCast requires every item from AllItems to be an ApiData.
            Dim d As ApiData = DirectCast(di, ApiData)
            If d.IsEntity AndAlso d.EntityName.NotIsNullOrEmpty Then
                Yield d
            End If
        Next
    End Function

End Class



Public Class ApiPredicate

    Public Property Expression As Sql.IExpression

    Public Property Value As Object

    Public Property ApiData As ApiData

    Public Property IsPosponible As Boolean

    Friend ReadOnly PostponibleColumnName As String

    Public Sub New()
    End Sub

    Public Sub New(expr As Sql.IExpression)
        Me.Expression = expr
    End Sub

    Public Sub New(row As DataRow, prop As ApiData)
        ' The value is read from the row column named after the node.
        Me.New(prop.Expression, row(prop.Name))
        Me.ApiData = prop
        Me.IsPosponible = True
        ' Combines the node name with the first four characters of the MD5 of its SQL text; Match
        ' later reads the row column with this name.
        Me.PostponibleColumnName = $"{Me.ApiData.Name} {Me.ApiData.Expression.SydadexSql.MD5.Left(4)}"
    End Sub

    Public Sub New(expr As Sql.IExpression, value As Object)
        Me.Value = value
        Try
            ' Builds the text "expression=serialized value"; if serializing or parsing fails, a
            ' placeholder literal is used instead of letting the error through.
            Me.Expression = $"{expr.SydadexSql}={Sql.SydadexConvert.SydadexSerialize(value)}".ToExpression
        Catch ex As Exception
            Me.Expression = $"{expr.SydadexSql}='??'".ToExpression()
        End Try
    End Sub

    Public Function Match(dr As DataRow) As Boolean
        ' Valid only for predicates built from a DataRow, which are the only ones that set
        ' IsPosponible and ApiData.
        If Not Me.IsPosponible Or Me.ApiData Is Nothing Then Throw New NotExpectedException
        ' Equals compares against the value read at construction, so matching types are needed for
        ' a match.
        Return dr(Me.PostponibleColumnName).Equals(Me.Value)
    End Function

End Class

Public Class ApiRequest

    Public Sub New(req As HttpRequest)
        Me.HttpRequest = req
        Me._Host = req.Host.ToString
        Me._Path = req.Path
        Me.Method = req.Method.ToHttpMethod
        Me.QueryString = New Sql.StringDictionary(Of String)
        ' Each query entry is stored as the ToString of its values.
        For Each tk In req.Query.EmptyIfNull
            Me.QueryString.Add(tk.Key, tk.Value.ToString)
        Next
        ' An empty body becomes Nothing, which makes BodyDictionary return Nothing.
        Me.Body = req.ContentString.NullIfEmpty
        Me.AuthorizationToken = req.WebToken
    End Sub

    Public Sub New(path As String)
        Me.New(path, Nothing)
    End Sub

    ''' <summary>
    ''' Method keeps its default of Get, and QueryString and Body stay Nothing; assigning User also
    ''' puts the user variable into Variables.
    ''' </summary>
    Public Sub New(path As String, user As AuthenticatedUser)
        Me._Path = path
        Me.User = user
    End Sub

    Public Function MethodAndPath() As String
        Return $"{Me.Method.ToString} {Me.Path}"
    End Function


    Public Property ExecutedQueries As New List(Of SydadexSqlExecutionRequest)
    Public ReadOnly Property ExecutedSqlQueries As IEnumerable(Of String)
        Get
            ' Flattens the SQL text of every recorded execution request.
            Return Me.ExecutedQueries.AllSqls
        End Get
    End Property

    Public ReadOnly Property Host As String
    Public ReadOnly Property Path As String

    ''' <summary>
    ''' Requests built with a user always hold that user's variable here, and the User setter keeps
    ''' it current.
    ''' </summary>
    Public ReadOnly Variables As New List(Of Sql.ISqlVariable)

    Public Property PathDictionary As Sql.StringDictionary(Of String)
    Public Property Method As Net.Http.HttpMethod = Net.Http.HttpMethod.Get
    Public Property QueryString As Sql.StringDictionary(Of String)
    Public Property AuthorizationToken As WebToken
    Public Property Body As String
    Public Property Filter As Object
    Public Property HttpRequest As HttpRequest


    Public ReadOnly Property BodyDictionary As ObjectDictionary
        Get
            Dim json As String = Me.Body
            If json Is Nothing Then Return Nothing
            Return json.JsonToDictionary
        End Get
    End Property

    Public Property User As AuthenticatedUser
        Set(value As AuthenticatedUser)
            Me._User = value
            ' Al cambiar el valor del usuario, si hay una variable asignada se borra y se agrega la nueva
            Dim userVariable As Sql.ISqlVariable = ExtensionesDeAuthenticatedUser.UserVariable(Me.User)
            Dim currentVariableUser As Sql.ISqlVariable = Me.Variables.EmptyIfNull.SkipNulls.Where(Function(v) v.Name = userVariable.Name).FirstOrDefault
            ' Removes only the first variable with the same name; when there is none, Remove gets
            ' Nothing and the list is left unchanged.
            Me.Variables.Remove(currentVariableUser)
            Me.Variables.Add(userVariable)
        End Set
        Get
            Return Me._User
        End Get
    End Property
    Private _User As AuthenticatedUser

End Class
