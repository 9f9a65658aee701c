' Wraps a CML element as a named component: the constructor reads the element's Name attribute
' and, when present, its File attribute, from which it builds an XmlComponent. A shared group of
' five ETL component templates is built once from private factories. Four of them start from a
' base element with an empty attribute dictionary and one child named "component content", while
' the table column template starts from CmlElement.NewTableColumn. Each then adds a serialized
' Name, and all but the table column add one empty serialized attribute. The catalog members all
' read through Element, filtering the "component content" items to decide terminality and list
' names.
Option Strict Off

Imports Sydadex.Sql

<SDL("COMPONENT")>
Public Class CmlComponent
    Implements ICmlComponent

    ''' <summary>
    ''' Leaves Element Nothing, so the catalog members, which all dereference Element, need an
    ''' instance made by the other constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Assigned only when the element carries a File attribute; otherwise it stays Nothing.
    ''' </summary>
    Private ReadOnly XmlComponent As XmlComponent
    Public Sub New(ByVal component As ICmlElement)
        Me.Element = component

        If Element.HasAttribute("Name") Then Name = [Element].Attributes("Name").ConstantValue
        If Element.HasAttribute("File") Then
            File = Element.GetAttribute("File").ConstantValue.ToString
            XmlComponent = New XmlComponent(File)
        End If
    End Sub

    Public Property Name As String Implements ICmlComponent.Name
    Public Property File As String
    Friend ReadOnly [Element] As ICmlElement

    Public Const DefaultMarkdownTemplateName As String = "DefaultMarkdownTemplate"

    Public Shared ReadOnly [ETLComponents] As New CmlComponentGroup With
        {
            .Name = "ETL components",
            .Items = {
                TableComponent(), TableColumnComponent(), IfComponent(), ForEachComponent(), ActionComponent()
            }
        }

    Private Shared Function NewCmlComponentBaseElement() As CmlElement
        Dim e As New CmlElement
        ' The child is added before Attributes is assigned; both are independent, and the fresh
        ' dictionary lets the factories call Add on it.
        e.AddItem(New CmlElement With {.Name = "component content", .Attributes = New StringDictionary(Of IExpression)})

        e.Attributes = New StringDictionary(Of IExpression)

        Return e
    End Function

    Private Shared Function [IfComponent]() As CmlComponent
        Dim element = NewCmlComponentBaseElement()

        element.Attributes.Add("Name", SydadexConvert.SydadexSerialize("IF").ToExpression)
        element.Attributes.Add("Condition", SydadexConvert.SydadexSerialize(String.Empty).ToExpression)

        ' The constructor reads the Name attribute back into Name; no File attribute is added, so
        ' XmlComponent stays Nothing.
        Return New CmlComponent([element])
    End Function

    Private Shared Function [ForEachComponent]() As CmlComponent
        Dim element = NewCmlComponentBaseElement()

        element.Attributes.Add("Name", SydadexConvert.SydadexSerialize("FOR EACH").ToExpression)
        element.Attributes.Add("Data", SydadexConvert.SydadexSerialize(String.Empty).ToExpression)

        Return New CmlComponent([element])
    End Function

    Private Shared Function TableComponent() As CmlComponent
        Dim element = NewCmlComponentBaseElement()

        element.Attributes.Add("Name", SydadexConvert.SydadexSerialize("TABLE").ToExpression)
        element.Attributes.Add("Data", SydadexConvert.SydadexSerialize(String.Empty).ToExpression)

        Return New CmlComponent([element])
    End Function

    Private Shared Function TableColumnComponent() As CmlComponent
        ' Starts from NewTableColumn instead of the base element and adds the content child
        ' itself; the Add below relies on that element already having an Attributes dictionary.
        Dim element = CmlElement.NewTableColumn

        element.AddItem(New CmlElement With {.Name = "component content", .Attributes = New StringDictionary(Of IExpression)})

        element.Attributes.Add("Name", SydadexConvert.SydadexSerialize("TABLE COLUMN").ToExpression)

        Return New CmlComponent([element])
    End Function

    Private Shared Function [ActionComponent]() As CmlComponent
        Dim element = NewCmlComponentBaseElement()

        element.Attributes.Add("Name", SydadexConvert.SydadexSerialize("ACTION").ToExpression)
        element.Attributes.Add("CallBack", SydadexConvert.SydadexSerialize(String.Empty).ToExpression)

        Return New CmlComponent([element])
    End Function

#Region "Catalog"

    Public ReadOnly Property Items As IEnumerable(Of ICmlElement)
        Get
            Return [Element].Items.EmptyIfNull
        End Get
    End Property

    Private Function AllComponentContents() As IEnumerable(Of ICmlElement)
        Return [Element].AllItems.Where(Function(i) i.Is("component content"))
    End Function

    Public ReadOnly Property IsTerminal As Boolean
        Get
            ' Count is an Integer used as a condition, which Option Strict Off allows, so any
            ' non-zero count is True. With no content items the component is terminal. With two,
            ' one of them unnamed, it is not.
            If AllComponentContents.Count Then
                Return AllComponentContents.All(Function(component) component.NameAttribute.NotIsNullOrEmpty)
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property NamedContents As IEnumerable(Of String)
        Get
            ' Yields only the non-empty names, so an unnamed content item is skipped rather than
            ' returned as an empty string.
            Return AllComponentContents.Where(Function(e) e.NameAttribute.NotIsNullOrEmpty).Select(Function(e) e.NameAttribute)
        End Get
    End Property

    Public Function Attributes() As StringDictionary(Of IExpression)
        ' Copies each key and value into a new dictionary, so adding or removing keys on the
        ' result leaves the element's own dictionary unchanged.
        Dim d As New StringDictionary(Of IExpression)

        For Each kvp In [Element].Attributes
            d.Add(kvp.Key, kvp.Value)
        Next

        Return d
    End Function

#End Region

End Class
