Imports System.Text.RegularExpressions
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A statement of a parsed script: its kind, its text (Source from Start, Length chars), its
    ''' names and the statements nested in it. Subclasses add what each kind knows.
    ''' </summary>
    Public Class ScriptNode
        Implements IInstruccion

        Public Sub New()
        End Sub

        Friend Sub New(type As InstructionType, source As String, start As Integer, length As Integer)
            Me.Type = type
            Me.Source = source
            Me.Start = start
            Me.Length = length
        End Sub

        ''' <summary>The whole script the statement was read from.</summary>
        Friend Property Source As String
        Friend Property Start As Integer
        Friend Property Length As Integer

        Public Property Type As InstructionType Implements IStatement.Type

        Friend ReadOnly Children As New List(Of ScriptNode)
        Friend Property ParentNode As ScriptNode
        Friend Property Main As IIdentifier
        Friend ReadOnly References As New List(Of IIdentifier)

        Friend Sub AddChild(child As ScriptNode)
            child.ParentNode = Me
            Children.Add(child)
        End Sub

        Public ReadOnly Property Text As String
            Get
                If Source Is Nothing Then Return String.Empty
                Return Source.Substring(Start, Length)
            End Get
        End Property

        Public ReadOnly Property Location As Location Implements IStatement.Location
            Get
                If _Location Is Nothing Then _Location = New Location(Source, Start, Length)
                Return _Location
            End Get
        End Property
        Private _Location As Location

        Public ReadOnly Property Parent As IInstruccion Implements IInstruccion.Parent
            Get
                Return ParentNode
            End Get
        End Property

        Private ReadOnly Property IStatement_Parent As IStatement Implements IStatement.Parent
            Get
                Return ParentNode
            End Get
        End Property

        Public Overridable ReadOnly Property MainIdentifier As IIdentifier Implements IStatement.MainIdentifier
            Get
                Return Main
            End Get
        End Property

        Public ReadOnly Property Items As IEnumerable(Of IStatement) Implements IStatement.Items
            Get
                Return Children
            End Get
        End Property

        Public Function SubInstrucciones() As IEnumerable(Of IInstruccion) Implements IInstruccion.SubInstrucciones
            Return Children
        End Function

        ''' <summary>
        ''' The main name first, then the other names, those of the nested statements included,
        ''' each once.
        ''' </summary>
        Public Function Identifiers() As List(Of IIdentifier) Implements IStatement.Identifiers
            Dim result As New List(Of IIdentifier)
            Dim main = MainIdentifier
            Dim all = If(main Is Nothing, References, {main}.Concat(References)).Concat(Children.SelectMany(Function(c) c.Identifiers))
            For Each i In all
                If i IsNot Nothing AndAlso Not result.Any(Function(r) r.FullName.Equals(i.FullName, StringComparison.OrdinalIgnoreCase)) Then result.Add(i)
            Next
            Return result
        End Function

        Public Overridable Function SydadexSql() As String Implements ISydadexSql.SydadexSql
            Return Text.Trim
        End Function

        Public Function CronoSql() As String Implements IStatement.CronoSql
            Return SydadexSql()
        End Function

        ''' <summary>
        ''' The statement's text with every nested statement replaced by its own T-SQL; the ETL
        ''' kinds override it with the T-SQL they stand for.
        ''' </summary>
        Public Overridable Function Transpile(context As Object) As IEnumerable(Of String) Implements IStatement.Transpile
            ' LOGGER name and STRATEGY name are named markers: no T-SQL.
            If Type = InstructionType.Logger OrElse Type = InstructionType.Strategy Then Return {}
            Return {TranspileBody(context)}
        End Function

        Friend Function TranspileBody(context As Object) As String
            Dim sb As New System.Text.StringBuilder
            Dim pos = Start
            For Each c In Children.OrderBy(Function(x) x.Start)
                sb.Append(Source, pos, c.Start - pos)
                Dim parts = c.Transpile(context).ToList
                If parts.Count > 1 Then
                    ' Several statements stand where one was written (under an IF, a WHILE ...).
                    sb.Append("BEGIN" & vbCrLf & String.Join(";" & vbCrLf, parts) & ";" & vbCrLf & "END")
                Else
                    sb.Append(String.Join(String.Empty, parts))
                End If
                pos = c.Start + c.Length
            Next
            sb.Append(Source, pos, Start + Length - pos)
            Return SqlTextAdapter.Adapt(TranspileText(sb.ToString.Trim, context), context)
        End Function

        ''' <summary>Hook for the kinds whose own words change in T-SQL.</summary>
        Protected Overridable Function TranspileText(text As String, context As Object) As String
            ' CREATE OR ALTER / OR REPLACE VIEW name [AS] SELECT / WITH c AS (...) SELECT: each dialect's own words, AS before the query.
            If Type = InstructionType.CreateView AndAlso Main IsNot Nothing AndAlso Regex.IsMatch(text, "^CREATE\s+OR\s+(ALTER|REPLACE)\s", RegexOptions.IgnoreCase) Then
                Dim nameEnd = Main.Location.Start + Main.Location.Length - Start
                If Regex.IsMatch(text.Substring(nameEnd), "^\s*(SELECT\b|WITH\s+[^\s(]+\s*(\(|AS\s*\())", RegexOptions.IgnoreCase) Then text = text.Insert(nameEnd, " AS")
                text = Regex.Replace(text, "^CREATE\s+OR\s+(ALTER|REPLACE)\s", If(SqlTextAdapter.DialectOf(context) = SqlDialect.Ansi, "CREATE OR REPLACE ", "CREATE OR ALTER "), RegexOptions.IgnoreCase)
            End If
            Return text
        End Function

        Public Overrides Function ToString() As String
            Return SydadexSql()
        End Function
    End Class
End Namespace
