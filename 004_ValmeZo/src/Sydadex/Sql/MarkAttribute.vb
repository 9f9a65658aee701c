Namespace Global.Sydadex.Sql
''' <summary>
''' Tags a class with a value (a data provider, a generator language...) so that
''' ConcreteTypeWithMark finds the class that serves it.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Method, Inherited:=False)>
Public Class MarkAttribute
    Inherits Global.ValmeZo.MarkAttributeAttribute

    Public Sub New(mark As Object)
        MyBase.New(mark)
    End Sub

End Class
End Namespace
