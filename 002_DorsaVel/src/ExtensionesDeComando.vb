Imports Crono.Sql

Public Module ExtensionesDeComando

   <Runtime.CompilerServices.Extension()>
   Public Function ToDorsaVelMessageBoxComandInfo(ByVal command As Comando, ByVal closeMessageBoxOnExecute As Boolean) As DorsaVelMessageBoxComandInfo
      Return New DorsaVelMessageBoxComandInfo(command) With {.CloseMessageBoxOnExecute = closeMessageBoxOnExecute}
   End Function

   ''' <summary>
   ''' Extension que devuelve el comando cuyo ID sea el indicado
   ''' dentro de una colección genérica
   ''' <param name="commands">La colección de comandos</param>
   ''' <param name="id">El ID del comando que deseamos recuperar</param>
   ''' </summary>
   <Runtime.CompilerServices.Extension()>
   Public Function FindCommandById(ByVal commands As IEnumerable(Of Comando), ByVal id As String) As Comando
      ' A Nothing collection or Nothing entries are skipped rather than throwing, and with
      ' duplicate ids the first match wins.
      Return commands.EmptyIfNull.FirstOrDefault(Function(c) c IsNot Nothing AndAlso c.Id = id)
   End Function

End Module
