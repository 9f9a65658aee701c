' Lists named data sources, using the generated template and an item template from the
' DataSourceStyles dictionary. New and edited entries both come from PanelDataSource.Select with
' IsNamedDataSource set, and the base class adds or swaps in whatever that call returns.
Imports ValmeZo
Imports DorsaVel.Paneles
Imports Crono.Sql
Imports System.Windows

Namespace Controls
Public Class ListViewDataSources
    Inherits ListViewBase(Of IDataSource)

    ''' ----------------------------------------------------------------------------------------------------
    Shared Sub New()
        OverrideTemplate(GetType(ListViewDataSources))
        ' The dictionary is loaded once, when the type is first used, and only its
        ' NamedDataSourceItemTemplate entry becomes the default ItemTemplate.
        Dim resourcesDictionaries As New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/DataSourceStyles.xaml", UriKind.Absolute)
        }

        ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewDataSources), _
            New FrameworkPropertyMetadata(resourcesDictionaries("NamedDataSourceItemTemplate")))
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return ValmeZo.Language.Literals.ConnectionsColon
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public Sub New()
        NewItemCommand.Name = ValmeZo.Language.Literals.NewConnection
        EditCommand.Name = ValmeZo.Language.Literals.EditConnection
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Protected Overrides Function CreateNewItem() As IDataSource
        Return PanelDataSource.Select(New PanelDataSourceOptions With {
            .IsNamedDataSource = True
        })
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Protected Overrides Function EditItem(item As IDataSource) As IDataSource
        ' DefaultValue hands the current item to the dialog. A returned source that differs from
        ' it is put in the same list position by base Edit.
        Return PanelDataSource.Select(New PanelDataSourceOptions With {
            .DefaultValue = item,
            .IsNamedDataSource = True
        })
    End Function

End Class
End Namespace
