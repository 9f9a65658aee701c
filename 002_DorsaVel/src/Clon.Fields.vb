Imports System.Reflection

Partial Public Class Clon
    ''' <summary>The object (usually a panel) whose properties and commands this clone exposes to bindings.</summary>
    Public ReadOnly Property Original As Object

    ''' <summary>The readable properties of Original, by name (Parent and indexers left out).</summary>
    Protected Friend ReadOnly TodasPropiedades As List(Of PropertyInfo)

    ''' <summary>A wrapper for each command property of Original, by name.</summary>
    Friend ReadOnly TodosComandos As List(Of ComandoClon)
End Class
