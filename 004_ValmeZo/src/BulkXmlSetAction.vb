' Loads every XML file that matches a pattern under a directory, oldest modification first, and
' then builds one merged view per source table. BulkXmlSetAction reads a skip list from an
' optional query and runs one BulkXmlAction per remaining file. Each file action gets a numbered
' table prefix and the shared connection. CreateMergeViewAction is yielded last: it gathers the
' tables the file actions loaded, groups them by source table name, and creates a UNION ALL view
' tagged with source directory and file. The file list is cached, but the skip filter is
' re-applied on every call, so skip names must be known before sub-actions are created.
Imports Crono.Sql

<Crono.Sql.SDL("BULK XML SET"), Crono.Sql.CategoryAttribute("Bulk")>
Public Class BulkXmlSetAction
    Inherits ValmeZo.EngineAction

    Public Property Directory As System.IO.DirectoryInfo
    Public Property SchemaFile As System.IO.FileInfo
    Public Property Pattern As String = "*.xml"
    Public Property TargetDatabase As String
    Public Property TargetSchema As String = "xml"
    Public Property CleanMode As CleanTableMode = CleanTableMode.Drop
    Public Property SkipFiles As Sql.ICronoConsulta

    Private _XmlFiles As IEnumerable(Of System.IO.FileInfo)
    ''' <summary>
    ''' The directory scan runs once and is cached as a list. The Where filter runs each time it is
    ''' enumerated, so the result changes after SkipNames is recalculated.
    ''' </summary>
    Public Function XmlFiles() As IEnumerable(Of System.IO.FileInfo)
        If Me._XmlFiles Is Nothing Then
            Me._XmlFiles = Me.Directory.GetFilesAllDirectories(Me.Pattern).
                OrderBy(Function(f) f.ModificationDate).ToList
        End If
        Return Me._XmlFiles.Where(Function(f) Not Me.SkipNames.Contains(f.Name))
    End Function

    Public Function Mb() As Double
        Return Me.XmlFiles.Sum(Function(f) f.Mb)
    End Function

    ''' <summary>
    ''' Holds plain file names, without directory. The default comparer is case-sensitive, and every
    ''' file with a listed name is excluded, whatever subdirectory it is in.
    ''' </summary>
    Private SkipNames As New HashSet(Of String)

    ''' <summary>
    ''' Returns Nothing when TargetDatabase is unset. CreateMergeViewAction then falls back to the
    ''' engine connection.
    ''' </summary>
    Public Function Connection(engine As EngineContext) As IDataSource
        If Me.TargetDatabase IsNot Nothing Then
            Return engine.Connection.CloneWithDefaultDatabase(Me.TargetDatabase)
        End If
        Return Nothing
    End Function

    Public Overrides Sub Invoke(engine As ValmeZo.EngineContext)
        Dim bulkConnection As IDataSource = Me.Connection(engine)
        If bulkConnection IsNot Nothing Then Call New CreateDatabaseAction(Me.TargetDatabase).Execute(engine)
        ' This also calls ForgetSubActions, and both steps come before SubActions is read below,
        ' so the files to load reflect the current skip list.
        Me.CalculateSkipNames(engine)
        Me.Logger.WriteLine(String.Format(Language.Literals.LoadOfParameterFilesStartsParenthesesParameterMb, Me.XmlFiles.Count, Me.Mb), MessageStyleEnum.Important)
        ' CreateActions yields nothing, not even the merge view, when no files remain after
        ' filtering.
        If SubActions.Count = 0 Then
            Me.Logger.WriteLine(Language.Literals.ThereIsNoFilePendingToLoad)
            Exit Sub
        End If
        For Each m In SubActions()
            ' Only file actions get this connection; CreateMergeViewAction resolves its own.
            If TypeOf m Is BulkXmlAction Then CType(m, BulkXmlAction).Connection = bulkConnection
            engine.Execute(m)
        Next
    End Sub

    Private Sub CalculateSkipNames(engine As EngineContext)
        Me.SkipNames.Clear()
        ForgetSubActions()
        If Me.SkipFiles IsNot Nothing Then
            Dim r As System.Data.DataTable = Me.SkipFiles.Execute(engine)
            For Each i As System.Data.DataRow In r.Rows
                ' Only the first column of each row is used.
                Me.SkipNames.Add(CStr(i(0)))
            Next
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("BULK XML SET ({0} files, {1} Mb.)", Me.XmlFiles.Count, Me.Mb)
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        Dim conteo As Integer = 0
        ' The width is the digit count plus one. For example, 25 files gives "D3" and prefixes 001
        ' to 025, which follow the load order.
        Dim conFormato As String = "D" & (Me.XmlFiles.Count.ToString.Length + 1)
        For Each f In Me.XmlFiles
            conteo += 1
            Yield New BulkXmlAction With {
                .File = f, .SchemaFile = Me.SchemaFile, .TargetSchema = Me.TargetSchema, .CleanMode = Me.CleanMode,
                .TablePrefix = conteo.ToString(conFormato)
            }
        Next
        ' The merge view action comes last, after every file action.
        If Me.XmlFiles.Count = 0 Then Exit Function
        Yield New CreateMergeViewAction(Me)
    End Function

