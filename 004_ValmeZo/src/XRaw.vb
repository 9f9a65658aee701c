' Text node written raw, without escaping, so its value must already be valid markup.
Imports System.Xml
Imports System.Xml.Linq

Public Class XRaw
    Inherits XText
    Public Sub New(ByVal value As String)
        MyBase.New(value)
    End Sub
    Public Overrides Sub WriteTo(writer As XmlWriter)
        writer.WriteRaw(Value)
    End Sub
End Class
