Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Reflection
Imports ValmeZo

''' <summary>
''' Sets a property (or field) of a report component, chosen by an expression such as
''' Function(band) band.DataMember, by reflection.
''' </summary>
Public Class PrintableReportSetValueService
    Implements IPrintableReportSetValueService

    Public Sub SetValue(Of T As {Class, IComponent})(component As T, exp As Expression(Of Func(Of T, Object)), value As Object) Implements IPrintableReportSetValueService.SetValue
        Dim body = exp.Body
        ' A value-typed member comes wrapped in a conversion to Object.
        If TypeOf body Is UnaryExpression Then body = DirectCast(body, UnaryExpression).Operand
        Dim member = TryCast(body, MemberExpression)?.Member
        If member Is Nothing Then Throw New ArgumentException($"Not a member access: {exp}", NameOf(exp))
        If TypeOf member Is PropertyInfo Then
            Dim p = DirectCast(member, PropertyInfo)
            p.SetValue(component, ConvertTo(value, p.PropertyType))
        Else
            Dim f = DirectCast(member, FieldInfo)
            f.SetValue(component, ConvertTo(value, f.FieldType))
        End If
    End Sub

    Private Shared Function ConvertTo(value As Object, type As Type) As Object
        If value Is Nothing OrElse type.IsInstanceOfType(value) Then Return value
        Dim target = If(Nullable.GetUnderlyingType(type), type)
        Return Convert.ChangeType(value, target, Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
