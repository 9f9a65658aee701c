Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql
''' <summary>
''' The SDL serialization of any object (see SdlSerializer for the text format). Other object
''' extensions of Sydadex.Sql join this module as further Partial parts.
''' </summary>
Partial Public Module ExtensionesDeObject_Sql

    ''' <summary>
    ''' The SDL text of the object; for a scalar, its literal ('text', 12.5, TRUE, NULL...).
    ''' </summary>
    <Extension>
    Public Function SydadexSerialize(obj As Object) As String
        Return SdlSerializer.Serialize(obj, If(obj?.GetType, GetType(Object)))
    End Function

    ''' <summary>
    ''' The SDL text of the object, to be read back as a T.
    ''' </summary>
    <Extension>
    Public Function SydadexSerialize(Of T)(obj As Object) As String
        Return SdlSerializer.Serialize(obj, GetType(T))
    End Function

    ''' <summary>
    ''' As SydadexSerialize, or Nothing when the object cannot be written.
    ''' </summary>
    <Extension>
    Public Function TrySydadexSerialize(obj As Object) As String
        Try
            Return SydadexSerialize(obj)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The T the SDL text describes; relative paths are taken from baseDirectory. A text that does
    ''' not describe a T throws SyntaxErrorException.
    ''' </summary>
    <Extension>
    Public Function SydadexDeserialize(Of T)(text As String, Optional baseDirectory As GenericPathString = Nothing) As T
        Return CType(SdlSerializer.Deserialize(text, GetType(T), baseDirectory), T)
    End Function

    ''' <summary>
    ''' The value of a literal or the object of a keyword, whatever its type.
    ''' </summary>
    <Extension>
    Public Function SydadexDeserialize(text As String) As Object
        Return SdlSerializer.Deserialize(text, GetType(Object))
    End Function

    ''' <summary>
    ''' The items of an SDL list, (a, b, ...).
    ''' </summary>
    <Extension>
    Public Function SydadexDeserializeList(Of T)(text As String) As IEnumerable(Of T)
        Return text.SydadexDeserialize(Of List(Of T))()
    End Function

    ''' <summary>
    ''' The T of the file's text, relative paths taken from the file's directory.
    ''' </summary>
    <Extension>
    Public Function SydadexDeserialize(Of T)(file As FileInfo) As T
        Return CType(SdlSerializer.DeserializeFile(file, GetType(T), False), T)
    End Function

    ''' <summary>
    ''' As SydadexDeserialize, or Nothing when the text is missing or is not a T.
    ''' </summary>
    <Extension>
    Public Function TrySydadexDeserialize(Of T)(text As String) As T
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        Try
            Return text.SydadexDeserialize(Of T)()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The object of type t the SDL text describes, or Nothing when the text is missing or is not
    ''' one.
    ''' </summary>
    <Extension>
    Public Function TrySydadexDeserializeOf(text As String, t As Type) As Object
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        Try
            Return SdlSerializer.Deserialize(text, t)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    <Extension>
    Public Function TrySydadexDeserialize(Of T)(file As FileInfo) As T
        If file Is Nothing Then Return Nothing
        Try
            Return file.SydadexDeserialize(Of T)()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' As TrySydadexDeserialize, but the object is read again only when the file has changed, and
    ''' is shared by the callers (who must not change it).
    ''' </summary>
    <Extension>
    Public Function TrySydadexDeserializeFast(Of T)(file As FileInfo) As T
        If file Is Nothing Then Return Nothing
        Try
            Return CType(SdlSerializer.DeserializeFile(file, GetType(T), True), T)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the properties the text gives on an existing object.
    ''' </summary>
    <Extension>
    Public Sub SydadexDeserializeInto(text As String, target As Object, Optional baseDirectory As GenericPathString = Nothing)
        SdlSerializer.DeserializeInto(text, target, baseDirectory)
    End Sub

    ''' <summary>
    ''' A copy made by writing the object and reading it back.
    ''' </summary>
    <Extension>
    Public Function SydadexClone(Of T)(obj As T) As T
        Return CType(CloneOf(obj), T)
    End Function

    ''' <summary>
    ''' A copy, as a T (Me.SydadexClone(Of T)()).
    ''' </summary>
    <Extension>
    Public Function SydadexClone(Of T)(obj As Object) As T
        Return CType(CloneOf(obj), T)
    End Function

    Private Function CloneOf(obj As Object) As Object
        If obj Is Nothing Then Return Nothing
        Dim runtimeType As Type = obj.GetType
        Return SdlSerializer.Deserialize(SdlSerializer.Serialize(obj, runtimeType), runtimeType)
    End Function

    ''' <summary>
    ''' Writes the SDL text of the item, as a T, to the file (its directory created if missing).
    ''' </summary>
    <Extension>
    Public Sub SaveObject(Of T)(file As FileInfo, item As T)
        Dim text As String = SdlSerializer.Serialize(item, GetType(T))
        If file.Directory IsNot Nothing AndAlso Not file.Directory.Exists Then file.Directory.Create()
        IO.File.WriteAllText(file.FullName, text, New Text.UTF8Encoding(True))
        file.Refresh()
    End Sub

    ''' <summary>
    ''' Equal values: Nothing and DBNull alike, else Equals, else the same SDL text.
    ''' </summary>
    <Extension>
    Public Function IsEqual(a As Object, b As Object) As Boolean
        Return SydadexConvert.IsEqual(a, b)
    End Function

    ''' <summary>
    ''' The value of one property of the object an SDL text describes, without reading the rest.
    ''' </summary>
    <Extension>
    Public Function ReadProperty(Of T)(text As String, propertyName As String, Optional baseDirectory As GenericPathString = Nothing) As T
        Return CType(SdlSerializer.ReadProperty(text, propertyName, GetType(T), baseDirectory), T)
    End Function

    ''' <summary>
    ''' As ReadProperty, or Nothing when the text cannot be read.
    ''' </summary>
    <Extension>
    Public Function TryReadProperty(Of T)(text As String, propertyName As String, Optional baseDirectory As GenericPathString = Nothing) As T
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        Try
            Return text.ReadProperty(Of T)(propertyName, baseDirectory)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' For a property marked SerializeAsString, the text its value is written as (the full path of
    ''' a file or directory, else ToString); any other value as it is.
    ''' </summary>
    <Extension>
    Public Function ConvertValueForSerializeAsString(pi As Reflection.PropertyInfo, value As Object) As Object
        If value Is Nothing OrElse Not pi.IsDefined(GetType(SerializeAsStringAttribute), True) Then Return value
        If TypeOf value Is FileSystemInfo Then Return DirectCast(value, FileSystemInfo).FullName
        Return value.ToString
    End Function

    ''' <summary>
    ''' Whether the value of the property is written (see SdlSerializer.MustSerializeValue).
    ''' </summary>
    <Extension>
    Public Function MustSerializeValue(pi As Reflection.PropertyInfo, value As Object) As Boolean
        Return SdlSerializer.MustSerializeValue(pi, value)
    End Function

End Module
End Namespace
