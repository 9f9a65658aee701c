Option Strict On
Option Explicit On


Namespace View
Partial Public Class PanelDataModelDiagram
    
    '''<summary>
    '''Ribbon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Ribbon As Global.DevExpress.Xpf.Ribbon.RibbonControl
    
    '''<summary>
    '''DiagramControl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents DiagramControl As Global.Sydadex.Etl.View.DataModelDiagramControl
End Class
End Namespace
