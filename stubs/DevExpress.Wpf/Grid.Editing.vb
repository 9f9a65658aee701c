' Stand-in for DevExpress.Xpf.Grid and DevExpress.Xpf.Editors (DevExpress WPF Data Grid and Editors): the members the DorsaVel report grids call besides those of Grid.vb.
Imports System.Collections.Specialized

Namespace DevExpress.Xpf.Editors

  ''' <summary>The base of the editors: an edit value, with a change event.</summary>
  Public Class BaseEdit
    Inherits Control
    Public Shared ReadOnly EditValueProperty As DependencyProperty = DependencyProperty.Register("EditValue", GetType(Object), GetType(BaseEdit), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) DirectCast(d, BaseEdit).OnEditValueChanged(e.OldValue, e.NewValue)))
    Public Property EditValue As Object
      Get
        Return GetValue(EditValueProperty)
      End Get
      Set(value As Object)
        SetValue(EditValueProperty, value)
      End Set
    End Property
    Public Event EditValueChanged As EditValueChangedEventHandler
    Protected Overridable Sub OnEditValueChanged(oldValue As Object, newValue As Object)
      RaiseEvent EditValueChanged(Me, New EditValueChangedEventArgs(oldValue, newValue))
    End Sub
  End Class

End Namespace

Namespace DevExpress.Xpf.Grid

  Partial Public Class ColumnBase
    ''' <summary>The view that shows this column (the view of its grid).</summary>
    Public ReadOnly Property Owner As DataViewBase
      Get
        Return View
      End Get
    End Property
  End Class

  Partial Public Class DataViewBase
    ''' <summary>The visible columns of the grid in their visible order.</summary>
    Public ReadOnly Property VisibleColumns As IList(Of ColumnBase)
      Get
        If DataControl Is Nothing Then Return New List(Of ColumnBase)
        Return DataControl.ColumnsCore.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
      End Get
    End Property

    ''' <summary>Writes the rows as tab separated text with a header line (UTF-8), leaving the stream at its start to be read.</summary>
    Public Sub ExportToText(stream As IO.Stream)
      Dim bytes = Text.Encoding.UTF8.GetBytes(ToDelimitedText(Enumerable.Range(0, If(DataControl?.VisibleRowCount, 0)), vbTab, True))
      stream.Write(bytes, 0, bytes.Length)
      If stream.CanSeek Then stream.Position = 0
    End Sub
  End Class

  Partial Public Class DataControlBase
    ''' <summary>The column of the focused cell.</summary>
    Public Property CurrentColumn As ColumnBase
  End Class

  Partial Public Class DataViewBase
    ''' <summary>The editor of the focused cell while it is edited (ShowEditor opens it, HideEditor closes it), else Nothing.</summary>
    Public ReadOnly Property ActiveEditor As DevExpress.Xpf.Editors.BaseEdit
      Get
        Return _ActiveEditor
      End Get
    End Property
    Private _ActiveEditor As DevExpress.Xpf.Editors.BaseEdit

    ''' <summary>Opens the editor of the focused cell (focused row, current column): its EditValue is the cell value, and a new EditValue is written to the cell.</summary>
    Public Sub ShowEditor()
      Dim dc = DataControl
      If dc Is Nothing OrElse dc.CurrentColumn Is Nothing OrElse FocusedRowHandle = DataControlBase.InvalidRowHandle Then Return
      If _ActiveEditor IsNot Nothing Then Return
      Dim rowHandle = FocusedRowHandle
      Dim column = dc.CurrentColumn
      Dim editor As New DevExpress.Xpf.Editors.BaseEdit With {.EditValue = dc.GetCellValue(rowHandle, column)}
      AddHandler editor.EditValueChanged, Sub(s, e) dc.SetCellValue(rowHandle, column, e.NewValue)
      _ActiveEditor = editor
    End Sub

  End Class

  Partial Public Class GridSummaryItemCollection
    Private UpdateLevel As Integer
    Private ChangedWhileUpdating As Boolean

    ''' <summary>Holds back the change notifications until the matching EndUpdate.</summary>
    Public Sub BeginUpdate()
      UpdateLevel += 1
    End Sub

    ''' <summary>Ends a BeginUpdate; the last one raises one Reset for all the changes made meanwhile.</summary>
    Public Sub EndUpdate()
      If UpdateLevel = 0 Then Return
      UpdateLevel -= 1
      If UpdateLevel = 0 AndAlso ChangedWhileUpdating Then
        ChangedWhileUpdating = False
        MyBase.OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
      End If
    End Sub

    Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
      If UpdateLevel > 0 Then
        ChangedWhileUpdating = True
      Else
        MyBase.OnCollectionChanged(e)
      End If
    End Sub
  End Class

End Namespace
