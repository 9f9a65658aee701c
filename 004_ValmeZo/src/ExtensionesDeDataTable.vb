Imports System.IO
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Xml
Imports Sydadex.Sql

Partial Public Module ExtensionesDeDataTable
    Public Const StatisticsDataTableColumnNameField As String = "ColumnName"
    Public Const StatisticsDataTableColumnTypeField As String = "ColumnType"
    Public Const StatisticsDataTableHasNullsField As String = "HasNull"
    Public Const StatisticsDataTableContainsUniqueValuesField As String = "ContainsUniqueValues"
    ''' <summary>
    ''' This string is the column name consumers see in the result table. Changing it changes the
    ''' schema of the result.
    ''' </summary>
    Public Const StatisticsDataTableDistinctValuesCountField As String = "DinstinctValuesCount"

    ''' <summary>Returns a DataTable with one row per column of the table, with its name, type, whether it has nulls, whether its values are unique and the count of distinct values</summary>
    ''' <returns>A DataTable with statistics about the columns</returns>
    <Extension>
    Public Function Statistics(dt As DataTable) As DataTable
        Dim dtStatistics As New DataTable("Statistics")
        dtStatistics.Columns.Add(StatisticsDataTableColumnNameField, GetType(String))
        dtStatistics.Columns.Add(StatisticsDataTableColumnTypeField, GetType(String))
        dtStatistics.Columns.Add(StatisticsDataTableHasNullsField, GetType(Boolean))
        dtStatistics.Columns.Add(StatisticsDataTableContainsUniqueValuesField, GetType(Boolean))
        dtStatistics.Columns.Add(StatisticsDataTableDistinctValuesCountField, GetType(Integer))

        'Generamos listas de valores de cada columna en filas
        Dim mapColumns2Values As New Dictionary(Of DataColumn, List(Of Object))
        For Each col As DataColumn In dt.Columns
            mapColumns2Values(col) = New List(Of Object)
        Next
        For Each dr As DataRow In dt.Rows
            For Each col As DataColumn In dt.Columns
                mapColumns2Values(col).Add(dr(col))
            Next
        Next

        'Rellenamos datos en el datatable
        For Each col As DataColumn In dt.Columns
            Dim dr As DataRow = dtStatistics.NewRow
            Dim valuesByRow = mapColumns2Values(col)
            ' Distinct uses the default equality of the boxed values, and all DBNull cells count
            ' as one value. For the cells 1, 1 and DBNull the distinct count is 2 and
            ' ContainsUniqueValues is False.
            Dim distinctValuesByRowCount = valuesByRow.Distinct.Count
            dr(StatisticsDataTableColumnNameField) = col.ColumnName
            dr(StatisticsDataTableColumnTypeField) = col.SqlType
            ' Null cells are stored as DBNull.Value, so this is how a null is detected.
            dr(StatisticsDataTableHasNullsField) = valuesByRow.Contains(DBNull.Value)
            ' A table with no rows gives 0 = 0, so every column is reported as unique.
            dr(StatisticsDataTableContainsUniqueValuesField) = valuesByRow.Count = distinctValuesByRowCount
            dr(StatisticsDataTableDistinctValuesCountField) = distinctValuesByRowCount
            dtStatistics.Rows.Add(dr)
        Next
        ' Accepting changes leaves every statistics row Unchanged, so BatchesForUpdate would emit
        ' nothing for this table.
        dtStatistics.AcceptChanges()
        Return dtStatistics
    End Function

    ''' <summary>Returns the max value of the values in a column</summary>
    ''' <returns>the max value of the column</returns>
    <Extension>
    Public Function MaxValue(dt As DataTable, colName As String) As Double
        Dim col As DataColumn = GetColumnByName(dt, colName)
        ' When the column is missing, the null-conditional skips the call to Max.
        Return col?.Max
    End Function

    ''' <summary>Returns the min value of the values in a column</summary>
    ''' <returns>the min value of the column</returns>
    <Extension>
    Public Function MinValue(dt As DataTable, colName As String) As Double
        Dim col As DataColumn = GetColumnByName(dt, colName)
        Return col?.Min
    End Function

    ''' <summary>Returns the mean value of a column</summary>
    ''' <returns>the mean value of the column</returns>
    <Extension>
    Public Function Avg(dt As DataTable, colName As String) As Double
        Dim col As DataColumn = GetColumnByName(dt, colName)
        Return col?.Avg
    End Function

    ''' <summary>Returns the sum of the values of a column</summary>
    ''' <returns>the sum of the column</returns>
    <Extension>
    Public Function Sum(dt As DataTable, colName As String) As Double
        Dim col As DataColumn = GetColumnByName(dt, colName)
        Return col?.Sum
    End Function

    ''' <summary>Returns the corresponding column from the table</summary>
    ''' <returns>The corresponding column from the table</returns>
    <Extension>
    Public Function GetColumnByName(dt As DataTable, colName As String) As DataColumn
        If dt.Columns.Contains(colName) Then
            Return dt.Columns(colName)
        Else
            ' An unknown name yields Nothing rather than an exception, so callers must check the
            ' result.
            Return Nothing
        End If
    End Function

    ''' <summary>Calculates an aggregate function</summary>
    ''' <returns>The value calculated over the DataTable</returns>
    <Extension>
    Private Function Compute(Of T)(dt As DataTable, expression As String, filter As String) As T
        Dim result = dt.Compute(expression, filter)
        If result Is DBNull.Value Then
            ' Compute returns DBNull when no rows take part, for example a Sum over an empty table
            ' or a filter with no matches. The default for T is returned in that case.
            Return CType(Sydadex.Sql.ExtensionesDeType.DefaultValue(GetType(T)), T)
        Else
            Return CType(result, T)
        End If
    End Function

    <Extension>
    Public Function Compute(Of T)(dt As DataTable, expression As String) As T
        ' An empty filter makes Compute use all rows.
        Return Compute(Of T)(dt, expression, String.Empty)
    End Function

    <Extension>
    Public Sub MakeSerializable(dt As DataTable)
        ' DataTable.WriteXml refuses to serialize a table whose TableName is empty.
        If String.IsNullOrEmpty(dt.TableName) Then
            dt.TableName = "result"
        End If
        AssignDataSet(dt)
    End Sub

    <Extension>
    Public Sub AssignDataSet(dt As DataTable)
        ' A DataTable can belong to only one DataSet. It is wrapped only when it has none.
        If dt.DataSet Is Nothing Then
            ' The DataSet name "Root" becomes the XML root element. EnforceConstraints is off so
            ' that attaching the table does not validate its constraints.
            Dim ds As New DataSet("Root") With {.EnforceConstraints = False}
            ds.Tables.Add(dt)
        End If
    End Sub

    <Extension>
    Public Sub RemoveDataSet(dt As DataTable)
        If dt.DataSet IsNot Nothing Then
            dt.DataSet.Tables.Remove(dt)
        End If
    End Sub

    <Extension>
    Public Sub ChangeDataSet(dt As DataTable, ds As DataSet)
        ' The table must leave its current DataSet first, because adding it to a second one
        ' throws.
        dt.RemoveDataSet
        ds.Tables.Add(dt)
    End Sub

    ''' <summary>Removes the miliseconds assigned to the fields onn the DataTable, in order to be compatible with excel</summary>
    <Extension>
    Public Sub MakeExcelSerializable(dt As DataTable)
        dt.TruncateMilisecondsOnDateTimeColumns
    End Sub

    <Extension>
    Public Sub TruncateMilisecondsOnDateTimeColumns(dt As DataTable)
        For Each col As DataColumn In dt.Columns
            If col.DataType Is GetType(Date) Then
                For Each row As DataRow In dt.Rows
                    row.TruncateMiliseconds(col)
                Next
            End If
        Next
    End Sub

    ''' <summary>Makes an XML HTTP response from the DataTable</summary>
    ''' <returns>An HTTP response with the XML</returns>
    <Extension>
    Public Function ToHttpResponseMessage(dt As DataTable, schemaMode As SchemaMode, Optional schemaUrl As Uri = Nothing) As HttpResponseMessage
        ' Only the data-only mode goes through an XDocument, so that the schema location can be
        ' attached.
        If schemaMode = SchemaMode.OnlyData Then Return dt.ToXDocument(schemaUrl).ToXmlResponseMessage()
        Return dt.ToXmlString(schemaMode).ToXmlResponseMessage(Encoding.UTF8)
    End Function

    <Extension>
    Public Function ToXDocument(dt As DataTable, schemaLocation As Uri) As XDocument
        Dim result = dt.ToXDocument
        result.SetSchemaLocation(schemaLocation)
        Return result
    End Function

    ''' <summary>Makes an XML from the DataTable</summary>
    ''' <returns>A string with the XML</returns>
    <Extension>
    Public Function ToXmlString(dt As DataTable, schemaMode As ValmeZo.SchemaMode) As String
        Dim stream As MemoryStream = dt.ToStream(schemaMode)
        Return Encoding.UTF8.GetString(stream.ToArray())
    End Function

    <Extension>
    Private Function ToStream(dt As DataTable, schemaMode As ValmeZo.SchemaMode) As MemoryStream
        ' Serializing changes the caller's table: date columns become Unspecified, an empty
        ' TableName becomes "result", and a table with no DataSet is attached to a new DataSet
        ' named "Root".
        dt.RemoveDateTimeOffset
        dt.MakeSerializable
        Dim stream As New MemoryStream
        ' There is no Case Else, so any other mode returns an empty stream.
        Select Case schemaMode
            Case SchemaMode.OnlySchema
                dt.WriteXmlSchema(stream)
            Case SchemaMode.OnlyData
                dt.WriteXml(stream, XmlWriteMode.IgnoreSchema)
            Case SchemaMode.Both
                dt.WriteXml(stream, XmlWriteMode.WriteSchema)
        End Select
        Return stream
    End Function

    ''' <summary>Serializes the datatable as XDocument</summary>
    ''' <returns>A XDocument with the data in the DataTable, in schema data mode</returns>
    <Extension>
    Public Function ToXDocument(dt As DataTable) As XDocument
        Dim stream As MemoryStream = dt.ToStream(ValmeZo.SchemaMode.OnlyData)
        ' WriteXml leaves the stream positioned at its end, so it must be rewound before reading.
        stream.Position = 0
        Dim xDoc As XDocument
        Dim settings As New XmlReaderSettings With {.ConformanceLevel = ConformanceLevel.Fragment}
        Dim xReader = XmlReader.Create(stream, settings)
        xReader.MoveToContent()
        ' A table with no rows serializes to an empty root element. That case is replaced by a new
        ' Root element with no namespace.
        If xReader.IsEmptyElement Then
            xReader.Read()
            xDoc = New XDocument(New XElement(XName.Get("Root", "")))
        Else
            xDoc = XDocument.Load(xReader)
        End If
        Return xDoc
    End Function

    <Extension>
    Public Function ToString(dt As DataTable, separator As String)
        Dim sb As New StringBuilder
        Dim cols = dt.Columns.Cast(Of DataColumn).ToList
        sb.AppendLine(String.Join(separator, cols.Select(Function(c) c.ColumnName)))
        For Each row As DataRow In dt.Rows
            ' DBNull cells render as empty text.
            sb.AppendLine(String.Join(separator, cols.Select(Function(c) row(c).ToString)))
        Next
        Return sb.ToString
    End Function

    ''' <summary>Sets the DateTime columns of the DataTable as unspecified, so that no time offset is serialized</summary>
    <Extension>
    Public Sub RemoveDateTimeOffset(dt As DataTable)
        For Each col As DataColumn In dt.Columns
            If col.DataType Is GetType(Date) Then
                ' With Unspecified, no time offset is written when the dates are serialized.
                col.DateTimeMode = DataSetDateTime.Unspecified
            End If
        Next
    End Sub

    ''' <summary>Retorna un DataTable en formato inverso. Si el DataTable contiene una PK su valor se utilizará como nombre de columnas en caso contrario
    ''' cada columna se nombra segun la posicion que ocupa en la tabla</summary>
    ''' <param name="table">tabla a piboar</param>
    ''' <returns>una nueva tabla pivotada</returns>
    <Extension()> _
    Public Function PivotTable(table As DataTable, columnX As String) As DataTable
        Return PivotTable(table, columnX, Nothing, True)
    End Function

    ''' <summary>Pivots the table based on the values of the column columnX, using the custom sort for the new columns</summary>
    ''' <param name="table">table to pivot</param>
    ''' <param name="columnX">column used for pivotting</param>
    ''' <param name="customSort">Custom sort should have the same type of the values in the column columnX</param>
    ''' <param name="ASC">Sort ascending or descending if a custom sort is given</param>
    <Extension()>
    Public Function PivotTable(table As DataTable, columnX As String, customSort As IList, ASC As Boolean) As DataTable
        Dim newTable As New DataTable
        newTable.BeginInit()
        Dim firstColumnName As String = columnX
        Dim pivotRow As Action(Of DataRow)
        Dim valuesColumn As Integer = 0
        If String.IsNullOrEmpty(firstColumnName) Then
            ' Without columnX, the source columns become rows and the values are placed in a
            ' single values column.
            firstColumnName = Language.Literals.Columns
            pivotRow = Sub(originRow As DataRow)
                           Dim index = 0
                           valuesColumn += 1
                           If newTable.Columns.Count <= valuesColumn Then newTable.Columns.Add(String.Empty, GetType(Object))
                           For Each col As DataColumn In table.Columns
                               If Not originRow.IsNull(col) Then
                                   ' Each source row writes into its own values column. The index
                                   ' advances for null cells too, so values stay in their label rows.
                                   newTable.Rows(index).Item(valuesColumn) = originRow.Item(col).ToString
                               End If
                               index += 1
                           Next
                       End Sub
        Else
            pivotRow = Sub(originRow As DataRow)
                           Dim column = newTable.Columns(originRow.Item(columnX).ToString)
                           Dim index As Integer = 0
                           For Each col As DataColumn In table.Columns
                               If Not col.ColumnName.Equals(columnX) Then
                                   If Not originRow.IsNull(col) Then
                                       newTable.Rows(index).Item(column) = originRow(col).ToString
                                   End If
                                   ' The index advances even for null cells, so target row i stays
                                   ' matched to the i-th source column other than columnX.
                                   index += 1
                               End If
                           Next
                       End Sub
        End If
        ' The label column is added first, so index 0 always holds the source column name.
        newTable.Columns.Add(firstColumnName)
        Dim columnNames = EstablecerColumnasPivotadasYObtenerNombres(table, newTable, columnX, customSort, ASC)
        newTable.BeginLoadData()
        For Each col As DataColumn In table.Columns
            ' Each remaining source column becomes one row of the pivoted table.
            If Not columnNames.Contains(col.ColumnName) AndAlso Not col.ColumnName.Equals(columnX) Then
                Dim newRow As DataRow = newTable.NewRow
                newRow(0) = col.ColumnName
                newTable.Rows.Add(newRow)
            End If
        Next
        For Each row As DataRow In table.Rows
            pivotRow(row)
        Next
        newTable.EndLoadData()
        newTable.EndInit()
        ' The pivoted rows are left Unchanged, not Added.
        newTable.AcceptChanges()
        Return newTable
    End Function


    ''' <summary>Pivotar una tabla robusto</summary>
    ''' <param name="table">tabla origen</param>
    ''' <param name="columnY">columna que se quedará de una sola columna</param>
    ''' <param name="columnToFilterOnX">columna sobre la que se filtra</param>
    ''' <param name="valueColumn">valor a mostrar cuando se filtra la columna columnToFilterOnX con uno de los valores</param>
    ''' <param name="customSortX">orden de los valores que contiene la columna filtro</param>
    <Extension>
    Public Function PivotTableFiltrando(table As DataTable, columnY As String, columnToFilterOnX As String, valueColumn As String, customSortX As IList, ASC As Boolean) As DataTable
        Dim newTable As New DataTable
        newTable.BeginInit()
        newTable.Columns.Add(columnY)
        Dim valoresColumnaFiltro As New List(Of Object)
        For Each row As DataRow In table.Rows
            Dim value = row.Item(columnToFilterOnX)
            ' List.Contains uses Equals, so boxed values compare by value and all DBNull cells
            ' count as one filter value.
            If Not valoresColumnaFiltro.Contains(value) Then
                valoresColumnaFiltro.Add(value)
            End If
        Next
        If customSortX IsNot Nothing Then
            ' Filter values that are not in customSortX get IndexOf -1 and sort first when
            ' ascending.
            valoresColumnaFiltro.Sort(Function(v1, v2)
                                          Dim result = customSortX.IndexOf(v1).CompareTo(customSortX.IndexOf(v2))
                                          If ASC Then Return result
                                          Return -1 * result
                                      End Function)
        End If

        For Each columnName In valoresColumnaFiltro
            ' Each new column is named "<valueColumn> <filter value>" and takes the type of the
            ' source value column.
            newTable.Columns.Add(String.Format("{0} {1}", valueColumn, columnName), table.Columns(valueColumn).DataType)
        Next

        newTable.BeginLoadData()
        'Ahora, hay que pivotar los valores
        Dim dicValuesNewRow As New Dictionary(Of String, DataRow)
        For Each row As DataRow In table.Rows
            Dim valueColumnY = row(columnY)
            Dim newRow As DataRow
            ' Rows are grouped by the value of columnY. A later row with the same columnY and
            ' filter value overwrites the earlier cell.
            If Not dicValuesNewRow.ContainsKey(valueColumnY) Then
                newRow = newTable.NewRow
                newRow(0) = valueColumnY
                dicValuesNewRow.Add(valueColumnY, newRow)
                newTable.Rows.Add(newRow)
            Else
                newRow = dicValuesNewRow(valueColumnY)
            End If
            ' The offset of 1 skips the first column, which holds the columnY value.
            newRow(valoresColumnaFiltro.IndexOf(row(columnToFilterOnX)) + 1) = row(valueColumn)
        Next
        newTable.EndLoadData()
        newTable.EndInit()
        newTable.AcceptChanges()
        Return newTable
    End Function

    ''' <summary>Funcion que devuelve los nombres usados en el pivoteo.
    ''' la columna pivote y los nombres de columnas son nulos si la columnPivote se omite 
    ''' y las columnas por defecto tendran el nombre de values</summary>
    Private Function EstablecerColumnasPivotadasYObtenerNombres(oldTable As DataTable, newTable As DataTable, ByVal columnX As String, ByVal customSort As IList, ByVal ASC As Boolean) As HashSet(Of String)
        Dim columnNames As New HashSet(Of String)
        If String.IsNullOrEmpty(columnX) Then
            columnNames.Add(Language.Literals.Values)
            newTable.Columns.Add(Language.Literals.Values, GetType(Object))
        ElseIf customSort IsNot Nothing Then
            'Obtenemos los valores de la columnX
            Dim valuesColumnX As New List(Of Object)
            For Each row As DataRow In oldTable.Rows
                Dim value = row.Item(columnX)
                ' Each value of columnX becomes a column name, so a repeated value throws instead
                ' of creating a duplicate column.
                If Not columnNames.Contains(value) Then
                    valuesColumnX.Add(value)
                    columnNames.Add(value.ToString)
                Else
                    Throw New Exception(String.Format(Language.Literals.InvertTableColumnXNotUniqueValues, columnX))
                End If
            Next
            'Colocamos los valores a partir del array, ordenamos si hay un array de ordenamiento
            valuesColumnX.Sort(Function(v1, v2)
                                   Dim result = customSort.IndexOf(v1).CompareTo(customSort.IndexOf(v2))
                                   If ASC Then Return result
                                   Return -1 * result
                               End Function)
            For Each columnName In valuesColumnX
                newTable.Columns.Add(columnName.ToString, GetType(Object))
            Next
        Else
            'Si no hay una columna por la que ordenar, tomaremos una por una las columnas
            For Each row As DataRow In oldTable.Rows
                ' Values are compared as text, so 1 and "1" count as the same value and throw.
                Dim value = row.Item(columnX).ToString
                If Not columnNames.Contains(value) Then
                    columnNames.Add(value)
                    newTable.Columns.Add(value, GetType(Object))
                Else
                    Throw New Exception("The inversion used must have unique values for column " + columnX)
                End If
            Next
        End If
        Return columnNames
    End Function

    ''' <summary>Returns the value of the cell formatted as text</summary>
    ''' <param name="dr">Row</param>
    ''' <param name="dc">Column</param>
    ''' <param name="tags">Tags used in addition to the prefixes or data col / deta row</param>
    ''' <returns>The value formatted as text</returns>
    <Extension>
    Public Function Format(dr As DataRow, dc As DataColumn, tags As StringDictionary(Of Object)) As String
        Dim formatUsed = tags?.Eval(Of String)("format")
        ' When no "format" tag is given, the default format for the column type is used.
        If formatUsed.IsNullOrEmpty Then formatUsed = dc.DataType.DefaultStringFormat
        Return formatUsed.ApplyFormatTo(dr(dc))
    End Function

    ''' <summary>Returns the value of the cell formatted as text</summary>
    ''' <param name="dr">Row</param>
    ''' <param name="dc">Column</param>
    ''' <returns>The value formatted as text</returns>
    <Extension>
    Public Function FormatNeutral(dr As DataRow, dc As DataColumn) As String
        Return NeutralForm.FormatNeutral(dr(dc), Nothing)
    End Function

    ''' <summary>Returns the column names of a datatable</summary>
    ''' <returns>A list of strings with the columna names</returns>
    <Extension>
    Public Function ColumnNames(dt As DataTable) As IEnumerable(Of String)
        Return dt.Columns.Cast(Of DataColumn).Select(Function(c As DataColumn) c.ColumnName).ToList()
    End Function

    ''' <summary>Gets a value indicating whether the specified column exists in the DataTable</summary>
    ''' <param name="columnName">literal</param>
    <Extension>
    Public Function ContainsColumn(dt As DataTable, columnName As String) As Boolean
        ' This uses the equivalence match of GetColumn, not the Columns.Contains lookup used by
        ' GetColumnByName.
        Return dt.GetColumn(columnName) IsNot Nothing
    End Function

    ''' <summary>Gets the DataColumn identified by the columnName parameter in the parameter row</summary>
    ''' <param name="columnName">literal</param>
    <Extension>
    Public Function GetColumn(row As DataRow, columnName As String) As DataColumn
        Return row.Table.GetColumn(columnName)
    End Function

    ''' <summary>Gets the DataColumn identified by the columnName parameter in the parameter DataTable</summary>
    ''' <param name="columnName">literal</param>
    <Extension>
    Friend Function GetColumn(dt As DataTable, columnName As String) As DataColumn
        ' SingleOrDefault throws when more than one column name is equivalent to columnName.
        Return dt.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName.EsEquivalente(columnName)).SingleOrDefault
    End Function

    <Extension>
    Public Function GetValueIfExistsColumn(Of T)(row As DataRow, columnName As String) As T
        ' A missing column passes Nothing to CreateFrom.
        Return CreateFrom(GetType(T), GetValue(row, columnName), Nothing)
    End Function

    <Extension>
    Public Function GetValue(row As DataRow, columnName As String) As Object
        Dim column = row.GetColumn(columnName)
        ' A missing column gives Nothing while a null cell gives DBNull.Value, so callers can tell
        ' the two cases apart.
        If column Is Nothing Then Return Nothing
        If row.IsNull(column) Then Return DBNull.Value
        Return row(column)
    End Function

    <Extension>
    Public Function GetValues(row As DataRow, columnNames As IEnumerable(Of String)) As IEnumerable(Of Object)
        Return columnNames.Select(Function(name)
                                      Return GetValue(row, name)
                                  End Function).ToList()
    End Function

    <Extension>
    Friend Function ContainsColumn(row As DataRow, name As String) As Boolean
        ' A Nothing row returns False instead of throwing.
        Return row IsNot Nothing AndAlso row.Table.ContainsColumn(name)
    End Function

    ''' <summary>Retrieves the primary key columns given a model table</summary>
    ''' <returns>A list of primary key columns</returns>
    <Extension()> _
    Friend Function PrimaryKeyColumns(dt As DataTable) As IEnumerable(Of DataColumn)
        Return dt.PrimaryKey
    End Function

    ''' <summary>Retrieves all the columns given a model table</summary>
    ''' <returns>A list of all the columns</returns>
    <Extension()> _
    Friend Function AllColumns(dt As DataTable) As IEnumerable(Of DataColumn)
        Return dt.Columns.Cast(Of DataColumn).ToList
    End Function

    ''' <summary>Retrieves all columns that does not belongs to the Primary Key given a model table</summary>
    ''' <returns>A list of the non primary key columns</returns>
    <Extension()> _
    Friend Function NonPrimaryKeyColumns(dt As DataTable) As IEnumerable(Of DataColumn)
        Return dt.Columns.Cast(Of DataColumn).Where(Function(dc) Not dt.PrimaryKeyColumns.Contains(dc)).ToList
    End Function

    ''' <summary>This method establishes all the rows in the datatable as added</summary>
    <Extension>
    Public Sub SetAllRowsAsAdded(dt As DataTable)
        For Each row As DataRow In dt.Rows
            ' SetAdded is accepted only on Unchanged rows. Rows already Added are skipped, so the
            ' table should hold only Unchanged or Added rows.
            If row.RowState <> DataRowState.Added Then row.SetAdded()
        Next
    End Sub


    ''' <summary>This sentence is used by SydadexDirectAccess to insert / update / replace all or part of the rows in a table in a database</summary>
    ''' <param name="dt">Datatable where the rows are inserted, updated, replaced</param>
    ''' <returns>The sentence to send to the database</returns>
    <Extension>
    Public Function DataAdapterSentence(dt As DataTable, dialect As SqlDialect) As String
        ' Rows go out in batches of 1000 and are then joined back into one string. The result is
        ' Nothing when no row has changed.
        Dim listOfBatches = dt.BatchesForUpdate(1000, dialect).ToList
        If listOfBatches.Count = 0 Then Return Nothing
        Return String.Join(String.Empty, listOfBatches)
    End Function

    Public Class UniqueCandidatesResult
        Public ReadOnly Property DistinctValuesCount As Integer
        Public ReadOnly Property AreUniqueCandidates As Boolean
        Public ReadOnly Property Columns As IEnumerable(Of DataColumn)
        Public ReadOnly Property DataTable As DataTable

        Friend Sub New(dt As DataTable, columns As IEnumerable(Of DataColumn))
            _Columns = columns
            _DataTable = dt
            Me.CheckCandidates
        End Sub

        Private Sub CheckCandidates()
            ' This sorts the table's shared DefaultView, so the Sort stays set for any other code
            ' that uses dt.DefaultView afterwards.
            Dim dv = DataTable.DefaultView
            dv.Sort = String.Join(", ", Columns.Select(Function(col) $"{col.ColumnName} ASC"))
            _AreUniqueCandidates = True
            _DistinctValuesCount = 0
            ' An empty table counts as unique, with DistinctValuesCount 0.
            If dv.Count > 0 Then
                ' After sorting, equal key tuples sit next to each other, so comparing each row
                ' only with the last distinct one is enough. For keys 3, 1, 3 the order is 1, 3,
                ' 3, giving DistinctValuesCount 2 and AreUniqueCandidates False.
                Dim lastValues As DataRowView = dv.Item(0)
                _DistinctValuesCount += 1
                For index As Integer = 1 To dv.Count - 1
                    Dim currentValue As DataRowView = dv.Item(index)
                    If AreRowsValuesEqual(lastValues.Row, currentValue.Row) Then
                        _AreUniqueCandidates = False
                    Else
                        lastValues = currentValue
                        _DistinctValuesCount += 1
                    End If
                Next
            End If
        End Sub

        Private Function AreRowsValuesEqual(row1 As DataRow, row2 As DataRow) As Boolean
            Return Me.Columns.Select(Function(col) SydadexConvert.IsEqual(row1(col), row2(col))).All(Function(v) v)
        End Function
    End Class

    <Extension()>
    Public Function CheckUniqueCandidates(dt As DataTable, columns As IEnumerable(Of DataColumn)) As UniqueCandidatesResult
        Return New UniqueCandidatesResult(dt, columns)
    End Function

    <Extension()>
    Public Function AreUniqueCandidates(dt As DataTable, columns As IEnumerable(Of DataColumn)) As Boolean
        Return dt.CheckUniqueCandidates(columns).AreUniqueCandidates
    End Function

    ''' <summary>Returns all the Rows of a Datable that have been deleted</summary>
    ''' <returns>The deleted rows in the DataTable</returns>
    <Extension()>
    Public Iterator Function DeletedRows(dt As DataTable) As IEnumerable(Of DataRow)
        ' Deleted rows have no Current version. Read their values with DataRowVersion.Original.
        For Each row As DataRow In dt.Select(Nothing, Nothing, DataViewRowState.Deleted)
            Yield row
        Next
    End Function

    ''' <summary>Breaks a sentence of DataAdapterSaveSentence in batches</summary>
    <Extension>
    Public Iterator Function BatchesForUpdate(dt As DataTable, ByVal batchSize As Integer, dialect As SqlDialect) As IEnumerable(Of String)
        Dim mainStringBuilder As New StringBuilder
        Dim subRowsCount As Integer = 0
        For Each row As DataRow In dt.Rows
            ' Deleted rows are still in Rows until AcceptChanges, so they produce sentences too.
            ' With 2500 changed rows and batchSize 1000 the batches hold 1000, 1000 and 500 rows.
            ' With a batchSize of zero or less the count never matches, so everything goes into
            ' one final batch.
            If row.RowState = DataRowState.Unchanged Then Continue For
            mainStringBuilder.AppendLine(row.DataAdapterSentence(dialect))
            subRowsCount += 1
            If subRowsCount = batchSize Then
                Yield mainStringBuilder.ToString
                'reset
                mainStringBuilder = New StringBuilder
                subRowsCount = 0
            End If
        Next
        If subRowsCount <> 0 Then Yield mainStringBuilder.ToString
    End Function

    ''' <summary>Converts the DataTable into a JSON array of arrays, the first one with the column names and then one per row</summary>
    ''' <returns>A string with the JSON array</returns>
    <Extension()>
    Public Function ToJsonArray(dt As DataTable) As String
        Dim lista As New List(Of String)
        lista.Add(dt.Columns.Cast(Of DataColumn).Select(Function(col) col.ColumnName.SydadexSerialize).JoinComma.AddBrackets)
        For Each row As DataRow In dt.Rows
            lista.Add(dt.Columns.Cast(Of DataColumn).Select(Function(col) row.ToJson(col)).JoinComma.AddBrackets)
        Next
        Return lista.JoinCommaLines.AddBrackets
    End Function

    ''' <summary>Converts the value of the column in the row to a text element for JSON arrays</summary>
    ''' <param name="dc">column</param>
    ''' <returns>A string with the value in json</returns>
    <Extension()>
    Public Function ToJson(dr As DataRow, dc As DataColumn) As String
        ' A null cell becomes the JSON literal null. Strings are serialized as JSON text and every
        ' other type uses the neutral format.
        If dr.IsNull(dc) Then Return "null"
        Dim value = dr(dc)
        If TypeOf value Is String Then Return CStr(value).SydadexSerialize
        Return NeutralForm.FormatNeutral(value, Nothing)
    End Function

    ''' <summary>
    ''' Agrega una columna a la tabla con valor fijo igual al parámetro
    ''' </summary>
    <Extension>
    Public Sub AddColumnWithFixedValue(Of T)(dt As DataTable, columnName As String, value As T)
        ' Only rows already in the table get the value. The column has no default, so rows added
        ' later hold DBNull.
        Dim col As DataColumn = dt.Columns.Add(columnName, GetType(T))
        For Each row As DataRow In dt.Rows
            row(col) = value
        Next
    End Sub

    ''' <summary>Imports the rows in the parameter into the DataTable</summary>
    <Extension()>
    Public Sub ImportRows(dt As DataTable, rows As IEnumerable(Of DataRow))
        ' ImportRow keeps each row's state and its original and current values, so the imported
        ' changes still reach BatchesForUpdate.
        rows.ForEach(AddressOf dt.ImportRow)
    End Sub

    ''' <summary>Computes the desired aggregation over the column</summary>
    <Extension()>
    Public Function Aggregate(dc As DataColumn, agg As AggregationTypes, Optional rows As IEnumerable(Of DataRow) = Nothing) As Object
        If agg = AggregationTypes.Sum Then Return dc.Sum(rows)
        If agg = AggregationTypes.Avg Then Return dc.Avg(rows)
        If agg = AggregationTypes.Max Then Return dc.Max(rows)
        If agg = AggregationTypes.Min Then Return dc.Min(rows)
        If agg = AggregationTypes.Count Then Return dc.Count(rows)
        ' An aggregation type not listed above returns Nothing.
        Return Nothing
    End Function

    ''' <summary>Coverts the DataTable received in a text format to be consumed by Cronomodel's QueryParser</summary>
    <Extension()>
    Public Function TableToText(dt As DataTable) As String
        Dim sb As New StringBuilder
        For Each row As DataRow In dt.DataRows
            ' Null cells are left out, so the same position can hold values from different columns
            ' on different rows.
            Dim values = dt.Columns.Cast(Of DataColumn).Where(Function(dc As DataColumn)
                                                                  Return Not row.IsNull(dc)
                                                              End Function).Select(Function(dc As DataColumn)
                                                                                       Return row.GetItem(Of String)(dc)
                                                                                   End Function).ToList
            sb.AppendLine(values.Join(" "))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Returns the StringDictionary(Of Object)</summary>
    <Extension>
    Public Function ToStringDictionary(dr As DataRow) As StringDictionary(Of Object)
        Dim result As New StringDictionary(Of Object)
        For Each col As DataColumn In dr.Table.Columns
            result.Add(col.ColumnName, dr.Item(col))
        Next
        Return result
    End Function

    <Extension>
    Public Function ToSydadexSqlPredicate(row As DataRow) As String
        Return row.ToStringDictionary.ToSydadexSqlPredicate
    End Function

    <VisNotImplemented>
    <Extension>
    Public Function TableIdentifier(dt As DataTable) As IIdentifier
        Dim result As String = dt.TableName.Encorcheta
        Dim prefix = dt.DataSet?.DataSetName
        ' The DataSet name is used as a bracketed prefix. Tables wrapped by AssignDataSet get
        ' "Root".
        If prefix IsNot Nothing Then result = $"[{prefix}].{result}"
        Return result.ToIdentifier
    End Function

    ' obsoleto no hace lo que se espera... cambia el valor del objeto
    <Extension>
    <Obsolete>
    Public Sub RenameTable(dt As DataTable, newName As String)
        dt.TableName = newName
    End Sub

    <Extension>
    Public Sub RenameTable(ds As DataSet, oldName As String, newName As String)
        ' SingleOrDefault throws when two tables share oldName. An unknown name does nothing.
        Dim foundTable As DataTable = ds.Tables.Cast(Of DataTable).Where(Function(table As DataTable) table.TableName = oldName).SingleOrDefault
        If foundTable IsNot Nothing Then foundTable.RenameTable(newName)
    End Sub

    ''' <summary>Converts the parameter row into the parameter type</summary>
    <Extension>
    Public Function RowTo(Of T)(row As DataRow) As T
        Dim result As T = InvokeConstructor(GetType(T))
        For Each dp As System.Reflection.PropertyInfo In result.GetType.GetAllProperties
            Dim col = row.Table.GetColumnByName(dp.Name)
            If col IsNot Nothing Then
                If Not row.IsNull(col) Then
                    Dim value = row.Item(col)
                    ' SetValue needs a value assignable to the property type. A null cell leaves
                    ' the property at its constructed value.
                    dp.SetValue(result, value)
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>Coverts the DataTable received in a text CSV value </summary>
    <Extension()>
    Public Function ToCSV(dt As DataTable, Optional separator As Char = ","c) As String
        Dim sb As New StringBuilder
        sb.AppendLine(dt.DataColumns.Select(Function(c) c.ColumnName).Join(separator))
        For Each row As DataRow In dt.DataRows
            Dim values As New List(Of String)
            For Each col As DataColumn In row.Table.DataColumns
                Dim item = row.ToCSV(col)
                ' A value is quoted only when it contains the separator; its own quotes are doubled.
                If item.Contains(separator) Then item = item.Replace("""", """""").EntrecomillaDoble
                values.Add(item)
            Next
            sb.AppendLine(values.Join(separator))

        Next
        Return sb.ToString
    End Function

    <Extension()>
    Private Function ToCSV(row As DataRow, col As DataColumn) As String
        Dim empty = ""
        Dim dataType As Type = col.DataType
        ' A null cell becomes an empty field.
        If row.IsNull(col) Then Return empty
        If dataType Is GetType(String) Then Return row.GetItem(Of String)(col).EnUnaLinea()
        If dataType Is GetType(Double) Then Return row.GetItem(Of Double)(col).ToNeutralFormat
        If dataType Is GetType(Decimal) Then Return row.GetItem(Of Decimal)(col).ToNeutralFormat
        If dataType Is GetType(Integer) Then Return row.GetItem(Of Integer)(col).ToString(Globalization.CultureInfo.InvariantCulture)
        If dataType Is GetType(Date) Then Return If(row.GetItem(Of Date)(col).IsDateWithTime, row.GetItem(Of Date)(col).ToIsoFormatWithTime, row.GetItem(Of Date)(col).ToIsoFormat)
        Return Convert.ToString(row(col), Globalization.CultureInfo.InvariantCulture)
    End Function

#Region "Rows, columns and aggregates"

    <Extension()>
    Public Function DataRows(dt As DataTable) As IEnumerable(Of DataRow)
        Return If(dt Is Nothing, Enumerable.Empty(Of DataRow), dt.Rows.Cast(Of DataRow)())
    End Function

    <Extension()>
    Public Function DataColumns(dt As DataTable) As IEnumerable(Of DataColumn)
        Return If(dt Is Nothing, Enumerable.Empty(Of DataColumn), dt.Columns.Cast(Of DataColumn)())
    End Function

    ''' <summary>
    ''' The value of the first column of the first row (Nothing for an empty table or DBNull).
    ''' </summary>
    <Extension()>
    Public Function FirstCellOrDefault(dt As DataTable) As Object
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse dt.Columns.Count = 0 Then Return Nothing
        Dim value = dt.Rows(0)(0)
        Return If(TypeOf value Is DBNull, Nothing, value)
    End Function

    Private Function ColumnValues(dc As DataColumn, rows As IEnumerable(Of DataRow)) As IEnumerable(Of Object)
        Return If(rows, dc.Table.Rows.Cast(Of DataRow)()).Where(Function(r) r.RowState <> DataRowState.Deleted).
                   Select(Function(r) r(dc)).Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull)
    End Function

    ''' <summary>
    ''' The sum of the column's values in the rows (all the table's when none are given).
    ''' </summary>
    <Extension()>
    Public Function Sum(dc As DataColumn, Optional rows As IEnumerable(Of DataRow) = Nothing) As Double
        Return ColumnValues(dc, rows).Sum(Function(v) Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' The average of the column's values that are not null (Nothing when there are none).
    ''' </summary>
    <Extension()>
    Public Function Avg(dc As DataColumn, Optional rows As IEnumerable(Of DataRow) = Nothing) As Double?
        Dim values = ColumnValues(dc, rows).Select(Function(v) Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture)).ToList()
        If values.Count = 0 Then Return Nothing
        Return values.Average()
    End Function

    <Extension()>
    Public Function Max(dc As DataColumn, Optional rows As IEnumerable(Of DataRow) = Nothing) As Object
        Return ColumnValues(dc, rows).OrderByDescending(Function(v) v).FirstOrDefault()
    End Function

    <Extension()>
    Public Function Min(dc As DataColumn, Optional rows As IEnumerable(Of DataRow) = Nothing) As Object
        Return ColumnValues(dc, rows).OrderBy(Function(v) v).FirstOrDefault()
    End Function

    ''' <summary>
    ''' How many of the rows have a value in the column.
    ''' </summary>
    <Extension()>
    Public Function Count(dc As DataColumn, Optional rows As IEnumerable(Of DataRow) = Nothing) As Integer
        Return ColumnValues(dc, rows).Count()
    End Function

#End Region

    ''' <summary>
    ''' The distinct values of the column, in the order they first appear.
    ''' </summary>
    <Extension()>
    Public Function DistinctValues(dt As DataTable, columnName As String) As List(Of Object)
        Return dt.DataRows().DistinctValues(columnName)
    End Function

End Module
