' Base for converters that turn CML elements into XHTML nodes, with a shared lookup of
' CmlConverter subclasses keyed by string that GetConverter queries with an element's name. Child
' elements are converted through a per-parent cache that sets ParentConverter. The chain that
' results is walked upward to find the nearest Parameters or TargetId attribute, a component
' reference or the root. Attribute expressions are evaluated against the engine and written as
' data bindings, text content, URIs or plain XML attributes.
Imports Sydadex.Sql

Partial Public MustInherit Class CmlConverter

  ''' <summary>
  ''' Built once when the type initializes and shared by every converter.
  ''' </summary>
  Friend Shared ReadOnly Dictionary As StringDictionary(Of Type) = CurrentDomain.CreateStringDictionaryOfSubclasses(Of CmlConverter)()

  Public Shared Function GetConverter(element As ICmlElement) As CmlConverter
    Dim name = element.Name
    If Dictionary.ContainsKey(name) Then
      ' Builds the matching subclass by passing the element to its constructor; unknown names give
      ' Nothing.
      Return Dictionary(name).InvokeConstructor(element)
    End If
    Return Nothing
  End Function

  Private _Element As ICmlElement
  Public ReadOnly Property Element As ICmlElement
    Get
      Return _Element
    End Get
  End Property

  Public Sub New(cml As ICmlElement)
    _Element = cml
  End Sub

  ''' <summary>
  ''' The XHTML nodes the element stands for, evaluated with the variables of engine.
  ''' </summary>
  Public MustOverride Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)

  Public Const ParametersKeyName = "p"
  Public Const ParametersAttributeName = "Parameters"
  Public Const TargetIdAttributeName = "TargetId"
  Public Const DataTargetHtmlAttributeName = "data-target"
  Public Const TableOrderAttributeName = "data-order"
  Public Const DataValueAttributeKey = "data-value"
  Public Const DataValueTypeAttributeKey = "data-value-type"

  ''' <summary>
  ''' These keys are left out by ActualAttributes because TransformUri and AddUriAttribute read them
  ''' through the element.
  ''' </summary>
  Public Shared SpecialsAttributes As New StringList({ParametersAttributeName, TargetIdAttributeName})

  Protected Sub AddAttributes(e As XElement, engine As EngineContext)
    For Each att In ActualAttributes()
      AddAttribute(e, att.Key, att.Value, engine)
    Next
  End Sub

  ''' <summary>
  ''' Without a variable name it writes an empty data-bind plus a data-info note; otherwise it
  ''' writes a knockout-style "text:" or "value:" binding, and any other key adds nothing.
  ''' </summary>
  Protected Sub AddBindingAttribute(e As XElement, key$, exp As IExpression, engine As EngineContext)
    Dim varName = ExtractVariableName(exp)
    If varName Is Nothing Then
      e.AddAttribute("data-bind", "")
      e.AddAttribute("data-info", "Bad binding definition - Variable name needed.")
      Exit Sub
    End If
    If key.IsAttribute(CommonAttributeNames.BindText) Then
      e.AddAttribute("data-bind", $"text: {varName}")
      Exit Sub
    End If
    If key.IsAttribute(CommonAttributeNames.BindValue) Then
      e.AddAttribute("data-bind", $"value: {varName}")
      Exit Sub
    End If
  End Sub

  Protected Sub AddAttribute(e As XElement, key$, exp As IExpression, engine As EngineContext)
    ' Binding keys never evaluate the expression; they only need the variable name.
    If key.IsAttribute({CommonAttributeNames.BindText, CommonAttributeNames.BindValue}) Then
      AddBindingAttribute(e, key, exp, engine)
      Exit Sub
    End If

    Dim value$
    Try
      Dim objVal = exp.Evaluate(Of Object)(engine)
      ' A DataTable result is reduced to its first cell.
      If TypeOf objVal Is DataTable Then objVal = CType(objVal, DataTable).FirstCellOrDefault()
      ' Value and data-value attributes with a real value also get a data-value-type attribute
      ' through a recursive call; that call's key matches neither branch, so it does not recurse
      ' again.
      If (key.IsAttribute(CommonAttributeNames.Value) OrElse key.EsEquivalente(DataValueAttributeKey)) AndAlso objVal IsNot Nothing AndAlso objVal IsNot DBNull.Value Then
        Dim v As IExpression(Of String) = If(objVal IsNot Nothing, GetGenericName(objVal.GetType).ToExpression(Of String)(), Nothing)
        AddAttribute(e, DataValueTypeAttributeKey, v, engine)
      End If
      ' data-value is encoded, while other keys are formatted neutrally and DBNull becomes
      ' Nothing.
      If key.EsEquivalente(DataValueAttributeKey) Then
        value = EncodeValue(objVal)
      Else
        If objVal Is DBNull.Value Then
          value = Nothing
        Else
          value = NeutralForm.FormatNeutral(objVal, Nothing)
        End If
      End If
    Catch ex As Exception
      ' Any failure is rethrown with the expression's SQL text in the message.
      Throw New SydadexException(String.Format(Language.Literals.IncorrectExpressionColonParameter, exp.SydadexSql), ex, False)
    End Try

    ' The Text key sets element content, with Nothing written as an empty string.
    If key.IsAttribute(CommonAttributeNames.Text) Then
      e.Value = value.EmptyIfNull()
      Exit Sub
    End If
    ' URI attributes are handled even when the value is Nothing.
    If e.IsUriAttribute(key, value) Then
      AddUriAttribute(e, key, value, engine)
      Exit Sub
    End If
    ' A missing value drops the attribute, except data-order, which is kept empty.
    If value IsNot Nothing Then
      e.Add(New XAttribute(key.ToXName, value))
    ElseIf key = TableOrderAttributeName Then
      e.Add(New XAttribute(key, String.Empty))
    End If
  End Sub

  Private Sub AddUriAttribute(e As XElement, key$, value$, engine As EngineContext)
    ' With no value the current request path is used. Both flags are taken before TransformUri can
    ' change the text.
    If value Is Nothing Then value = engine.CurrentRequest.Path.ToString
    Dim isFullUri = value.StartsWith("http")
    Dim isBookmark = value.StartsWith("#")
    value = TransformUri(value, engine)
    e.Add(New XAttribute(key, value))
    Dim target = TargetIdAttribute()
    ' data-target is added only if this converter or an ancestor has a TargetId and the link is
    ' neither a bookmark nor starts with "http".
    If target IsNot Nothing And Not isBookmark And Not isFullUri Then
      value = CStr(target.Evaluate(engine))
      e.Add(New XAttribute(DataTargetHtmlAttributeName, value))
    End If
  End Sub

  ''' <summary>
  ''' For example "/page" becomes "/page?p=&lt;zipped&gt;", and "/page?x=1" becomes
  ''' "/page?x=1&amp;p=&lt;zipped&gt;"; the zipped text is the serialized dictionary from the
  ''' nearest Parameters attribute.
  ''' </summary>
  Protected Function TransformUri(value$, engine As EngineContext) As String
    If engine.CurrentRequest IsNot Nothing Then
      value = engine.CurrentRequest.TransformUri(value)
    End If
    Dim paramsAtt = ParametersAttribute()
    If paramsAtt IsNot Nothing Then
      Dim pz = CType(paramsAtt.Evaluate(engine), IDictionary).SydadexSerialize().Zip()
      Dim c As String = If(value.Contains("?"), "&", "?")
      value &= $"{c}{ParametersKeyName}={pz}"
    End If
    Return value
  End Function

  ''' <summary>
  ''' Searches this converter first, then its parent, grandparent and so on, returning the first hit
  ''' or Nothing.
  ''' </summary>
  Private Function ParametersAttribute() As ExpressionDictionary
    Return {Me}.Concat(AllAncestors()) _
      .Select(Function(ancestorConverter) New With {ancestorConverter, .att = ancestorConverter.Element.ParametersAttribute()}) _
      .Where(Function(a) a.att IsNot Nothing) _
      .Select(Function(a) a.att) _
      .FirstOrDefault()
  End Function

  Private Function TargetIdAttribute() As IExpression
    Return {Me}.Concat(AllAncestors()) _
      .Select(Function(ancestorConverter) New With {ancestorConverter, .att = ancestorConverter.Element.TargetIdAttribute()}) _
      .Where(Function(a) a.att IsNot Nothing) _
      .Select(Function(a) a.att) _
      .FirstOrDefault()
  End Function

  ''' <summary>
  ''' Devuelve todos los atributos del CmlElement asociado que
  ''' no sean estándar, sino que sean propios del elemento CML asociado
  ''' </summary>
  Protected Function ActualAttributes() As IEnumerable(Of KeyValuePair(Of String, IExpression))

    'Atributos declarados
    Dim att = Element.Attributes().EmptyIfNull().Where(Function(e) Not SpecialsAttributes.Contains(e.Key))

    'Si son genéricos retorna todos los que vinieron
    If Me.GetType Is GetType(CmlGenericConverter) Then Return att

    'Busca todas las propiedades actuales de la clase, y extrae todos los atributos que no sean parte
    Dim stdAttributes = New StringList(Me.GetType.GetAllProperties().Select(Function(p) p.Name))
    ' Keys equal to a property name of the concrete converter type count as standard and are
    ' dropped.
    Return att.Where(Function(p) Not stdAttributes.Contains(p.Key))
  End Function

  Protected Sub AddChilds(e As XElement, engine As EngineContext)
    ' Uses Items directly, so "component content" placeholders are not expanded here as they are
    ' in Childs.
    e.Add(Evaluate(Items, engine))
  End Sub

  Public ReadOnly Property Items As IEnumerable(Of ICmlElement)
    Get
      ' The cast fails for elements that are not containers.
      Return CType(Element, IContainer(Of ICmlElement)).Items
    End Get
  End Property

  ''' <summary>
  ''' Lets a converter be reused, with its state, each time the same child element is evaluated
  ''' again.
  ''' </summary>
  Private ReadOnly DicConverters As New Dictionary(Of ICmlElement, CmlConverter)

  Protected Function GetConverter(cml As ICmlElement, engine As EngineContext) As CmlConverter
    If Not DicConverters.ContainsKey(cml) Then
      Dim conv = cml.GetCmlConverter(engine)
      conv.ParentConverter = Me
      DicConverters.Add(cml, conv)
      Return conv
    End If
    Return DicConverters(cml)
  End Function

  Property ParentConverter As CmlConverter

  ''' <summary>
  ''' Matches the exact type only, not subclasses, and skips this converter; gives Nothing when none
  ''' is found.
  ''' </summary>
  Function Ancestor(Of T As CmlConverter)() As T
    Return CType(AllAncestors().FirstOrDefault(Function(c) c.GetType Is GetType(T)), T)
  End Function

  Protected Friend Function RootConverter() As CmlConverter
    ' Needs at least one parent, because Last throws on an empty sequence.
    Return AllAncestors.Last
  End Function

  Public Function UniqueId(engine As EngineContext) As String
    Dim request = engine.CurrentRequest
    Dim config = Element.Name
    ' Hashes the requested URI, the element name and the request counter for that name, then keeps
    ' the first 8 lowercase hex characters.
    Return MD5($"{request.RequestedUri.ToString} {config} Número {engine.CurrentRequest.AddCounter(config)} ").ToLower().Left(8)
  End Function

  Iterator Function Childs() As IEnumerable(Of ICmlElement)
    For Each row In Items.EmptyIfNull()
      ' A "component content" placeholder is replaced by the children of the nearest component
      ' reference ancestor, whose Childs may expand further placeholders in turn, and it is
      ' dropped if there is no such ancestor.
      If row.Is("component content") Then
        If Ancestor(Of CmlComponentReferenceConverter) IsNot Nothing Then
          For Each el In Ancestor(Of CmlComponentReferenceConverter).Childs()
            Yield el
          Next
        End If
      Else
        Yield row
      End If
    Next
  End Function

  ''' <summary>
  ''' Lazy: nothing is converted until the result is enumerated, for example by XElement.Add. Null
  ''' results are skipped.
  ''' </summary>
  Friend Iterator Function Evaluate(cmls As IEnumerable(Of ICmlElement), engine As EngineContext) As IEnumerable(Of XNode)
    For Each cml In cmls.EmptyIfNull()
      Dim cvr = GetConverter(cml, engine)
      cvr.ParentConverter = Me
      For Each res In (cvr.Evaluate(engine)).SkipNulls()
        Yield res
      Next
    Next
  End Function

  Friend Iterator Function AllAncestors() As IEnumerable(Of CmlConverter)
    ' Starts at the parent, so this converter itself is never yielded.
    Dim current = ParentConverter
    While current IsNot Nothing
      Yield current
      current = current.ParentConverter
    End While
  End Function

End Class
