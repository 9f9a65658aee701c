Imports System.Data
Imports System.Windows.Media
Imports ValmeZo
Imports Crono.Sql

''' <summary>
''' Información sobre las columnas, de una grilla, para el HTML clipboard
''' </summary>
Public Class ClipboardHtmlColumn
    ''' <summary>
    ''' Nombre (dataField)
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' DisplayName
    ''' </summary>
    Public Property DisplayName As String
    ''' <summary>
    ''' Alineación
    ''' </summary>
    Public Property Alignment As Alignment = Alignment.Left
    ''' <summary>
    ''' Color
    ''' </summary>
    Public Property Forereground As Color?
    ''' <summary>
    ''' Formato de cadena
    ''' </summary>
    Public Property StringFormat As String
    ''' <summary>
    ''' Crea una columna a partir de una <see cref="System.Data.DataColumn"/>
    ''' </summary>
  Public Sub New(ByVal col As DataColumn)
    ' Numeric data columns are right-aligned and all others left-aligned. The column name also
    ' becomes the display name.
    Me.New(col.ColumnName, If(col.DataType.IsNumericType, Alignment.Right, Alignment.Left))
  End Sub

    ''' <summary>
    ''' Crea una columna a partir de un nombre y alineación
    ''' </summary>
    Public Sub New(ByVal nombre As String, ByVal alineacion As Alignment)
        Me.Name = nombre
        DisplayName = nombre
        Me.Alignment = alineacion
    End Sub

    ''' <summary>
    ''' Retorna el valor en string del valor de esta columna para el DataRow pasado por argumento
    ''' </summary>
    ''' <param name="row">Fila de la cual obtener el valor</param>
    Public Function StringValue(ByVal row As DataRow) As String
        ' Throws when the row has no column with this name. DBNull.ToString gives an empty string.
        Dim item = row(Me.Name)
        If StringFormat.IsNullOrEmpty Then
            Return item?.ToString
        Else
            ' The display format is converted to a format pattern before it is applied to the
            ' value.
            Return StringFormat.DisplayFormatToFormatPattern.ApplyFormatTo(item)
        End If
    End Function
End Class
