' Adapts a column description to IColumn and can be built three ways: as an identity key column,
' from explicit values, or from a DataRow of a schema table. When RawColumn is set, it answers
' most queries (foreign key, collation, computed expression, not-null, uniqueness, clustering and
' BkMark), and the values held here serve only as the fallback. Name, ColumnDataType and IsPK
' always come from this object itself.
Imports Crono.Sql

Friend Class SchemaColumn
    Implements IColumn

    Public Property RawColumn() As IColumn

    Private _NullNotNullConstraint As INullNotNullConstraint
    Private _Name As String
    Private _ColumnDataType As String
    Friend IsPrimaryKey As Boolean
    Private _IsNotNull As Boolean
    Private _IsUnique As Boolean
    Private _IsClustered As Boolean

    Private _BkMark As Boolean = False

    ''' <summary>
    ''' Constructor de columna id
    ''' </summary>
    Public Sub New(ByVal identityColumn As String, ByVal isClustered As Boolean)
        ' Reuses the general constructor to make a not-null column that is not BkMark. The name
        ' fills the data type slot only until the next step replaces it with autoincrement.
        Me.New(identityColumn, identityColumn, True, False)

        _ColumnDataType = "autoincrement"
        Me.IsPrimaryKey = True
        Me._IsClustered = isClustered 'Si estamos en mssql entra aquí. En mysql no se usa.
    End Sub

    Public Sub New(ByVal columnName As String, ByVal dataType As String, ByVal isNotNull As Boolean, isBk As Boolean)
        _Name = columnName
        _ColumnDataType = dataType
        _IsNotNull = isNotNull
        _BkMark = isBk
    End Sub

    Public Sub New(ByVal schemaRow As System.Data.DataRow)
        _Name = schemaRow.GetItem(Of String)("ColumnName")
        ' The type text comes from Tecnologia.SqlType reading this same row, and not-null is the
        ' inverse of AllowDBNull.
        _ColumnDataType = Tecnologia.SqlType(schemaRow)

        _IsNotNull = Not schemaRow.GetItem(Of Boolean)("AllowDBNull")
    End Sub

    ''' <summary>
    ''' Foreign key, collation and computed expression exist only through RawColumn and are Nothing
    ''' while it is unset.
    ''' </summary>
    Public ReadOnly Property ForeignKey As IForeignConstraint Implements IColumn.ForeignKey
        Get
            Return RawColumn?.ForeignKey
        End Get
    End Property

    Public ReadOnly Property NullNotNullConstraint As INullNotNullConstraint Implements IColumn.NullNotNullConstraint
        Get
            Return _NullNotNullConstraint
        End Get
    End Property

    Public ReadOnly Property CollationName As String Implements IColumn.CollationName
        Get
            Return RawColumn?.CollationName
        End Get
    End Property

    Public Function Name() As String Implements IColumn.Name

        Return _Name
    End Function

    Public Function ColumnDataType() As String Implements IColumn.ColumnDataType
        Return _ColumnDataType
    End Function

    Public Function IsPK() As Boolean Implements IColumn.IsPK
        Return IsPrimaryKey
    End Function

    Public Function IsFK() As Boolean Implements IColumn.IsFK
        ' True only when RawColumn is set and reports a foreign key.
        IsFK = Not Me.ForeignKey Is Nothing
    End Function

    Public Function IsNotNull() As Boolean Implements IColumn.IsNotNull
        ' A not-null constraint on RawColumn takes precedence. If RawColumn is unset or has no
        ' such constraint, the constructor's flag is used; for example, a DataRow with AllowDBNull
        ' False gives True.
        IsNotNull = If(RawColumn?.NullNotNullConstraint IsNot Nothing, RawColumn.NullNotNullConstraint.IsNotNull, _IsNotNull)
    End Function

    Public Function IsUnique() As Boolean Implements IColumn.IsUnique
        IsUnique = If(RawColumn IsNot Nothing, RawColumn.IsUnique, _IsUnique)
    End Function

    Public Function DefaultValue() As String Implements IColumn.DefaultValue
        ' Always Nothing, whatever RawColumn holds.
        Return Nothing
    End Function

    Public Function IsNonUnique() As Boolean Implements IColumn.IsNonUnique
        IsNonUnique = If(RawColumn IsNot Nothing, RawColumn.IsNonUnique, _IsUnique)
    End Function

    Public Function IsClustered() As Boolean Implements IColumn.IsClustered

        Return If(RawColumn IsNot Nothing, RawColumn.IsClustered, _IsClustered)
    End Function

    Public Function ComputedExpression() As IExpression Implements IColumn.ComputedExpression

        Return RawColumn?.ComputedExpression
    End Function

    Public Function BkMark() As Boolean Implements IColumn.BkMark
        Return If(RawColumn IsNot Nothing, RawColumn.BkMark, _BkMark)
    End Function

End Class
