' Stand-in for DevExpress.Xpf.Grid (DevExpress WPF Data Grid): the template that turns each item of ColumnsSource into a column.

Namespace DevExpress.Xpf.Grid

  Partial Public Class DataControlBase
    Public Shared ReadOnly ColumnGeneratorTemplateProperty As DependencyProperty = DependencyProperty.Register("ColumnGeneratorTemplate", GetType(DataTemplate), GetType(DataControlBase))

    ''' <summary>The template (a ContentControl holding a column) each item of ColumnsSource becomes a column through, the item as its DataContext.</summary>
    Public Property ColumnGeneratorTemplate As DataTemplate
      Get
        Return GetValue(ColumnGeneratorTemplateProperty)
      End Get
      Set(value As DataTemplate)
        SetValue(ColumnGeneratorTemplateProperty, value)
      End Set
    End Property
  End Class

End Namespace
