' Orders SQL files for deployment. Files with no tables, procedures or views come before files
' that have some. Among the rest, files with more tables come first, then files with more tables
' plus views, and ties fall back to the file name. Each count is of distinct names, ignoring case.
Imports ValmeZo
Imports Sydadex.Sql

Public Class DeployPositionComparer
    Implements IComparer(Of SydadexFile)

    Public Function Compare(x As SydadexFile, y As SydadexFile) As Integer Implements IComparer(Of SydadexFile).Compare
        ' The same file on disk compares equal before any counting is done.
        If x.FileInfo.IsSameFile(y.FileInfo) Then Return 0
        Dim ConteoTablasX = x.Tablas.
                Select(Function(t) t.Name).
                DistinctCaseInsensitive.ToList.Count
        Dim ConteoProcedimientosX = x.Procedures.
                Select(Function(t) t.CreateProcedureName).
                DistinctCaseInsensitive.ToList.Count
        Dim ConteoVistasX = x.Vistas.
                Select(Function(t) t.Name).
                DistinctCaseInsensitive.ToList.Count
        Dim ConteoObjetosX = ConteoTablasX +
                ConteoProcedimientosX +
                ConteoVistasX

        Dim ConteoTablasY = y.Tablas.
            Select(Function(t) t.Name).
            DistinctCaseInsensitive.ToList.Count
        Dim ConteoProcedimientosY = y.Procedures.
                Select(Function(t) t.CreateProcedureName).
                DistinctCaseInsensitive.ToList.Count
        Dim ConteoVistasY = y.Vistas.
                Select(Function(t) t.Name).
                DistinctCaseInsensitive.ToList.Count
        Dim ConteoObjetosY = ConteoTablasY +
                ConteoProcedimientosY +
                ConteoVistasY

        ' When both files have no objects, the comparison falls through to the rules below.
        If ConteoObjetosX = 0 And ConteoObjetosY <> 0 Then Return -1
        If ConteoObjetosY = 0 And ConteoObjetosX <> 0 Then Return 1
        ' Example: X with 3 tables against Y with 2 tables and 5 views returns -1 here, so X goes
        ' first even though Y has more objects.
        If ConteoTablasX > ConteoTablasY Then Return -1
        If ConteoTablasX < ConteoTablasY Then Return 1
        If ConteoTablasX + ConteoVistasX > ConteoTablasY + ConteoVistasY Then Return -1
        If ConteoTablasX + ConteoVistasX < ConteoTablasY + ConteoVistasY Then Return 1
        If ConteoProcedimientosY = ConteoObjetosY And Not ConteoProcedimientosX = ConteoObjetosX Then Return -1
        If ConteoProcedimientosX = ConteoObjetosX And Not ConteoProcedimientosY = ConteoObjetosY Then Return 1
        ' When every count ties, the file names alone decide the order, using the VB string
        ' comparison operators.
        If x.FileInfo.Name = y.FileInfo.Name Then
            Return 0
        ElseIf x.FileInfo.Name < y.FileInfo.Name Then
            Return -1
        Else
            Return 1
        End If
    End Function

End Class
