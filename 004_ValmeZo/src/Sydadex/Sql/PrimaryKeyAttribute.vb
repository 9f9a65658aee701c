Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' On a property, marks it as part of the primary key. On a class, names the key columns and how
    ''' the key is shown.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Class Or AttributeTargets.Interface)>
    Public Class PrimaryKeyAttribute
        Inherits Attribute

        Public Sub New(ParamArray columns As String())
            Me.Columns = columns
        End Sub

        Public ReadOnly Property Columns As String()

        Public Property DisplayName As String

    End Class

End Namespace
