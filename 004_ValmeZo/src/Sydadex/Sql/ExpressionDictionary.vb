Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Variables by name (case insensitive, with or without the leading @).
    ''' </summary>
    Public Class ExpressionDictionary
        Inherits Dictionary(Of String, IExpression)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Sub New(source As IEnumerable(Of KeyValuePair(Of String, IExpression)))
            Me.New()
            If source IsNot Nothing Then
                For Each kv In source
                    Me(kv.Key) = kv.Value
                Next
            End If
        End Sub

        Public Overloads Sub Add(key As String, value As Object)
            MyBase.Add(key, ExtensionesDeIExpression.AsExpression(value))
        End Sub

        Public Sub AddOrUpdate(key As String, value As Object)
            Me(key) = ExtensionesDeIExpression.AsExpression(value)
        End Sub

        ''' <summary>
        ''' The expression of a variable, looked up as written, then without the leading @.
        ''' </summary>
        Public Function Find(name As String) As IExpression
            If name Is Nothing Then Return Nothing
            Dim r As IExpression = Nothing
            If TryGetValue(name, r) Then Return r
            If TryGetValue(name.TrimStart("@"c), r) Then Return r
            Return Nothing
        End Function

        ''' <summary>Sets the variable, or removes it when value is Nothing.</summary>
        Public Sub SetItemOrNull(key As String, value As Object)
            If value Is Nothing Then
                Remove(key)
            Else
                Me(key) = ExtensionesDeIExpression.AsExpression(value)
            End If
        End Sub

        ''' <summary>The value of the variable as T; the default of T when it is missing.</summary>
        Public Function GetItem(Of T)(key As String, Optional localizator As Object = Nothing) As T
            Dim exp = Find(key)
            If exp Is Nothing Then Return Nothing
            Dim value = ExtensionesDeIExpression.ConvertValue(Of T)(ExtensionesDeIExpression.EvaluateExpression(exp, Me, Nothing, Nothing, 0))
            ' Relative paths of a header (a Template) are relative to the folder that holds it, its localizator.
            If TypeOf value Is IBaseDirectory AndAlso localizator IsNot Nothing Then DirectCast(value, IBaseDirectory).BaseDirectory = New GenericPathString(CStr(localizator))
            Return value
        End Function

        ''' <summary>The value of the variable converted to the type; its default when it is missing.</summary>
        Public Function GetItem(key As String, type As Type) As Object
            Dim exp = Find(key)
            If exp Is Nothing Then Return If(type IsNot Nothing AndAlso type.IsValueType, Activator.CreateInstance(type), Nothing)
            Dim value = ExtensionesDeIExpression.EvaluateExpression(exp, Me, Nothing, Nothing, 0)
            Return If(type Is Nothing, value, ExtensionesDeIExpression.ConvertValue(value, type))
        End Function

        ''' <summary>Every variable evaluated in the engine's context.</summary>
        Public Function Evaluate(engine As ValmeZo.EngineContext) As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each kv In Me
                result(kv.Key) = ValmeZo.ExtensionesDeExpression.Evaluate(kv.Value, engine)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The statement's text with each @variable of this dictionary written as the T-SQL
        ''' literal of its value (texts, comments and @@system variables are left alone).
        ''' </summary>
        Public Function ApplyValues(statement As ISydadexSql, Optional dialect As SqlDialect = SqlDialect.Anything) As String
            Return ApplyValues(statement?.SydadexSql, dialect)
        End Function

        Public Function ApplyValues(text As String, Optional dialect As SqlDialect = SqlDialect.Anything) As String
            If text Is Nothing Then Return Nothing
            Dim sb As New System.Text.StringBuilder
            Dim pos = 0
            For Each tk In SqlToken.Tokenize(text)
                If tk.Kind <> SqlTokenKind.Variable OrElse tk.Text.StartsWith("@@") Then Continue For
                Dim exp = Find(tk.Text)
                If exp Is Nothing Then Continue For
                sb.Append(text, pos, tk.Start - pos)
                sb.Append(SydadexConvert.ToSQL(ExtensionesDeIExpression.EvaluateExpression(exp, Me, Nothing, Nothing, 0), dialect))
                pos = tk.End
            Next
            sb.Append(text, pos, text.Length - pos)
            Return sb.ToString
        End Function
    End Class
End Namespace
