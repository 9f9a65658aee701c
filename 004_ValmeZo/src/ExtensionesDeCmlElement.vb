Imports Sydadex.Sql

Public Module ExtensionesDeCmlElement

	<Runtime.CompilerServices.Extension>
	Friend Function GetCmlConverter(cml As ICmlElement, engine As EngineContext) As CmlConverter
		Dim converter As CmlConverter = CmlConverter.GetConverter(cml)
		If converter Is Nothing Then
			Dim component = engine.CurrentComponents?.GetIfExists(cml.Name)
			If component IsNot Nothing Then
				converter = New CmlComponentReferenceConverter(cml, component)
			Else
				converter = New CmlGenericConverter(cml)
			End If
		End If
		Return converter
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetCmlConverterById(cml As ICmlElement, id As String, engine As EngineContext) As CmlConverter
		Dim components = engine.CurrentComponents
		Dim elementConv As CmlConverter = Nothing
		If id.NotIsNullOrEmpty Then
			' On a match the stack holds the path from cml down to the found element, with the
			' found element on top.
			Dim stack As New Stack(Of ICmlElement)(New ICmlElement() {cml})
			Dim element = GetCmlElementById(stack, id, components)
			If element IsNot Nothing Then
				elementConv = element.GetCmlConverter(engine)
				' The found element already has its converter, so it is removed before the rest of
				' the path is walked.
				stack.Pop()
				Dim converter = elementConv
				' Pops the path upward so each popped element's converter becomes the parent of
				' the one before it.
				Do While Not stack.IsEmpty
					converter.ParentConverter = stack.Pop.GetCmlConverter(engine)
					converter = converter.ParentConverter
				Loop

				' Reversed so variables are added from the outermost ancestor inward.
				For Each c In elementConv.AllAncestors.Reverse
					' Only component reference and set-variables converters contribute variables;
					' any other ancestor converter is skipped.
					If TypeOf c Is CmlComponentReferenceConverter Then
						Dim refVar = c.Cast(Of CmlComponentReferenceConverter).Variables(engine).ToList
						engine.AddVariables(refVar)

					ElseIf TypeOf c Is CmlSetVariablesConverter Then
						Dim refVar = c.Cast(Of CmlSetVariablesConverter).Variables(engine).ToList
						engine.AddVariables(refVar)

					End If
				Next
			End If
		End If
		If elementConv Is Nothing Then elementConv = cml.GetCmlConverter(engine)

		Return elementConv
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetCmlElementById(stack As Stack(Of ICmlElement), id As String, components As StringDictionary(Of CmlComponent)) As ICmlElement
		Dim top = stack.Peek
		' A missing or non-constant id reads as Nothing.
		If IdAttribute(top) = id Then
			Return top
		ElseIf True Then
			For Each sub_cml In top.Items.EmptyIfNull
				stack.Push(sub_cml)
				Dim element = GetCmlElementById(stack, id, components)
				If element IsNot Nothing Then
					Return element
				Else
					stack.Pop()
				End If
			Next
			' Component roots are searched only after the element's own children, so a matching
			' child wins over a match inside the component.
			If IsComponent(top, components) Then
				' Indexed directly because IsComponent has just confirmed the key exists.
				Dim root = components(top.Name).Element
				stack.Push(root)
				Dim element = GetCmlElementById(stack, id, components)
				If element IsNot Nothing Then
					Return element
				Else
					stack.Pop()
				End If
			End If
		End If
		Return Nothing
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function VisibleAttributes(cml As ICmlElement) As IEnumerable(Of KeyValuePair(Of String, IExpression))
		Return cml.Attributes.Where(Function(att) Not CmlElement.IsHiddenAttributeName(att.Key))
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function TextWithAttributes(cml As ICmlElement) As String
		Dim visibleAttributes = cml.VisibleAttributes
		Dim attributesWithValues = visibleAttributes.Where(Function(att) att.Value IsNot Nothing).ToList
		If attributesWithValues.Count > 0 Then
			Dim attStr = attributesWithValues.Select(Function(att) String.Format("{0}={1}", att.Key, att.Value.ToFriendlyString))
			Dim attJoined = String.Join(", ", attStr)
			Return String.Format("{0} ({1})", cml.Name, attJoined)
		Else
			Return cml.Name
		End If
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function [Is](cml As ICmlElement, names As IEnumerable(Of String)) As Boolean
		For Each name As String In names
			If cml.Is(name) Then Return True
		Next
		Return False
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function [Is](cml As ICmlElement, name As String) As Boolean
		Return cml.Name.EsEquivalente(name)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function IsTable(cml As ICmlElement) As Boolean
		Return cml.Is("Table") OrElse cml.Is("data table") OrElse cml.Is("panel table")
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetComponent(components As StringDictionary(Of CmlComponent), name As String) As CmlComponent
		Dim comp = components.ItemOrNothing(name)
		If comp Is Nothing Then
			comp = CmlComponent.ETLComponents.AllComponents.FirstOrDefault(Function(c) c.Name.EsEquivalente(name))
		End If
		Return comp
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetComponent(cml As ICmlElement, components As StringDictionary(Of CmlComponent)) As CmlComponent
		Return components.GetComponent(cml.Name)
	End Function

	<Runtime.CompilerServices.Extension>
	Private Function GetConstantAttribute(cml As ICmlElement, attName As String) As String
		If cml.Attributes.ContainsKey(attName) Then
			Dim att = cml.Attributes(attName)
			If att.IsConstant Then
				Return CStr(att.ConstantValue)
			End If
		End If
		Return Nothing
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function NameAttribute(cml As ICmlElement) As String
		Return cml.GetConstantAttribute("name")
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function IdAttribute(cml As ICmlElement) As String
		Return cml.GetConstantAttribute("id")
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function ParametersAttribute(cml As ICmlElement) As ExpressionDictionary
		Dim key = "Parameters"
		Dim att = cml.Attributes.GetIfExists(key)
		' Absent parameters give Nothing; otherwise the result is whatever TryConvertTo yields for
		' the expression.
		If att Is Nothing Then Return Nothing
		Return att.TryConvertTo(Of ExpressionDictionary)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function TargetIdAttribute(cml As ICmlElement) As IExpression
		Dim key = "TargetId"
		Return cml.Attributes.GetIfExists(key)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function AttributeOrNothing(cml As ICmlElement, attKey As String) As IExpression
		Return cml.Attributes.ItemOrNothing(attKey)
	End Function

	<Runtime.CompilerServices.Extension>
	Private Function HashPattern(root As ICmlElement) As String
		Dim s = String.Format("Root hash: {0} Position: ", root.SydadexXml.MD5())
		Return s & "{0}"
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetHash(element As ICmlElement, root As ICmlElement, components As StringDictionary(Of CmlComponent)) As String
		' The position is the element's place in the breadth-first AllReferencedItems order, so
		' the hash depends on both the root's content and where the element sits in it.
		Dim index = root.AllReferencedItems(components).IndexOf(element)

		Return GetHash(HashPattern(root), index)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetHash(pattern As String, index As Integer) As String
		' Keeps the first eight characters of the MD5 of the filled pattern, in lower case.
		Return String.Format(pattern, index).MD5.Left(8).ToLower
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function IsComponent(cml As ICmlElement, components As StringDictionary(Of CmlComponent)) As Boolean
		' A Nothing dictionary means no element counts as a component.
		Return components IsNot Nothing AndAlso components.ContainsKey(cml.Name)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Sub ChangeElementComponentTo(cml As ICmlElement, newComponent As CmlComponent, components As StringDictionary(Of CmlComponent))
		Dim component = cml.GetComponent(components)
		If component IsNot Nothing Then
			For Each att In component.AttributesNotCompatibleWith(newComponent)
				cml.Attributes.RemoveIfExists(att.Key)
			Next
		End If

		For Each newAtt In newComponent.Attributes
			If Not cml.Attributes.ContainsKey(newAtt.Key) Then
				cml.Attributes.Add(newAtt.Key, newAtt.Value)
			End If
		Next
		cml.Attributes.AddOrUpdate("Name", newComponent.Name.SydadexSerialize.ToExpression())
		cml.Name = newComponent.Name
	End Sub

	<Runtime.CompilerServices.Extension>
	Public Function AttributesNotIn(element As ICmlElement, childElement As ICmlElement) As IEnumerable(Of KeyValuePair(Of String, IExpression))
		' The list is built at once, so later edits to either element do not change the result.
		Return element.Attributes.EmptyIfNull.
			Where(Function(att) Not childElement.Attributes.ContainsKey(att.Key) And Not CmlConverter.SpecialsAttributes.Contains(att.Key)).
			ToList
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetCmlElementsByName(element As ICmlElement, name As String) As IEnumerable(Of ICmlElement)
		Return element.AllItems.Where(Function(e) e.Is(name))
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function HasAttribute(element As ICmlElement, name As [Enum]) As Boolean
		Return element.Attributes.ContainsKey(name.AttributeName)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function HasAttribute(element As ICmlElement, name As String) As Boolean
		Return element.Attributes.ContainsKey(name)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetAttribute(element As ICmlElement, name As [Enum]) As IExpression
		Return element.GetAttribute(name.AttributeName)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function GetAttribute(element As ICmlElement, name As String) As IExpression
		If element.HasAttribute(name) Then Return element.Attributes(name)
		Return Nothing
	End Function

	<Runtime.CompilerServices.Extension>
	Public Iterator Function AllReferencedItems(cml As ICmlElement, components As StringDictionary(Of CmlComponent)) As IEnumerable(Of ICmlElement)
		Dim referencedComponents As New List(Of CmlComponent)
		Dim queue As New Queue(Of ICmlElement)(New ICmlElement() {cml})

		Do While Not queue.IsEmpty
			Dim element = queue.Dequeue
			Yield element
			Dim component = components.GetIfExists(element.Name)
			If component IsNot Nothing AndAlso Not referencedComponents.Contains(component) Then
				referencedComponents.Add(component)
				queue.Enqueue(component.Element)
			End If
			For Each item In element.Items.EmptyIfNull
				queue.Enqueue(item)
			Next
		Loop

	End Function

End Module
