Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql
''' <summary>
''' The old (Crono) names of the SDL serialization, kept for the code that still calls them: each
''' one is the Sydadex one.
''' </summary>
Public Module CronoConvert

    <Extension>
    Public Function CronoSerialize(obj As Object) As String
        Return ExtensionesDeObject_Sql.SydadexSerialize(obj)
    End Function

    <Extension>
    Public Function CronoDeserialize(Of T)(text As String, Optional baseDirectory As GenericPathString = Nothing) As T
        Return text.SydadexDeserialize(Of T)(baseDirectory)
    End Function

    <Extension>
    Public Function CronoDeserialize(Of T)(file As FileInfo) As T
        Return file.SydadexDeserialize(Of T)()
    End Function

    <Extension>
    Public Function CronoDeserializeList(Of T)(text As String) As IEnumerable(Of T)
        Return text.SydadexDeserializeList(Of T)()
    End Function

    ''' <summary>
    ''' As CronoDeserialize, read again only when the file has changed (the object is shared).
    ''' </summary>
    <Extension>
    Public Function CronoDeserializeFast(Of T)(file As FileInfo) As T
        Return CType(SdlSerializer.DeserializeFile(file, GetType(T), True), T)
    End Function

    <Extension>
    Public Function TryCronoDeserialize(Of T)(text As String) As T
        Return text.TrySydadexDeserialize(Of T)()
    End Function

    <Extension>
    Public Function TryCronoDeserialize(Of T)(file As FileInfo) As T
        Return file.TrySydadexDeserialize(Of T)()
    End Function

    <Extension>
    Public Sub CronoDeserializeInto(text As String, target As Object, Optional baseDirectory As GenericPathString = Nothing)
        text.SydadexDeserializeInto(target, baseDirectory)
    End Sub

    <Extension>
    Public Function CronoClone(Of T)(obj As T) As T
        Return obj.SydadexClone()
    End Function

    ''' <summary>
    ''' The T of a JSON text (JsonSydadexDeserialize).
    ''' </summary>
    <Extension>
    Public Function JsonCronoDeserialize(Of T)(json As String) As T
        Return Global.ValmeZo.ExtensionesDeString.JsonSydadexDeserialize(Of T)(json)
    End Function

    Public Function IsEqual(a As Object, b As Object) As Boolean
        Return SydadexConvert.IsEqual(a, b)
    End Function

    ''' <summary>
    ''' A constant expression of the value (an expression stays as it is).
    ''' </summary>
    Public Function CreateExpression(value As Object) As IExpression
        Return ExtensionesDeIExpression.AsExpression(value)
    End Function

End Module
End Namespace
