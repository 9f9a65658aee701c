Imports Sydadex.Sql
Imports Sydadex.Sql.SydadexViews
Imports Sydadex.Sql.ExtensionesDeString

''' <summary>
''' Information about a database routine
''' </summary>
Public Class RoutineInfo
    Inherits ItemInfo(Of Routines)

    Public Property DatabaseName As String
    Public Property SchemaName As String
    Public Property RoutineName As String
    Public Property SpecificName As String
    Public Property RoutineType As String
    Public Property RoutineDefinition As String
    Public Property LastAltered As Date

    Public Property Parameters As List(Of RoutineParameterInfo)
    Public Property ReturnParameter As RoutineParameterInfo

    Public Sub New(ByVal row As DataRow, parameters As IEnumerable(Of RoutineParameterInfo))
        MyBase.New(row)
        ' The match reads SchemaName and SpecificName (one per routine, where PostgreSQL has several
        ' functions of one name), so it has to run after MyBase.New has set up this item.
        Dim lparams_de_esta = parameters.Where(Function(p) p.SchemaName = SchemaName And p.SpecificName = SpecificName).ToList
        Me.Parameters = lparams_de_esta.Where(Function(p) Not p.IsFunctionReturnValue).OrderBy(Function(p) p.Position).ToList
        ' Return-mode entries are kept out of Parameters. Only a single one is the return value;
        ' several (a PostgreSQL function RETURNS TABLE) give Nothing.
        Dim outs = lparams_de_esta.Where(Function(p) p.IsFunctionReturnValue).ToList
        Me.ReturnParameter = If(outs.Count = 1, outs(0), Nothing)

    End Sub

    Public Function Identifier() As IIdentifier
        ' For schema dbo and routine GetX this builds "[dbo].[GetX]".
        Return $"[{SchemaName}].[{RoutineName}]".ToIdentifier
    End Function

    Public Function IsFunction() As Boolean
        ' Any RoutineType other than exactly "FUNCTION" is handled as a procedure in
        ' Declaration and DropSql.
        Return RoutineType = "FUNCTION"
    End Function

    Public Function IsSystemRoutine() As Boolean
        Return SchemaName = "dbo" AndAlso RoutineName.StartsWith({"sp_", "fn"})
    End Function

    Public ReadOnly Property FullName As String
        Get
            Return Identifier.FullName
        End Get
    End Property

    Public ReadOnly Property Declaration As String
        Get
            Dim params = Parameters.Select(Function(p) $"{p.ParameterName} {p.DataTypeWithLenght}")
            Dim params_str = String.Join(", ", params)
            Dim decl = $"{RoutineType} {FullName}({params_str})"

            ' The RETURNS clause is added only for a function that has a return parameter.
            ' Otherwise the text ends at the closing parenthesis.
            If IsFunction() And ReturnParameter IsNot Nothing Then
                decl = $"{decl} RETURNS {ReturnParameter.DataTypeWithLenght}"
            End If
            Return decl
        End Get
    End Property

    Public Function DropSql() As String
        ' A specific name other than the routine's (PostgreSQL) tells one of several routines of
        ' that name apart, and the DROP needs its argument types; an array or a type of the database's own has no type
        ' name in the view, so such a routine is dropped by its name.
        Dim args = If(SpecificName = RoutineName OrElse Parameters.Any(Function(p) p.DataType = "ARRAY" OrElse p.DataType = "USER-DEFINED"),
                      String.Empty, $"({String.Join(", ", Parameters.Select(Function(p) p.DataType))})")
        If IsFunction() Then
            Return $"DROP FUNCTION {FullName}{args}"
        Else
            Return $"DROP PROCEDURE {FullName}{args}"
        End If

    End Function

End Class
