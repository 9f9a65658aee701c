' Holds a resource path with trailing whitespace removed, and converts implicitly to and from
' String so either can be passed.
Imports System.IO
Imports System.Windows

Public Class ResourcePathString
    Dim Path As String

    Public Sub New(path As String)
        Me.Path = path?.TrimEnd
    End Sub

    Public Overloads Shared Widening Operator CType(p1 As ResourcePathString) As String
        Return p1.Path
    End Operator
    Public Overloads Shared Widening Operator CType(p1 As String) As ResourcePathString
        Return New ResourcePathString(p1)
    End Operator

    Public Overrides Function ToString() As String
        Return Path
    End Function

    ''' <summary>
    ''' Builds a new Uri on each read; the path must be absolute or the Uri constructor throws.
    ''' </summary>
    ReadOnly Property Uri As Uri
        Get
            Return New Uri(Path)
        End Get
    End Property

End Class
