' Chooses the 16x16 icon for a business item and opens its documentation panel. The icon checks
' run in priority order: folder, then filter, then indicator, then the nature name. The first
' branch that matches returns.
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql

Public Module ExtensionesDeBusinessItem

#Region " Objeto visual "

   ''' <summary>
   ''' Extensión que devuelve el icono asociado a un elemento
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function Icono(obj As ICommonBusinessItem) As Media.Imaging.BitmapImage
      Dim nature = obj.ObjectNature
      ' A folder uses its nature's own Image16 only when the nature name contains "Folder"; any
      ' other folder gets the generic folder image.
      If obj.EsCarpeta Then
         If obj.ObjectNature.ToString.Contains("Folder") Then
            Return obj.ObjectNature.Image16
         End If
         Return Recursos.BitmapImage("/Resources/img/16x16/folder.png")
      End If
      If obj.EsFiltro Then
         Return Recursos.BitmapImage("/Resources/img/16x16/funnel.png")
      End If
      ' Indicators are mapped by nature. For example, a DateItem indicator gets indicator_date,
      ' and any nature not listed falls through to the red bullet.
      If obj.EsIndicador Then
         Select Case nature
            Case ObjectNature.NumericItem
               Return Recursos.BitmapImage("/Resources/img/16x16/indicator_number.png")
            Case ObjectNature.DateItem
               Return Recursos.BitmapImage("/Resources/img/16x16/indicator_date.png")
            Case ObjectNature.InfoItem
               Return Recursos.BitmapImage("/Resources/img/16x16/indicator_information.png")
            Case ObjectNature.SecondaryItem
               Return Recursos.BitmapImage("/Resources/img/16x16/bullet_ball_red_opacity.png")
            Case ObjectNature.ObsoleteItem
               Return Recursos.BitmapImage("/Resources/img/16x16/forbidden.png")
            Case Else
               Return Recursos.BitmapImage("/Resources/img/16x16/bullet_ball_red.png")
         End Select
      End If
      ' Reached only by items that are not folders, filters or indicators. Natures whose name
      ' contains "Item" supply their own Image16, and all others get the blue bullet.
      If nature.ToString.Contains("Item") Then
         Return obj.ObjectNature.Image16
      Else
         Return Recursos.BitmapImage("/Resources/img/16x16/bullet_ball_blue.png")
      End If
   End Function

#End Region

#Region " Documentation "

   <Runtime.CompilerServices.Extension()>
   Public Function EditDocumentation(obj As ICommonBusinessItem) As Boolean
      ' The panel opens only when the item's catalog has documentation configured; otherwise the
      ' user is warned and False is returned.
      If obj.CommonCatalog.IsDocumentationConfigured Then
         Return Paneles.PanelDocumentation.Show(obj)
      Else
         UserInteraction.BoxWarning(Language.Literals.DocumentationNotConfiguredOnThisCatalog)
         Return False
      End If
   End Function

#End Region

End Module
