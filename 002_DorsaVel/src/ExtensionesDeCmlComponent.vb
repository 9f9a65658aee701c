' Picks a 16x16 icon for a CML component: a flash for a component named action, otherwise one of
' two images depending on whether it is terminal.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports ValmeZo
Imports Crono.Sql

Public Module ExtensionesDeCmlComponent

   ''' <summary>
   ''' Extension que devuelve el icono óptimo para un
   ''' componente del CML
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function Icon(component As CmlComponent) As Media.Imaging.BitmapImage
      ' The name check runs first, so an action component gets the flash icon even when it is
      ' terminal.
      If component.Name.EsEquivalente("action") Then
         Return Recursos.BitmapImage("/Resources/img/16x16/flash.png")
      End If
      If component.IsTerminal Then
         Return Recursos.BitmapImage("/Resources/img/16x16/component.png")
      Else
         Return Recursos.BitmapImage("/Resources/img/16x16/component_green.png")
      End If
   End Function

End Module
