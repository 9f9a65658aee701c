' Base class for the column sets of the grids. Default columns are added only while the collection
' is being built. After that, every Add copies layout values onto the default column with the same
' Id and adds nothing. This lets saved columns change the defaults without adding columns or
' changing their order.
Imports System.Collections.ObjectModel

Public MustInherit Class GridColumnCollectionBase
    Inherits ObservableCollection(Of GridColumnInfo)

    Private IsInicializated As Boolean = False

    ''' <summary>
    ''' Shared by all subclasses, and supplies the cell templates that they look up by key.
    ''' </summary>
    Protected Shared ReadOnly Resources As New System.Windows.ResourceDictionary() With {.Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/ColumnGeneratorResources.xaml")}

    Sub New()
        AddDefaultColumns()
        IsInicializated = True
    End Sub

    Sub New(ByVal items As IEnumerable(Of GridColumnInfo))
        ' The defaults must exist first, so each saved item below finds its match.
        Me.New()
        items.ToList.ForEach(Sub(item) Me.Add(item))
    End Sub

    Protected MustOverride Sub AddDefaultColumns()

    Protected Overrides Sub InsertItem(index As Integer, item As GridColumnInfo)
        If IsInicializated Then
            ' A saved item whose Id matches no default is dropped; for example, a saved "Name"
            ' with Width 120 resizes the default Name column. SingleOrDefault throws if two
            ' defaults share an Id.
            Dim column = Me.SingleOrDefault(Function(it) it.Id = item.Id)
            If column IsNot Nothing Then
                column.CopyValuesFrom(item)
            End If
        Else
            MyBase.InsertItem(index, item)
        End If
    End Sub
End Class
