' Edits a DirectoryInfo property through a folder picker, started from double-click or the Edit
' command, and shows the folder's full path.
Imports System.Reflection
Imports System.Windows
Imports ValmeZo
Imports DorsaVel.Controls

Namespace Controls
    Public Class DirectoryPropertyEditor
        Inherits PropertyEditor(Of IO.DirectoryInfo)

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        Public Overrides Function ShowEditor(t As Type) As Object
            Dim folder As IO.DirectoryInfo
            ' The picker opens at the current folder. It is owned by the window containing the
            ' last non-null window of the current application.
            folder = SelectFolderDialog.SelectFolder(New SelectFolderDialogOptions With {.Title = Common.Language.Literals.SelectADirectory, .InitialDirectory = Value, .CallingWindow = Window.GetWindow(CronoApplication.Current?.Windows.LastNotNull())})
            ' Cancelling returns the current value, so the property is left as it was rather than
            ' cleared.
            If folder Is Nothing Then
                Return Value
            Else
                Return folder
            End If
        End Function

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {EditCommand, ClearCommand}
        End Function

        Public Overrides Sub OnDoubleClick()
            EditValue()
        End Sub

        Public Overrides Function DisplayText() As String
            Return Value?.FullName
        End Function
    End Class
End Namespace
