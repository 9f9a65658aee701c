' Describes a type as a small schema: its name and description, plus each serializable property's
' lowercased type name (Int32 becomes "int32") and description. GetSchema returns this as JSON.
Imports System.Reflection
Imports Sydadex.Sql

Public Class JsonSchema

    Private ExcludedTypes As IEnumerable(Of Type) = {GetType(ObjectDictionary)}

    Sub New(t As Type)
        Me.Title = t.Name
        Me.Description = t.GetDescription
        ' For excluded types Properties stays Nothing, so no property list is emitted.
        If Not ExcludedTypes.Contains(t) Then
            Me.Properties = New StringDictionary(Of JsonSchemaProperty)()
            For Each prop In t.GetSerializableProperties
                Me.Properties.Add(prop.Name, New JsonSchemaProperty(prop))
            Next
        End If

    End Sub

    Public Property Title As String
    Public Property Description As String
    Public Property Properties As StringDictionary(Of JsonSchemaProperty)
    Public Function GetSchema() As String
        Return Me.JsonSerialize
    End Function
End Class

''' <remarks>Can be expanded to add more json schema syntax support.</remarks>
Public Class JsonSchemaProperty
    Property Description As String
    Property Type As String


    Sub New(prop As PropertyInfo)
        Me.Type = prop.PropertyType.Name.ToLower
        Me.Description = prop.GetDescription
    End Sub
End Class
