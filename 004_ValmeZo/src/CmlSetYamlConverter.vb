' Evaluates the child items with variables taken from the header properties of a file. The file
' path comes from the Path attribute and the names to read from the Variables attribute. Both
' expressions are built in the constructor and evaluated per call.
Imports System.IO
Imports System.Xml.Linq
Imports Sydadex.Sql

<NonTranslatableDescription("SET YAML")>
Public Class CmlSetYamlConverter
    Inherits CmlConverter

    Public Property Path As IExpression(Of String)

    Public Property VariablesName As IExpression(Of IEnumerable(Of String))

    Public Sub New(element As ICmlElement)
        MyBase.New(element)
        ' Both Path and Variables are read without a ContainsKey check.
        Path = CType(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("Path"), Nothing), IExpression(Of String))
        VariablesName = CType(GetType(IExpression(Of IEnumerable(Of String))).CreateFrom(Me.Element.Attributes("Variables"), Nothing), IExpression(Of IEnumerable(Of String)))

    End Sub

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim res As IEnumerable(Of XNode) = Nothing


        ' ToList keeps the evaluation of the children inside the callback, while the header
        ' variables are stacked.
        engine.StackAndExecute(Variables(engine), Sub()
                                                      res = Evaluate(Element.Items, engine).ToList
                                                  End Sub)
        Return res
    End Function

    Friend Iterator Function Variables(engine As EngineContext) As IEnumerable(Of ISqlVariable)
        Dim fullPath = Path.Evaluate(engine).ToFileInfo(Nothing)
        ' If the file does not exist, no variables are produced, but the children are still
        ' evaluated.
        If fullPath.Exists Then

            Dim ns = VariablesName.Evaluate(engine)
            For Each n In ns
                Dim v = fullPath.ReadHeaderProperty(Of IExpression)(n)
                ' Names whose header property comes back as Nothing are skipped. For example,
                ' asking for "title" and "author" when the header holds only title gives one
                ' variable.
                If v IsNot Nothing Then
                    Yield New Sydadex.Sql.SqlVariable(n, v)
                End If
            Next
        End If
    End Function
End Class
