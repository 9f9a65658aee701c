Imports Crono.Sql

Public Module ExtensionesDeVersion
   ''' <summary>
   ''' Versiones descriptivas, tipicamente de la forma X.Y[.Z] para Release-Candidate, etc.,  o X.Y.Z.Z para Desarrollo 
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function DisplayString(version As Version) As String
      If version Is Nothing Then
         Return "?"
      ElseIf version.Revision > 0 Then
            Return version.ToString(4)
      ElseIf version.Build > 0 Then
            Return version.ToString(3)
      Else
            Return version.ToString(2)
      End If
   End Function

   ''' <summary>
   ''' Versiones completas, tipicamente "de producción" o "LTS" de la forma X.Y.Z
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function Version3(version As Version) As String
      Return version.ToString.Split(".").Concat({"0", "0"}).Take(3).ToList.Join(".")
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function IsDevelopment(version As Version) As Boolean
      Return version.Major = 0
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function IsNewerThan(lastVersion As Version, currentVersion As Version) As Boolean
      ' A missing version on either side never counts as newer.
      Return If(lastVersion Is Nothing Or currentVersion Is Nothing, False, IsGreaterThan(lastVersion, currentVersion))
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function IsGreaterThan(v1 As Version, v2 As Version) As Boolean
      Return v1.CompareTo(v2) > 0 AndAlso (Not IsEqualVersion(v1, v2))
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function IsOlderThan(v1 As Version, v2 As Version) As Boolean
      Return v1.CompareTo(v2) < 0 AndAlso (Not IsEqualVersion(v1, v2))
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function IsEqualVersion(v1 As Version, v2 As Version) As Boolean
      ' Two Nothing values are equal and a single Nothing is not; otherwise the display strings
      ' decide.
      Return If(v1 Is Nothing And v2 Is Nothing, True, If(v1 Is Nothing Or v2 Is Nothing, False, DisplayString(v1) = DisplayString(v2)))
   End Function

   <Runtime.CompilerServices.Extension()>
   Public Function IsNotEqualVersion(v1 As Version, v2 As Version) As Boolean
      Return Not IsEqualVersion(v1, v2)
   End Function
End Module
