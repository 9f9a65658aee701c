' Sets or clears the titles on the X and Y axes of a DevExpress 2D XY diagram.
Imports Crono.Sql
Imports DevExpress.Xpf.Charts

Public Module ExtensionesDeChartControl

   <Runtime.CompilerServices.Extension()>
   Public Sub SetAxisXTitle(diagram As XYDiagram2D, title As String)
      SetAxisTitle(diagram.ActualAxisX, title)
   End Sub

   <Runtime.CompilerServices.Extension()>
   Public Sub SetAxisYTitle(diagram As XYDiagram2D, title As String)
      SetAxisTitle(diagram.ActualAxisY, title)
   End Sub

   <Runtime.CompilerServices.Extension()>
   Public Sub SetAxisTitle(axis As Axis2D, title As String)
      Dim value As AxisTitle = Nothing
      ' When IsNotNullOrEmpty fails, Nothing is assigned, which removes any existing axis title
      ' instead of showing an empty one.
      If title.IsNotNullOrEmpty Then
         value = New AxisTitle
         value.Content = title
      End If
      axis.Title = value
   End Sub

End Module
