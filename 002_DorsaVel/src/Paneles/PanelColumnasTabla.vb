Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports ValmeZo.Language

Namespace Paneles
''' <summary>
''' The columns of a table model (the Columns of the DataContext, ICommonTableColumn items): name, data
''' type, nullable and identity.
''' </summary>
Public Class PanelColumnasTabla
    Inherits UserControl

    Public Sub New()
        Dim view As New GridView
        view.Columns.Add(New GridViewColumn With {.Header = Literals.Name, .DisplayMemberBinding = New Binding("Name")})
        view.Columns.Add(New GridViewColumn With {.Header = Literals.Type, .DisplayMemberBinding = New Binding("DataType")})
        view.Columns.Add(New GridViewColumn With {.Header = NameOf(Sydadex.Sql.ITableColumn.IsNullable), .DisplayMemberBinding = New Binding("IsNullable")})
        view.Columns.Add(New GridViewColumn With {.Header = NameOf(Sydadex.Sql.ITableColumn.IsIdentity), .DisplayMemberBinding = New Binding("IsIdentity")})
        Dim list As New ListView With {.View = view}
        list.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("Columns"))
        Content = list
    End Sub

End Class
End Namespace
