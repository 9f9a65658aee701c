Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A column as a CREATE TABLE writes it: name, type, NULL/NOT NULL, keys, default,
    ''' computed expression and REFERENCES.
    ''' </summary>
    Public Class ColumnDefinition
        Implements IColumn, INullNotNullConstraint

        Public Property ColumnName As String
        Public Property DataType As String
        ''' <summary>
        ''' Three states: True for NOT NULL, False for NULL, Nothing when the definition wrote
        ''' neither; Nothing with no primary key makes NullNotNullConstraint return Nothing.
        ''' </summary>
        Public Property NotNull As Boolean?
        Public Property PrimaryKey As Boolean
        Public Property Unique As Boolean
        Public Property Clustered As Boolean
        Public Property [Default] As String
        Public Property Computed As IExpression
        Public Property IsBusinessKey As Boolean
        Public Property Collation As String
        ''' <summary>
        ''' Any non-Nothing value makes IsFK True and is what ForeignKey hands out.
        ''' </summary>
        Public Property Reference As ForeignConstraint

        Public Function Name() As String Implements IColumn.Name
            Return ColumnName
        End Function
        Public Function ColumnDataType() As String Implements IColumn.ColumnDataType
            Return DataType
        End Function
        Public Function IsPK() As Boolean Implements IColumn.IsPK
            Return PrimaryKey
        End Function
        Public Function IsFK() As Boolean Implements IColumn.IsFK
            Return Reference IsNot Nothing
        End Function
        ''' <summary>
        ''' A primary key counts as not null whatever NotNull holds: PrimaryKey True with NotNull
        ''' Nothing or False still gives True.
        ''' </summary>
        Public Function IsNotNull() As Boolean Implements IColumn.IsNotNull
            Return PrimaryKey OrElse NotNull.GetValueOrDefault
        End Function
        ''' <summary>
        ''' The INullNotNullConstraint view delegates to IsNotNull(), so both interfaces always
        ''' report the same nullability.
        ''' </summary>
        Private ReadOnly Property INullNotNullConstraint_IsNotNull As Boolean Implements INullNotNullConstraint.IsNotNull
            Get
                Return IsNotNull()
            End Get
        End Property
        Public Function IsUnique() As Boolean Implements IColumn.IsUnique
            Return Unique
        End Function
        ''' <summary>
        ''' No non-unique flag is kept, so every column reports False here.
        ''' </summary>
        Public Function IsNonUnique() As Boolean Implements IColumn.IsNonUnique
            Return False
        End Function
        Public Function IsClustered() As Boolean Implements IColumn.IsClustered
            Return Clustered
        End Function
        Public Function DefaultValue() As String Implements IColumn.DefaultValue
            Return [Default]
        End Function
        Public Function ComputedExpression() As IExpression Implements IColumn.ComputedExpression
            Return Computed
        End Function
        Public Function BkMark() As Boolean Implements IColumn.BkMark
            Return IsBusinessKey
        End Function
        Public ReadOnly Property ForeignKey As IForeignConstraint Implements IColumn.ForeignKey
            Get
                Return Reference
            End Get
        End Property
        ''' <summary>
        ''' The column is its own constraint object, returned only when nullability was written or
        ''' implied by the key: NotNull Nothing with PrimaryKey False gives Nothing, while NotNull
        ''' False gives Me.
        ''' </summary>
        Public ReadOnly Property NullNotNullConstraint As INullNotNullConstraint Implements IColumn.NullNotNullConstraint
            Get
                Return If(NotNull.HasValue OrElse PrimaryKey, Me, Nothing)
            End Get
        End Property
        Public ReadOnly Property CollationName As String Implements IColumn.CollationName
            Get
                Return Collation
            End Get
        End Property

        ''' <summary>
        ''' Gives the name through Identifier.Bracket, a space, then DataType as written; keys,
        ''' nullability, default and reference are left out.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"{Identifier.Bracket(ColumnName)} {DataType}"
        End Function
    End Class
End Namespace
