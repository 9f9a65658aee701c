Imports System.Reflection

Namespace Global.Sydadex.Sql
''' <summary>
''' A description, either given as text or read from a resource class (the shared String property
''' literalName of resourceType, e.g. GetType(Literals), "Spanish"), so that it follows the current
''' language. Code holds an optional short code (the ISO code of a language).
''' </summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False)>
Public Class DescriptionAttribute
    Inherits System.ComponentModel.DescriptionAttribute

    Public ReadOnly Property Code As String
    Public ReadOnly Property ResourceType As Type
    Public ReadOnly Property LiteralName As String

    Public Sub New(description As String)
        MyBase.New(description)
    End Sub

    Public Sub New(resourceType As Type, literalName As String)
        MyBase.New(literalName)
        Me.ResourceType = resourceType
        Me.LiteralName = literalName
    End Sub

    Public Sub New(code As String, resourceType As Type, literalName As String)
        Me.New(resourceType, literalName)
        Me.Code = code
    End Sub

    ''' <summary>
    ''' The literal is looked up on every read; a resource without that name gives the name itself.
    ''' </summary>
    Public Overrides ReadOnly Property Description As String
        Get
            If ResourceType Is Nothing Then Return MyBase.Description
            Dim prop As PropertyInfo = ResourceType.GetProperty(LiteralName, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            Dim text As String = Nothing
            If prop IsNot Nothing Then
                Try
                    text = TryCast(prop.GetValue(Nothing), String)
                Catch ex As Exception
                    text = Nothing
                End Try
            End If
            Return If(text, LiteralName)
        End Get
    End Property

End Class
End Namespace
