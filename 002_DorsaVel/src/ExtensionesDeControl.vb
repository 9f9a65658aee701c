' Adds a generic extension that looks up a named element in a control's template and casts it to
' T.
Imports System.Windows.Controls

Public Module ExtensionesDeControl

    <System.Runtime.CompilerServices.Extension()>
    Public Function FindTemplateElement(Of T)(ByVal control As Control, ByVal elementName As String) As T
        Return CType(control.Template.FindName(elementName, control), T)
    End Function

End Module
