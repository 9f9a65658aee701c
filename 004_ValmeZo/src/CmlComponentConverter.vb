' Evaluates a component definition, but only when its parent is a component reference; otherwise
' it produces nothing. Variables builds one variable per definition attribute except Name, using
' the reference's value when it has one. It can also add an "id" variable. These variables are
' pushed onto the engine while the items are evaluated, so the children see them.
Imports Sydadex.Sql

<NonTranslatableDescription("COMPONENT")>
Public Class CmlComponentConverter
    Inherits CmlConverter

    Sub New(ByVal element As ICmlElement)
        MyBase.New(element)
        If element.Attributes.ContainsKey("AutomaticId") Then
            AutomaticId = CType(GetType(IExpression(Of Boolean)).CreateFrom(element.Attributes("AutomaticId")), IExpression(Of Boolean))
        End If
    End Sub

    Public Property AutomaticId As IExpression(Of Boolean)

    Public Overrides Function Evaluate(ByVal engine As EngineContext) As IEnumerable(Of XNode)
        Dim result As New List(Of XNode)
        If TypeOf ParentConverter Is CmlComponentReferenceConverter Then
            Dim componentVariables = Variables(engine).ToList()
            engine.StackAndExecute(componentVariables, Sub()
                                                           result.AddRange(Evaluate(Items, engine))
                                                       End Sub)
        End If
        Return result
    End Function

    Public ReadOnly Property ComponentName As String
        Get
            Return Element.NameAttribute()
        End Get
    End Property

    Public Function Attributes() As IEnumerable(Of KeyValuePair(Of String, IExpression))
        ' Name is excluded, so it never becomes a variable passed to the component body.
        Return Element.Attributes.EmptyIfNull.Where(Function(e) Not e.Key.EsEquivalente("Name"))
    End Function

    Friend Iterator Function Variables(ByVal engine As EngineContext) As IEnumerable(Of SqlVariable)

        engine.CurrentComponents.GetIfExists(ComponentName)

        Dim component = CType(ParentConverter, CmlComponentReferenceConverter)

        Dim referenceAttributes As StringDictionary(Of IExpression) = component.Element.Attributes

        For Each attribute In Attributes()
            Dim value As IExpression

            ' For example, a definition with Title="Default" used as a reference with Title="Home"
            ' yields Title = "Home"; without the override it yields "Default".
            If referenceAttributes.ContainsKey(attribute.Key) Then
                value = referenceAttributes(attribute.Key)
            Else
                value = attribute.Value
            End If

            value = value.Simplify(engine)

            Yield New SqlVariable(attribute.Key, value)
        Next

        ' The id is the name, lowercased with spaces removed, then for HTTP requests the hash of
        ' "path?query", then the value AddCounter returns; "My Card" gives "mycard" + hash +
        ' counter.
        If Not Me.AutomaticId Is Nothing AndAlso Me.AutomaticId.Evaluate(engine) Then
            Dim currentRequest As ServerRequest = engine.CurrentRequest
            Dim id As Integer = currentRequest.AddCounter(ComponentName)
            Dim dicCounters = currentRequest.DicCxmlCounter

            Dim componentNameId As String = ComponentName.Replace(" ", String.Empty).ToLower()

            If engine.CurrentRequest.IsHttpRequest Then
                Dim textToGenerateHash = $"{currentRequest.Path}?{currentRequest.QueryString}"
                componentNameId &= textToGenerateHash.GetHashCode()
            End If
            Dim expresion As IExpression
            expresion = CType((componentNameId & id).ToExpression(Of String)(), IExpression)
            Yield (New SqlVariable("id", expresion))
        End If
    End Function

End Class
