Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    Partial Public Module ExtensionesDeType

        ''' <summary>
        ''' The category the type is shown under (its Category attribute); Nothing without one.
        ''' </summary>
        <Extension>
        Public Function GetCategory(t As Type) As String
            Return GetAttribute(Of System.ComponentModel.CategoryAttribute)(t)?.Category
        End Function

    End Module
End Namespace
