' Wraps child content in a Knockout view model. The child items are evaluated first. Top-level
' template marks are set aside, and view divs and nested template marks are collected from the
' rest. A script is then generated that defines a ViewModel with one observable per variable and
' one asyncComputed per view div. The kept elements and the script go inside a div tagged with a
' unique data-viewmodel value, and bindings are applied only to that div. ViewModelCode calls
' Clean on each view div, so the internal attributes never reach the output.
Imports Sydadex.Sql
Imports System.Text

<NonTranslatableDescription("VIEW MODEL")>
Public Class CmlViewModelConverter
    Inherits CmlConverter


    Public Sub New(ByVal element As ICmlElement)
        MyBase.New(element)

        If Element.Attributes.ContainsKey("Variables") Then
            _Variables = CreateFrom(GetType(IExpression(Of IEnumerable)), Element.Attributes("Variables"))
        End If

    End Sub


    Friend ReadOnly Property Variables As IExpression(Of IEnumerable)

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim OutElements As New List(Of XElement)
        Dim viewDivs As New List(Of ViewDiv)
        Dim templateMarks As New List(Of XElement)

        ' Elements other than top-level template marks are kept for output. Each one, and all its
        ' descendants, is scanned for Knockout view divs and nested template marks.
        For Each item In Evaluate(Items, engine).OfType(Of XElement)
            If item.IsTemplateMark Then
                templateMarks.Add(item)
            Else
                viewDivs.AddRange(item.MeAndDescendants.Where(Function(e) e.IsKnockoutView).Select(Function(e) New ViewDiv(e)))
                templateMarks.AddRange(item.Descendants().Where(Function(e) e.IsTemplateMark()).ToList)
                OutElements.Add(item)
            End If
        Next

        ' This detaches the nested template marks from the kept elements. The top-level marks were
        ' never added to OutElements.
        templateMarks.RemoveFromParent()

        Dim codeBuilder As New StringBuilder
        codeBuilder.AppendLine()
        Dim ViewModelAttribute = "data-viewmodel"
        Dim ViewModelId = UniqueId(engine)
        Dim variableSet = VariableNames().ToStringSet
        ' The variable set is the union of the Variables attribute and every view's DependsOn
        ' list. For example, Variables "a" plus a view depending on "a, b" gives {a, b}, and each
        ' name becomes one observable.
        variableSet.AddRange(viewDivs.Select(Function(e) e.DependsOn).UnionMany)

        If viewDivs.Count > 0 Or variableSet.Count > 0 Then
            codeBuilder.AppendLine(ViewModelCode(viewDivs, variableSet, engine))
            codeBuilder.AppendLine()
            ' This selector finds the wrapper div built below by its data-viewmodel value, which
            ' scopes the bindings to this converter's output.
            codeBuilder.AppendLine($"var el=$(""div[{ViewModelAttribute}='{ViewModelId}']"").get(0);")
            codeBuilder.AppendLine("ko.applyBindings(new ViewModel(),el);")
        Else
            ' With no views and no variables, no ViewModel is defined and bindings are applied
            ' without a model.
            codeBuilder.AppendLine("ko.applyBindings();")
        End If

        Dim script As XElement = <script></script>
        script.Value = codeBuilder.ToString
        OutElements.Add(script)

        Dim mainDiv As XElement = <div></div>
        mainDiv.AddAttribute(ViewModelAttribute, ViewModelId)
        mainDiv.Add(OutElements)
        Return {mainDiv}
    End Function

    Private Function ViewModelCode(views As IEnumerable(Of ViewDiv), variableNameSet As ConcurrentStringSet, engine As EngineContext)
        Dim builder As New StringBuilder
        builder.AppendLine("var ViewModel = function() {")

        For Each variableName In variableNameSet.Keys
            Dim isEnum As Boolean = False
            Dim variableValue = String.Empty

            ' A name with no entry in ExpressionDictionary keeps the empty value, which yields
            ' "ko.observable()".
            If engine.ExpressionDictionary.ContainsKey(variableName) Then
                Dim value = engine.ExpressionDictionary(variableName).Evaluate(engine)
                ' Enumerable values get an observableArray, and all others get a plain observable.
                isEnum = value.GetType.IsEnumerableType
                variableValue = NeutralForm.SerializeForJavascript(value)
            End If

            If isEnum Then
                builder.AppendLine((($"this.{variableName} = ko.observableArray({variableValue});")).Tabulado)
            Else
                builder.AppendLine((($"this.{variableName} = ko.observable({variableValue});")).Tabulado)
            End If

        Next

        For Each view In views
            builder.AppendLine(view.BindingCode(engine).Tabulado)
            ' Clean runs only after the binding code is produced, because BindingCode depends on
            ' DependsOn, which was read from the attribute that Clean strips.
            view.Clean()
        Next

        builder.AppendLine("}")

        Return builder.ToString
    End Function

    Private Function VariableNames() As IEnumerable(Of String)
        If Variables IsNot Nothing Then
            Dim node = ExtensionesDeIExpression.NodeOf(Variables)
            Return If(node.Kind = ExpressionNode.NodeKind.List, node.Args, New List(Of ExpressionNode) From {node}).Select(Function(expr) expr.ExtractVariableName()).SkipNulls().Distinct()
        Else
            Return {}
        End If
    End Function

    Public Class ViewDiv
        Private dependsAtt As String = "DependsOn"


        Public ReadOnly Property DependsOn As IEnumerable(Of String)
        Public ReadOnly Property Id As String
        Public ReadOnly Property Div As XElement

        Public Sub New(div As XElement)
            ' The list is split on commas, trimmed, and emptied of blanks, so "a, ,b" becomes [a,
            ' b].
            _DependsOn = div.GetAttribute(dependsAtt).Split(",").Select(Function(n) n.Trim).Where(Function(n) n.Length > 0).ToList
            _Id = CType(div.GetAttributeByName("id"), String)
            _Div = div
        End Sub

        Public Sub Clean()
            Div.RemoveAttributeIfExists(InternalAttributeNames.KnockoutJS)
            Div.RemoveAttributeIfExists(dependsAtt)
        End Sub

        Public Function BindingCode(engine As EngineContext) As String
            ' With DependsOn [a, b], this builds {a: this.a, b: this.b}, and the next line turns
            ' it into {json: ko.toJSON({a: this.a, b: this.b})}.
            Dim dependsJson = Me.DependsOn.Select(Function(name) $"{name}: this.{name}").JoinComma.AddCurlyBrackets
            dependsJson = $"json: ko.toJSON({dependsJson})".AddCurlyBrackets
            Dim controladorUrl = engine.CurrentRequest.AbsolutePathWithoutQueryString
            ' Id fills both the property name and the id query parameter. The POST therefore goes
            ' to the current path, and its reply fills the observable that the placeholder div
            ' binds with "html".
            Return ("this.*** = asyncComputed(function() {return $.ajax({type: 'POST',url: '$$$?id=***',data: @@@ } );  }, this);").Replace("***", Id).Replace("@@@", dependsJson).Replace("$$$", controladorUrl)
        End Function
    End Class
End Class
