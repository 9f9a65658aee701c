Imports ValmeZo.Language
Imports Sydadex.Sql

''' <summary>
''' Ejecuta un procedimiento almacenado.
''' </summary>
<Sql.SDL("EXECUTE PROCEDURE")>
<Sql.Category("Ejecución")>
Public Class ExecuteProcedureAction : Inherits EngineAction

    Property Name As String
    ''' <summary>
    ''' Parámetro que se pasará al procedimiento almacenado.
    ''' </summary>
    Public Property Parameter1 As Sql.IExpression
    ''' <summary>
    ''' Segundo parámetro que se pasará al procedimiento almacenado.
    ''' </summary>
    Public Property Parameter2 As Sql.IExpression

    Public Overrides Sub Invoke(engine As EngineContext)
        Me.ExecuteNonQuery(Code, engine)
    End Sub

    ReadOnly Property Code As String
        Get
            ' Name is appended as given, without quoting.
            Dim r = "EXECUTE " & Name
            ' Null parameters are skipped, so with only Parameter2 set the code is "EXECUTE p 5"
            ' for Name "p" and Parameter2 5.
            Dim prms = {Parameter1?.SydadexSql, Parameter2?.SydadexSql}.SkipNulls
            ' With no parameters the code is just "EXECUTE " followed by the name.
            If Not prms.IsEmpty Then
                r = r & " " & prms.JoinComma
            End If

            Return r
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format(Literals.ExecuteProcedureParameterBetweenQuotes, Name)
    End Function

End Class
