''' <summary>
''' Reports whether a copy type includes an image, which is true only for All and Image.
''' </summary>
Public Module ExtensionesDeCopyTypes

   <Runtime.CompilerServices.Extension()>
   Public Function IncludeImage(copyType As CopyTypes) As Boolean
      Return copyType = CopyTypes.All OrElse copyType = CopyTypes.Image
   End Function

End Module
