Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Holds a foreign key's settable fields and exposes them through IForeignConstraint members
    ''' that only return them, so setting ConstraintName, Table, TableColumns or OnDelete is how the
    ''' interface values change.
    ''' </summary>
    Public Class ForeignConstraint
        Implements IForeignConstraint

        Public Property ConstraintName As String
        Public Property Columns As New List(Of String)
        Public Property Table As IIdentifier
        Public Property TableColumns As New List(Of String)
        Public Property OnDelete As OnDeleteOptions

        Public ReadOnly Property Name As String Implements IForeignConstraint.Name
            Get
                Return ConstraintName
            End Get
        End Property
        Public ReadOnly Property ReferencedTable As IIdentifier Implements IForeignConstraint.ReferencedTable
            Get
                Return Table
            End Get
        End Property
        Public ReadOnly Property ReferencedColumns As IList(Of String) Implements IForeignConstraint.ReferencedColumns
            Get
                Return TableColumns
            End Get
        End Property
        Public ReadOnly Property OnDeleteOption As OnDeleteOptions Implements IForeignConstraint.OnDeleteOption
            Get
                Return OnDelete
            End Get
        End Property

        ''' <summary>
        ''' A non-empty ConstraintName always wins; otherwise the name is built from the table and
        ''' column, so table Orders with column CustomerId gives "FK_Orders_CustomerId", and a
        ''' Nothing tableName gives "FK__CustomerId".
        ''' </summary>
        Public Function GetForeignKeyName(tableName As IIdentifier, columnName As String) As String Implements IForeignConstraint.GetForeignKeyName
            If Not String.IsNullOrEmpty(ConstraintName) Then Return ConstraintName
            Return $"FK_{tableName?.Name}_{columnName}"
        End Function

        ''' <summary>
        ''' Each of the four named options maps to its clause; any other value returns Nothing, and
        ''' SydadexSQL then leaves the clause out.
        ''' </summary>
        Public Shared Function OnDeleteSql(o As OnDeleteOptions) As String
            Select Case o
                Case OnDeleteOptions.SinAccion : Return "ON DELETE NO ACTION"
                Case OnDeleteOptions.Cascada : Return "ON DELETE CASCADE"
                Case OnDeleteOptions.EstablecerNull : Return "ON DELETE SET NULL"
                Case OnDeleteOptions.EstablecerDefault : Return "ON DELETE SET DEFAULT"
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>The column-level REFERENCES clause.</summary>
        Public Function SydadexSQL() As String Implements IForeignConstraint.SydadexSQL
            ' When TableColumns is empty the column list is left out, so the clause names only the
            ' table; otherwise each column goes through Identifier.Bracket and the columns are
            ' joined with ", " inside parentheses.
            Dim cols = If(TableColumns.Count = 0, String.Empty, $"({String.Join(", ", TableColumns.Select(Function(c) Identifier.Bracket(c)))})")
            ' Dropping the Nothing part means a missing ON DELETE clause leaves no trailing space;
            ' with OnDelete Cascada and one column the result is "REFERENCES", the table's
            ' FullName, the bracketed column list, then " ON DELETE CASCADE".
            Return String.Join(" ", {$"REFERENCES {Table?.FullName}{cols}", OnDeleteSql(OnDelete)}.Where(Function(s) s IsNot Nothing))
        End Function

        ''' <summary>
        ''' Returns exactly the SydadexSQL text, so both interface members always agree.
        ''' </summary>
        Public Function CronoSQL() As String Implements IForeignConstraint.CronoSQL
            Return SydadexSQL()
        End Function
    End Class
End Namespace
