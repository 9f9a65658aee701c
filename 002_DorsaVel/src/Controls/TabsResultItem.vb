' Identifies result tabs by name, with three fixed instances and custom ones derived from a data
' object. As a Structure it compares equal field by field, that is by Name. IsCustom relies on
' this to tell the fixed entries from custom ones.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Native
Imports ValmeZo

Namespace Controls

    Public Structure TabsResultItem
        Public Shared ReadOnly SQL As TabsResultItem = New TabsResultItem("SQL")
        Public Shared ReadOnly Result As TabsResultItem = New TabsResultItem("Resut")
        Public Shared ReadOnly Messages As TabsResultItem = New TabsResultItem("Messages")

        Private Sub New(tabName As String)
            _Name = tabName
        End Sub

        Public Shared Function CreateFromData(data As Object) As TabsResultItem
            ' A hash code of 42 gives "Custom_42", and Nothing gives "Custom_". Objects with equal
            ' hash codes therefore yield equal items.
            Return New TabsResultItem(NoTranslate($"Custom_{data?.GetHashCode().ToString()}"))
        End Function

        Private _Name As String

        Public Function IsCustom() As Boolean
            Return Not New TabsResultItem() {SQL, Result, Messages}.Contains(Me)
        End Function

        Public ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property
    End Structure

End Namespace
