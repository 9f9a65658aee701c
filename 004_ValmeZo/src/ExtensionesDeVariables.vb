' Helpers for SQL parameters: a key with its leading '@' removed, and a merge of two replacement
' lists.
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Module ExtensionesDeVariables
   <Extension>
   Public Function ParamKey(param As ISqlVariable) As String
      ' TrimStart removes every leading '@', so "@@x" gives "x".
      Return param.Name.TrimStart("@")
   End Function

   <Extension>
   Public Iterator Function Combine(principales As IEnumerable(Of Replacement), secundarias As IEnumerable(Of Replacement)) As IEnumerable(Of Replacement)
      Dim visto As New StringList
      For Each parametros In {principales, secundarias}
         If parametros IsNot Nothing Then
            For Each v In parametros.SkipNulls
               ' The first occurrence of a Key wins, so principales override secundarias:
               ' principales {a} with secundarias {a, b} yields principales' a, then b.
               If Not visto.Contains(v.Key) Then
                  visto.Add(v.Key)
                  Yield v
               End If
            Next
         End If
      Next
   End Function
End Module
