' Sets a value on the member of a component selected by a lambda such as Function(x) x.Text, where
' T must be a class that implements IComponent.
Imports System.Linq.Expressions
Imports System.ComponentModel

Public Interface IPrintableReportSetValueService
    Sub SetValue(Of T As {Class, IComponent})(component As T, exp As Expression(Of Func(Of T, Object)), value As Object)
End Interface
