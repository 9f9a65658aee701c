' Reflection helpers for properties. They decide whether a property may be serialized and turn a
' property's value into a filter expression on a catalog business item. The item is found through
' the property's description, which may hold "name|guid".
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql
Imports System.Text.Json.Serialization
Imports ValmeZo.Language

Public Module ExtensionesDePropertyInfo
    <Extension>
    Public Function MaybeSerializable(prop As PropertyInfo) As Boolean
        Dim type = prop.PropertyType
        ' Only readable, non-indexed properties without NoSerialize qualify.
        If prop.GetGetMethod Is Nothing OrElse prop.GetIndexParameters.Count <> 0 Then Return False
        If prop.HasAttribute(Of NoSerialize) Then Return False
        If type.IsSydadexSerializable Then Return True
        ' An interface or abstract type qualifies when any of its concrete types is serializable.
        If type.IsInterface Or type.IsAbstract Then Return (type.ConcreteTypes.Any(Function(t) t.IsSydadexSerializable))
        Return False
    End Function
    <Extension>
    Public Function CreatorClasses(prop As PropertyInfo) As IEnumerable(Of Type)
        Return prop.PropertyType.CreatorClasses
    End Function
    <Extension>
    Public Function GetDescription(prop As PropertyInfo) As String
        ' The DescriptionAttribute text, or the property name when there is no such attribute.
        Return (prop.GetAttribute(Of DescriptionAttribute)()?.Description).IfIsNull(prop.Name)
    End Function
    <Extension>
    Public Function GetUnderlyingItem(prop As PropertyInfo, instance As Object) As Object
        Return prop.GetValue(instance)
    End Function
    <Extension>
    Public Function GetBusinessItem(prop As PropertyInfo, cat As ICatalog) As IBusinessItem
        Dim busItemName = prop.GetDescription
        Return GetBusinessItemByNameOrGuid(cat, busItemName)
    End Function
    <Extension>
    Public Function GetFilteringExpression(prop As PropertyInfo, obj As Object, cat As ICatalog) As IExpression
        Dim businessItemName As String = prop.GetBusinessItem(cat)?.NameWithGuid
        Dim value As Object = prop.GetValue(obj)

        ' A property with no linked business item throws; a Nothing value gives no filter.
        If businessItemName Is Nothing Then Throw New NotExpectedException(String.Format(Literals.TheParameterPropertyIsNotAssociatedWithAnyusinesstem, prop.Name))
        If value Is Nothing Or businessItemName Is Nothing Then Return Nothing

        If Not prop.IsEnumerable Then Return $"{businessItemName}={SydadexSerialize(value)}".ToExpression

        ' Each element is serialized. No elements gives Nothing, one gives "Item=value", and
        ' several give "Item IN (...)".
        Dim result = CType(value, IEnumerable).Cast(Of Object).Select(Function(i) SydadexSerialize(i)).ToList

        If result.Count = 0 Then Return Nothing
        If result.Count = 1 Then Return $"{businessItemName}={result.Single}".ToExpression

        Return $"{businessItemName} IN ({result.JoinComma})".ToExpression
    End Function
    Public Function GetBusinessItemByNameOrGuid(cat As ICatalog, name As String) As IBusinessItem
        If cat Is Nothing Then Return Nothing

        Dim result As New List(Of IBusinessItem)
        ' For "Sales|abc", the GUID "abc" is tried first and the name "Sales" only if no GUID
        ' matched. Without "|", the whole text is tried as a GUID and then as a name. More than
        ' one match throws NotImplementedException.
        Dim names = name.Split("|")
        Dim guidSearch As String = names.Last
        Dim nameSearch As String = names.First

        If Not guidSearch.IsNullOrEmpty Then result.AddRange(cat.AllBusinessItems.Where(Function(obj) obj.Guid = guidSearch))
        If result.Count = 0 Then result.AddRange(cat.AllBusinessItems.Where(Function(obj) obj.Name.EsEquivalente(nameSearch)))
        If result.Count > 1 Then Throw New NotImplementedException

        Return result.FirstOrDefault
    End Function
End Module
