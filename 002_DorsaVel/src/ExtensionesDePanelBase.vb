' Adds ShowDialog to PanelBase, returning VentanaBase.MostrarVentana's result.
Imports ValmeZo
Imports DorsaVel.Paneles

Public Module ExtensionesDePanelBase

  <System.Runtime.CompilerServices.Extension()>
  Public Function ShowDialog(p As PanelBase) As Boolean
    Return VentanaBase.MostrarVentana(p)
  End Function

End Module
