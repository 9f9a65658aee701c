' Describes a database routine, either a function or a procedure, copied from a RoutineInfo. It
' also builds a one-line declaration text from that data. Declaration and IsFunction are computed
' properties marked NoSerialize. UpdateRoutine refreshes every copied field except
' SydadexSqlRoutine.
Imports Sydadex.Sql

<SDL("ROUTINE", SerializationModes.Deserialize)>
Public Class Routine
    Public Property Name As String
    Public Property SydadexSqlRoutine As IExpression
    Public Property Parameters As IEnumerable(Of RoutineParameter)
    Public Property ReturnType As String
    Public Property Type As RoutineTypes

    <NoSerialize>
    Public ReadOnly Property Declaration As String
        Get
            ' Example: a Function named "dbo.f" whose parameter definitions are "p1" and "p2",
            ' with ReturnType "INT", yields "FUNCTION dbo.f(p1, p2) RETURNS INT". A Procedure gets
            ' no RETURNS part, and missing Parameters give "()".
            Dim params As IEnumerable(Of String) = Me.Parameters.EmptyIfNull.Select(Function(p) p.Definition)
            Dim strParams As String = String.Join(", ", params)
            Dim strDeclaration As String = String.Format("{0} {1}({2})", Me.Type.ToString.ToUpper, Me.Name, strParams)
            If Me.IsFunction Then
                strDeclaration = $"{strDeclaration} RETURNS {Me.ReturnType}"
            End If
            Return strDeclaration
        End Get
    End Property

    <NoSerialize>
    Public ReadOnly Property IsFunction As Boolean
        Get
            Return Me.Type = RoutineTypes.Function
        End Get
    End Property

    ''' <summary>
    ''' Leaves every property unset for callers that fill it in themselves.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal r As RoutineInfo)
        Me.UpdateRoutine(r)
    End Sub

    ''' <summary>
    ''' ToList takes a snapshot of the parameters. ReturnType stays Nothing when there is no return
    ''' parameter, and every non-function is classed as a Procedure.
    ''' </summary>
    Public Sub UpdateRoutine(ByVal r As RoutineInfo)
        Me.Name = r.Identifier.FullName
        Me.Parameters = r.Parameters.Select(Function(p) New RoutineParameter(p)).ToList
        Me.ReturnType = r.ReturnParameter?.DataTypeWithLenght
        If r.IsFunction Then
            Me.Type = RoutineTypes.Function
        Else
            Me.Type = RoutineTypes.Procedure
        End If
    End Sub

    ''' <summary>
    ''' Appends the routine name to the default type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return MyBase.ToString & " " & Me.Name
    End Function


End Class
