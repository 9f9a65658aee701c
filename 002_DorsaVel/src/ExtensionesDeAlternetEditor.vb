Imports Alternet.Editor.Wpf

''' <summary>
''' Converts a 1-based line number to a 0-based row, then places the caret at that row, selects the
''' line and moves the view there.
''' </summary>
Public Module ExtensionesDeAlternetEditor

#Region " Navegación por document "

   ''' <summary>
   ''' Combina
   ''' <see cref="TextEditor.MoveToLine(Integer)">MoveToLine</see>
   ''' con
   ''' <see cref="Alternet.Common.TextSelection.SelectLine()">SelectLine</see>
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Sub GoToLine(editor As TextEditor, num As Integer)
      editor.Position = New System.Drawing.Point(0, num - 1)
      editor.Selection.SelectLine()
      editor.MoveToLine(num - 1, 2)
   End Sub

#End Region

End Module
