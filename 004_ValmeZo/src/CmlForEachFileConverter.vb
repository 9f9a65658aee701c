Imports System.IO
Imports Crono.Sql

''' <summary>
''' Implementa el método Evaluate para el Elemento CmlForEachFile.
''' Recorre los archivos que matcheen con los Patterns. Los ordena por la expresión del OrderBy. Por cada archivo en la pila deja la propiedad Filename para que sea evaluada en el Valor de las Views.
''' </summary>
<NonTranslatableDescription("FOR EACH FILE")>
Public Class CmlForEachFileConverter
    Inherits CmlConverter

    ''' <summary>
    ''' Carpeta de origen de los archivos
    ''' </summary>
    Public Property Path As IExpression(Of DirectoryInfo)
    ''' <summary>
    ''' Filtro de los archivos y directorios a considerar (sin *)
    ''' </summary>
    Public Property Pattern As IExpression(Of IEnumerable(Of String))
    ''' <summary>
    ''' Indica si deberá considerar subdirectorios
    ''' </summary>
    Public Property AllDirectories As IExpression(Of Boolean)
    ''' <summary>
    ''' Indica que solo se consideran los archivos que cumplan la condición como expresión 
    ''' </summary>
    Public Property Condition As IExpression(Of Boolean)
    ''' <summary>
    ''' Indica la expresión con la cual se ordenarán los archivos.
    ''' Si es nula, se ordena por Filename
    ''' </summary>
    Public Property OrderBy As IExpression
    Public Property OrderMode As IExpression(Of OrderMode)
    Public Property Take As IExpression(Of Integer)

    Public Sub New(element As ICmlElement)
        MyBase.New(element)
        Me.Path = CType(GetType(IExpression(Of DirectoryInfo)).CreateFrom(Me.Element.Attributes("Path"), Nothing), IExpression(Of DirectoryInfo))
        If Me.Element.Attributes.ContainsKey("Pattern") Then
            Me.Pattern = CType(GetType(IExpression(Of IEnumerable(Of String))).CreateFrom(Me.Element.Attributes("Pattern"), Nothing), IExpression(Of IEnumerable(Of String)))
        End If
        If Me.Element.Attributes.ContainsKey("AllDirectories") Then
            Me.AllDirectories = CType(GetType(IExpression(Of Boolean)).CreateFrom(Me.Element.Attributes("AllDirectories"), Nothing), IExpression(Of Boolean))
        End If
        If Me.Element.Attributes.ContainsKey("OrderMode") Then
            Me.OrderMode = CType(GetType(IExpression(Of OrderMode)).CreateFrom(Me.Element.Attributes("OrderMode"), Nothing), IExpression(Of OrderMode))
        End If
        If Me.Element.Attributes.ContainsKey("OrderBy") Then
            Me.OrderBy = Me.Element.Attributes("OrderBy")
        End If
        If Me.Element.Attributes.ContainsKey("Condition") Then
            Me.Condition = CType(GetType(IExpression(Of Boolean)).CreateFrom(Me.Element.Attributes("Condition"), Nothing), IExpression(Of Boolean))
        End If
        If Me.Element.Attributes.ContainsKey("Take") Then
            Me.Take = CType(GetType(IExpression(Of Integer)).CreateFrom(Me.Element.Attributes("Take"), Nothing), IExpression(Of Integer))
        End If
    End Sub

    ''' <summary>
    ''' Order of steps: find, filter by Condition, sort, optionally reverse, take, then run the
    ''' children once per file.
    ''' </summary>
    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim dir = Me.Path.Evaluate(engine)
        Dim searchAll = (Me.AllDirectories?.Evaluate(engine)).ByDefaultFalse()
        Dim patterns = Me.Pattern?.Evaluate(engine)
        ' Condition runs before sorting, so rejected files never evaluate OrderBy. Both
        ' expressions see Filename as that file's full path.
        Dim files = dir.FindFiles(patterns, searchAll).Where(Function(f) ComplyCondition(f, engine)).OrderBy(Function(f) Order(f, engine)).ToList
        ' The files are fully sorted before reversing, so descending mode is the exact reverse
        ' of the ascending order.
        If IsDescending(engine) Then files.Reverse()
        ' Take applies after reversal. With files a to e, Desc and Take 2, the result is e, d.
        ' A count of zero or less yields no files.
        If Me.Take IsNot Nothing Then files = files.Take(Me.Take.Evaluate(engine)).ToList()
        Dim result As New List(Of XNode)
        For Each [file] In files
            ' Each iteration stacks Filename with the full path for the children.
            Dim lstVar As New SqlVariable("Filename", [file].FullName.CreateExpression)
            engine.StackAndExecute(New ISqlVariable() {lstVar}, Sub() result.AddRange(Evaluate(Me.Element.Items, engine)))
        Next
        Return result
    End Function

    Private Function Order([file] As FileInfo, engine As EngineContext) As Object
        ' With no OrderBy, files are sorted by full path.
        If Me.OrderBy Is Nothing Then Return [file].FullName
        Dim vVariables = New ExpressionDictionary From {
            {"Filename", [file].FullName.CreateExpression}
        }
        Return engine.StackAndExecuteFunction(Of Object)(vVariables, Function() Me.OrderBy.Evaluate(engine))
    End Function

    Private Function IsDescending(engine As EngineContext) As Boolean
        Return Me.OrderMode IsNot Nothing AndAlso Me.OrderMode.Evaluate(engine) = Global.ValmeZo.OrderMode.Desc
    End Function

    Private Function ComplyCondition([file] As FileInfo, engine As EngineContext) As Boolean
        ' With no Condition, every found file is kept.
        If Me.Condition Is Nothing Then Return True
        Dim vVariables = New ExpressionDictionary From {
            {"Filename", [file].FullName.CreateExpression}
        }
        Return CBool(engine.StackAndExecuteFunction(Of Object)(vVariables, Function() Me.Condition.Evaluate(engine)))
    End Function

End Class