End Class

Friend Class CreateMergeViewAction
    Inherits EngineAction

    Public Property BulkXmlSetAction As BulkXmlSetAction

    Sub New(setAction As BulkXmlSetAction)
        Me.BulkXmlSetAction = setAction
    End Sub

    Public Overrides Sub Invoke(engine As ValmeZo.EngineContext)
        Dim conn As IDataSource = Me.BulkXmlSetAction.Connection(engine).IfIsNull(engine.Connection)
        Dim actions As List(Of BulkXmlAction) = Me.BulkXmlSetAction.SubActions.Where(Function(i) TypeOf i Is BulkXmlAction).Select(Function(i) CType(i, BulkXmlAction)).ToList
        Dim allTables As List(Of BulkDataTableAction) = actions.SelectMany(Function(b) b.LoadedTables).ToList
        ' Each group becomes one view named TargetSchema.tableName that combines every file's copy
        ' of that table.
        Dim tables = allTables.GroupBy(Function(bulk) bulk.SourceTableName, Function(tableName, a) New With {tableName, .tableGroup = a}).ToList
        Dim scripts As New List(Of String)
        For Each t In tables
            Dim mvBuilder As New System.Text.StringBuilder
            Dim targetViewName As String = String.Format("{0}.{1}", Me.BulkXmlSetAction.TargetSchema, t.tableName)
            mvBuilder.AppendLine(String.Format("CREATE OR REPLACE VIEW {0}", targetViewName))
            mvBuilder.AppendLine("COMBINE WITH UNION ALL")
            Dim lines As New List(Of String)
            For Each l In t.tableGroup
                ' Single throws unless exactly one file action lists this loaded table.
                Dim foundAction As BulkXmlAction = actions.Where(Function(b) b.LoadedTables.Contains(l)).Single
                ' The directory is relative to the set's root, with any trailing backslash
                ' removed.
                Dim relativeName As String = Me.BulkXmlSetAction.Directory.RutaRelativa(foundAction.File.Directory).TrimEnd("\"c)
                Dim fileName As String = foundAction.File.Name
                ' The alias is the last part of the target table name, split so that bracketed
                ' dots are respected.
                Dim tableAlias As String = l.TargetTable.FullName.DividePorPuntosConsiderandoCorchetes.Last.EncorchetaSiToca
                Dim targetTable As IIdentifier = l.TargetTable
                Dim columns As List(Of String) = l.Columns.Select(Function(s) s.EncorchetaSiToca).ToList
                ' Single quotes are doubled, so a file named O'Neil.xml becomes 'O''Neil.xml'
                ' SourceFile.
                columns.Insert(0, String.Format("'{0}' SourceDirectory", relativeName.Replace("'", "''")))
                columns.Insert(1, String.Format("'{0}' SourceFile", fileName.Replace("'", "''")))
                lines.Add(String.Format("{0} AS (SELECT {1} FROM {2})", tableAlias, String.Join(",", columns), targetTable).Tabulado)
            Next
            mvBuilder.Append(String.Join("," & vbCrLf, lines))
            Dim mv As String = mvBuilder.ToString
            Me.Logger.WriteInTempFile(mv, engine)
            scripts.Add(mv)
        Next
        ' Every view script is built and written to a temp file before any of them runs.
        For Each s In scripts
            Me.Logger.WriteLine(Language.Literals.ViewCreation)
            ExecuteNonQuery(conn, s, engine)
        Next
    End Sub

End Class
