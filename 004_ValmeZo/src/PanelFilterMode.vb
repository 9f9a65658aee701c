''' <summary>
''' NextPanels is 0, so it is the value of an unset field.
''' </summary>
Public Enum PanelFilterMode

    NextPanels 'Pagina actual i següents

    AllPanels 'Totes les actius

    OwnerPanel 'només al panel owner

    SpecificPanels 'A una llista especifica de panels



End Enum
