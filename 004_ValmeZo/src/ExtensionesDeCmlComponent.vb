' Helpers for CML components: one builds a new element from a component's definition, and one
' compares the attribute sets of two components.
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Module ExtensionesDeCmlComponent
   ''' <summary>
   ''' The element takes the component's name and a fresh StringDictionary built from its element
   ''' attributes, plus one empty, attribute-less child for each named content, in the order given.
   ''' </summary>
   <Extension()> Public Function NewCmlElement(cml As CmlComponent) As ICmlElement
      Dim atts As StringDictionary(Of IExpression) = cml.Element.Attributes
      Dim element As New CmlElement With {
         .Name = cml.Name,
         .Attributes = New StringDictionary(Of IExpression)(atts)
      }
      For Each nombre In cml.NamedContents
         ' EmptyIfNull covers the first pass, when Items has not been set yet; each pass
         ' concatenates one more child.
         element.Items = element.Items.EmptyIfNull.Concat({New CmlElement With {.Name = nombre, .Attributes = New StringDictionary(Of IExpression)}})
      Next

      Return element
   End Function

   ''' <summary>
   ''' Returns component1's attributes whose keys component2 lacks, taken at the time of the call
   ''' through ToList.
   ''' </summary>
   <Extension()> Public Function AttributesNotCompatibleWith(component1 As CmlComponent, component2 As CmlComponent) As IEnumerable(Of KeyValuePair(Of String, IExpression))
      Return component1.Attributes.Where(Function(att) Not component2.Attributes.ContainsKey(att.Key)).ToList
   End Function
End Module
