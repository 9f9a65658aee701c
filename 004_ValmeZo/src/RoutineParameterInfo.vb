' Holds one routine parameter read from a row. At construction it builds the parameter's type text
' with its sizes from DataType, MaxLength, NumericPrecision and NumericScale.
Imports Sydadex.Sql
Imports Sydadex.Sql.SydadexViews
Imports Sydadex.Sql.ExtensionesDeString

''' <summary>
''' Information about a routine parameter
''' </summary>
Public Class RoutineParameterInfo
    Inherits ItemInfo(Of Parameters)

    Public Property DatabaseName As String
    Public Property SchemaName As String
    Public Property RoutineName As String
    Public Property SpecificName As String
    Public Property Position As Integer
    Public Property ParameterMode As String
    Public Property ParameterName As String
    Public Property DataType As String
    Public Property MaxLength As Integer
    Public Property NumericPrecision As Integer
    Public Property NumericScale As Integer
    Public Property DatetimePrecision As Integer
    Public Property DataTypeWithLenght As String

    Public Sub New(row As DataRow)
        MyBase.New(row)
        ' Runs after MyBase.New(row), so it uses the values that call leaves.
        DataTypeWithLenght = FullSqlType(DataType, MaxLength, NumericPrecision, NumericScale)
    End Sub

    ''' <summary>
    ''' Only mode OUT counts as a return value. RoutineInfo leaves such entries out of Parameters
    ''' and uses one as ReturnParameter only when it is the single one.
    ''' </summary>
    Public Function IsFunctionReturnValue() As Boolean
        Return ParameterMode = "OUT"
    End Function

End Class
