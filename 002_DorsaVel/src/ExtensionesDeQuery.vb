Imports ValmeZo
Imports Crono.Sql
Imports Crono.Sql.ExtensionesDeBusinessItem

Public Module ExtensionesDeQuery

  ''' <summary> Al recibir archivos, este método acomoda las cosas en su lugar. </summary>
  <System.Runtime.CompilerServices.Extension()>
  Public Sub ReceiveBusinessItem(query As Query, bi As ICommonBusinessItem)
    ' Folders are ignored. Filter items become predicates and all others become columns.
    If bi.EsCarpeta = False Then
      If bi.EsFiltro = True Then
        query.Predicates.Predicados.AddPredicate(bi)
      Else
        query.Columns.AddColumna(bi)
      End If
    End If
  End Sub

End Module
