''' <summary>
''' NextPanels is 0, so it is the value of an unset field.
''' </summary>
Public Enum PanelFilterMode

    NextPanels 'Pagina actual i següents

    AllPanels 'Totes les actius

    OwnerPanel 'només al panel owner

    SpecificPanels 'A una llista especifica de panels

    ''' <summary>
    ''' Name of NextPanels as the filters of the panels read it: the owner panel and the panels
    ''' after it.
    ''' </summary>
    PreviousAndOwnerPanels = NextPanels

    ''' <summary>
    ''' The names the desktop filter commands use: Global is every panel, GlobalBelow the owner
    ''' panel and the ones after it, Panel only the owner panel, PanelExcluded the panels listed
    ''' in PanelsFiltered.
    ''' </summary>
    [Global] = AllPanels
    GlobalBelow = NextPanels
    Panel = OwnerPanel
    PanelExcluded = SpecificPanels

End Enum
