Imports Sydadex.Sql

''' <summary>
''' Holds a routine parameter's name and data type, set directly or copied from a
''' RoutineParameterInfo, and joins them with a space into Definition.
''' </summary>
<SDL("ROUTINE PARAMETER", SerializationModes.Deserialize)>
Public Class RoutineParameter
    Public Property Name As String
    Public Property DataType As String

    <NoSerialize>
    Public ReadOnly Property Definition As String
        Get
            ' For example, Name "@code" with DataType "varchar(10)" gives "@code varchar(10)".
            Return $"{Me.Name} {Me.DataType}"
        End Get
    End Property

    ''' <summary>
    ''' Leaves both properties Nothing, so Definition returns a single space until they are set.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal p As RoutineParameterInfo)
        Me.Name = p.ParameterName
        Me.DataType = p.DataTypeWithLenght
    End Sub

End Class
