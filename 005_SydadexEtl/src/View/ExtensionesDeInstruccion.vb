' Builds the commands offered for a parsed statement of a project. SingleCommandWithSubCommands
' nests the sequence from Commands under one parent titled by the statement text. Commands always
' yields execute first and diagram last, adding a drop for procedure creation and preview, count
' and statistics entries for selects.
Imports System.Runtime.CompilerServices
Imports Sydadex.Etl.Model
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Module ExtensionesDeInstruccion
    <Extension>
    Public Function SingleCommandWithSubCommands(i As IStatement, p As Proyecto) As Comando
        Dim tit As String = Nothing
        ' If reading the first text line throws, the title falls back to the main identifier's
        ' full name; the null-conditional operators can still leave it Nothing.
        Try
            tit = i.SydadexSql.Lineas.FirstOrDefault()?.TrimEndWhitespaces
        Catch ex As Exception
            tit = i.MainIdentifier?.FullName
        End Try
        Return New Comando(tit, Commands(i, p))
    End Function

    <Extension>
    Public Iterator Function Commands(i As IStatement, p As Proyecto) As IEnumerable(Of Comando)
        Yield New Comando(Literals.Execute, Sub() p.ExecuteNonQuery(i.SydadexSql))
        If i.Type = InstructionType.CreateProcedure Then
            Yield New Comando("DROP PROCEDURE", Sub() p.ExecuteNonQuery($"DROP PROCEDURE {i.MainIdentifier.FullName}"))

        ElseIf i.Type = InstructionType.Select Then
            ' The statement text is wrapped as a derived table after FROM.
            Yield New Comando("SELECT TOP 1000", Sub() p.ExecuteQuery($"SELECT TOP 1000 * FROM ({vbCrLf}{i.SydadexSql}{vbCrLf}) AS T"))
            Yield New Comando("SELECT count(*)", Sub() p.ExecuteQuery($"SELECT count(*) FROM ({vbCrLf}{i.SydadexSql}{vbCrLf}) AS T"))


            Yield New Comando(Literals.StatisticsOfTheResult, Sub()
                                                                  PanelDataTableStatistics.Show(i, p.CreateEngineContext)
                                                              End Sub)
        End If
        Yield New Comando(Literals.ShowDiagram, Sub() VentanaBase.MostrarVentana(New PanelDiagram(i, p)))
    End Function

End Module
End Namespace
