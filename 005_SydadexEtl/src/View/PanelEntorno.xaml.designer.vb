Option Strict On
Option Explicit On


Namespace View
Partial Public Class PanelEntorno
    
    '''<summary>
    '''RibbonTabInicio control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents RibbonTabInicio As Global.DevExpress.Xpf.Ribbon.RibbonPage
    
    '''<summary>
    '''DataGridVariables control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents DataGridVariables As Global.DorsaVel.Controls.GridReplacements
End Class
End Namespace
