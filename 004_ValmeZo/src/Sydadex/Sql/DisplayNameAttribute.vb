Namespace Global.Sydadex.Sql
''' <summary>
''' Keeps the given text unchanged in System.ComponentModel.DisplayNameAttribute. It can be placed
''' on classes, properties, methods and events.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Property Or AttributeTargets.Method Or AttributeTargets.Event)>
Public Class DisplayNameAttribute
    Inherits System.ComponentModel.DisplayNameAttribute

    Public Sub New(displayName As String)
        MyBase.New(displayName)
    End Sub

End Class
End Namespace
