Option Strict On
Option Explicit On


Namespace View
Partial Public Class PanelBulkSourcesManager
    
    '''<summary>
    '''ListViewSources control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ListViewSources As Global.Sydadex.Etl.View.ListViewSources
End Class
End Namespace
