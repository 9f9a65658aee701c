''' <summary>
''' Plain implementation of ICmlElement: a name, a dictionary of attribute expressions and child
''' elements, plus factory methods that build table rows and table columns. Every column factory
''' starts from a column whose HeaderClass, Class, Format, Header and Value attributes all hold an
''' empty serialized string. The named and DataColumn overloads then overwrite Header with the
''' serialized column name and Value with an @-reference built from that name. Hidden attribute
''' names are matched with EsEquivalente rather than exact string equality.
''' </summary>
Public Class CmlElement
    Implements Sql.ICmlElement

    Public Shared ReadOnly HiddenAttributeNames As IEnumerable(Of String) = {"Name", "AutomaticId"}

    Public Shared Function IsHiddenAttributeName(attName As String) As Boolean
        Return HiddenAttributeNames.Any(Function(hiddenAttName) hiddenAttName.EsEquivalente(attName))
    End Function

    Public Property Name As String Implements Sql.ICmlElement.Name

    Public Property Attributes As Sql.StringDictionary(Of Sql.IExpression) Implements Sql.ICmlElement.Attributes

    Public Property Items As IEnumerable(Of Sql.ICmlElement) Implements Sql.ICmlElement.Items

    Public Shared Function NewTableRow() As CmlElement
        ' A new row has an empty attribute dictionary and its Items left as Nothing.
        Return New CmlElement With {.Name = "TABLE ROW", .Attributes = New Sql.StringDictionary(Of Sql.IExpression)}
    End Function

    Public Shared Function NewTableColumn() As CmlElement
        Dim tableColumn As New CmlElement With {.Name = "Table column", .Attributes = New Sql.StringDictionary(Of Sql.IExpression)}
        tableColumn.Attributes.Add("HeaderClass", String.Empty.SydadexSerialize.ToExpression)
        tableColumn.Attributes.Add("Class", String.Empty.SydadexSerialize.ToExpression)
        tableColumn.Attributes.Add("Format", String.Empty.SydadexSerialize.ToExpression)
        tableColumn.Attributes.Add("Header", String.Empty.SydadexSerialize.ToExpression)
        tableColumn.Attributes.Add("Value", String.Empty.SydadexSerialize.ToExpression)
        Return tableColumn
    End Function

    Public Shared Function NewTableColumn(colName As String) As CmlElement
        Dim tableColumn As CmlElement = NewTableColumn()
        ' A null or empty name keeps the empty defaults from the parameterless overload.
        If colName.NotIsNullOrEmpty Then
            tableColumn.Attributes.AddOrUpdate("Header", colName.SydadexSerialize.ToExpression)
            ' Value becomes an expression of @ followed by the name passed through
            ' EncorchetaSiToca, so the column reads its cell from the row field of that name.
            tableColumn.Attributes.AddOrUpdate("Value", $"@{colName.EncorchetaSiToca}".ToExpression)
        End If
        Return tableColumn
    End Function

    Public Shared Function NewTableColumn(col As DataColumn) As CmlElement
        Dim tableColumn As CmlElement = NewTableColumn()
        ' A Nothing column returns the default column with all five attributes empty.
        If col IsNot Nothing Then
            tableColumn.Attributes.AddOrUpdate("Header", col.ColumnName.SydadexSerialize.ToExpression)
            tableColumn.Attributes.AddOrUpdate("Value", $"@{col.ColumnName.EncorchetaSiToca}".ToExpression)
        End If
        Return tableColumn
    End Function

    Public Overrides Function ToString() As String
        ' Yields the base type text followed by the element name in parentheses, for example a row
        ' shows "(TABLE ROW)" at the end.
        Return $"{MyBase.ToString} ({Me.Name})"
    End Function
End Class
