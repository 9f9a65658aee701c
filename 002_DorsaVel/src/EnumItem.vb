' Wraps an enum value for display in lists. Each item keeps the value, a text from a
' description-style attribute on the enum member (or else the member name), and optional 32- and
' 16-pixel images from an ImageAttribute. The shared GetValues overloads build one item for every
' member of an enum type, with Sql.DescriptionAttribute as the default attribute type.
Imports System.Net.Mime.MediaTypeNames
Imports System.Windows.Media
Imports ValmeZo

Public Class EnumItem(Of T)
    Public Property Value As T
    Public Property Display As String
    Public Property Image32 As ImageSource
    Public Property Image16 As ImageSource

    Public Sub New(value As T, attType As Type)
        Me.Value = value
        Me.Display = value.ToString()
        ' Looks the member up by its name. Single throws when the value has no single named
        ' member, such as a combined flags value or a number with no name.
        Dim mi = value.GetType().GetMember(value.ToString()).Single
        Dim descrAttr = mi.GetCustomAttributes(attType, False).SingleOrDefault
        Dim img = CType(mi.GetCustomAttributes(GetType(ImageAttribute), False).SingleOrDefault, ImageAttribute)

        If descrAttr IsNot Nothing Then
            ' Description is read late bound, so attType must expose a Description member.
            Me.Display = descrAttr.Description
        End If

        If img IsNot Nothing Then
            Me.Image32 = img.GetBitmapImage32()
            Me.Image16 = img.GetBitmapImage16()
        End If
    End Sub

    Public Sub New(value As T)
        Me.New(value, GetType(Sql.DescriptionAttribute))
    End Sub

    Public Sub New(value As T, descripcion As String)
        Me.Value = value
        Me.Display = descripcion
    End Sub

    Public Shared Function GetValues(attType As Type) As IEnumerable(Of EnumItem(Of T))
        Return GetValues(attType, GetType(T))
    End Function

    Public Shared Function GetValues(attType As Type, enumType As Type) As IEnumerable(Of EnumItem(Of T))
        ' ToList builds every item at once, so all attributes and images are read here.
        Return [Enum].GetValues(enumType).Cast(Of Object).Select(Function(value) New EnumItem(Of T)(value, attType)).ToList()
    End Function

    Public Shared Function GetValues() As IEnumerable(Of EnumItem(Of T))
        Return GetValues(GetType(Sql.DescriptionAttribute))
    End Function

End Class
