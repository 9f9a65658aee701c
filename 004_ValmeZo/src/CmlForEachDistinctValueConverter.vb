Imports System.IO
Imports Crono.Sql

''' <summary>
''' Implementa el método Evaluate para el Elemento CMLForEachDistinctValue.
''' Agrupa los archivos por el valor de la propiedad Valor de cada archivo.
''' Deja la marca sobre la pila para que se cumplan las propiedades de los Views con el DistinctValue
''' </summary>
<NonTranslatableDescription("FOR EACH DISTINCT VALUE")>
Public Class CmlForEachDistinctValueConverter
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
    ''' Indica la expresión con la cual se ordenarán los archivos.
    ''' </summary>
    Public Property OrderBy As IExpression
    ''' <summary>
    ''' Valor del archivo. 
    ''' </summary>
    Public Property Value As IExpression
    Public Property OrderMode As IExpression(Of OrderMode)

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
        If Me.Element.Attributes.ContainsKey("Value") Then
            Me.Value = Me.Element.Attributes("Value")
        End If
    End Sub

    ''' <summary>
    ''' Order of steps: find files, sort them, project each to its Value, drop repeated values,
    ''' optionally reverse, then run the children once per value.
    ''' </summary>
    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim dir = Me.Path.Evaluate(engine)
        ' With no AllDirectories attribute this is False.
        Dim searchAll = (Me.AllDirectories?.Evaluate(engine)).ByDefaultFalse()
        Dim patterns = Me.Pattern?.Evaluate(engine)
        ' Value must be set, since GetValue evaluates it for every file. Sorting happens
        ' before projection, so value order follows the files' OrderBy keys.
        Dim files = dir.FindFiles(patterns, searchAll).OrderBy(Function(f) Order(f, engine)).Select(Function(f) GetValue(f, engine)).Distinct.ToList()
        ' Reversal applies to the distinct values, so values A, B, C come out as C, B, A.
        If IsDescending(engine) Then files.Reverse()
        Dim result As New List(Of XNode)
        For Each [file] In files
            ' Children see the current value as the variable "value", not as Filename.
            Dim lstVar As New SqlVariable("value", CronoConvert.CreateExpression([file]))
            engine.StackAndExecute(New ISqlVariable() {lstVar}, Sub() result.AddRange(Evaluate(Me.Element.Items, engine)))
        Next
        Return result
    End Function

    Private Function GetValue([file] As FileInfo, engine As EngineContext) As Object
        ' Filename holds the file's full path only while Value is evaluated.
        Dim vVariables = New ExpressionDictionary From {
            {"Filename", [file].FullName.CreateExpression}
        }
        Return engine.StackAndExecuteFunction(Of Object)(vVariables, Function() Me.Value.Evaluate(engine))
    End Function

    Private Function Order([file] As FileInfo, engine As EngineContext) As Object
        ' Without OrderBy every key is Nothing, and since OrderBy is a stable sort, files keep
        ' the order FindFiles returned.
        If Me.OrderBy Is Nothing Then Return Nothing
        Dim vVariables = New ExpressionDictionary From {
            {"Filename", [file].FullName.CreateExpression}
        }
        Return engine.StackAndExecuteFunction(Of Object)(vVariables, Function() Me.OrderBy.Evaluate(engine))
    End Function

    Private Function IsDescending(engine As EngineContext) As Boolean
        Return Me.OrderMode IsNot Nothing AndAlso Me.OrderMode.Evaluate(engine) = Global.ValmeZo.OrderMode.Desc
    End Function
End Class
