''' <summary>
''' Marks a statement class with the instruction types it stands for; Contains checks whether a
''' given type is among them.
''' </summary>
Public Class TipoCreateAttribute
    Inherits Attribute

    Private Property Tipos As IEnumerable(Of Sql.InstructionType)

    Public Sub New(tipo As Sql.InstructionType)
        Me.Tipos = {tipo}
    End Sub

    Public Sub New(ParamArray tipos As Sql.InstructionType())
        Me.Tipos = tipos
    End Sub

    Public Function Contains(t As Sql.InstructionType) As Boolean
        Return Me.Tipos.Contains(t)
    End Function
End Class
