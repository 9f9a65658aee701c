Imports System.Xml
Imports System.Xml.Linq

''' <summary>
''' A script element whose code is written as it is, neither escaped nor wrapped.
''' </summary>
Public Class XScript
    Inherits XElement

    Public Sub New(code As String)
        MyBase.New("script")
        Add(New XRaw(If(code, String.Empty)))
    End Sub
End Class
