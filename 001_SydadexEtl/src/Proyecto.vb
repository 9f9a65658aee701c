' Holds an ETL project read from a project file in a folder: the source files under that folder,
' the metadata catalog files, the environments and the options serialized into the project file.
' Lookups of procedures, tables, views and functions gather statements of one type from every
' project file in parallel, sort them by name, then match names with EsIgualA. Read deserializes
' the file, sets Carpeta, scans the files and catalogs, and hooks a watcher so outside edits raise
' ExternalyModified. Carpeta must be set before any member that combines paths with it. The engine
' context is cached until the active environment or MaxRows changes, and saves go through
' ISaveable with the watchers suspended around the write.
Imports ValmeZo
Imports Sydadex.Sql

Partial Public Class Proyecto
    Implements ISaveable

    ''' <summary>
    ''' Files are matched with IsSameFile on the FileInfo, not by comparing path strings; when no
    ''' project file matches, the result is Nothing.
    ''' </summary>
    Public Function BuscarFile(fi As IO.FileInfo) As SydadexFile
        Return SydadexFiles.Where(Function(f) f.FileInfo.IsSameFile(fi)).FirstOrDefault
    End Function

    Public Function BuscarProcedimiento(nombre As String) As Procedimiento
        ' When no procedure name matches, the result is Nothing. Each call rebuilds the whole
        ' sorted procedure list before searching, as do the other Buscar lookups.
        Return Procedimientos.Where(Function(s) s.Name.EsIgualA(nombre)).FirstOrDefault
    End Function

    Public Function BuscarFuncion(nombre As String) As Funcion
        Return Funciones.Where(Function(s) s.Name.EsIgualA(nombre)).FirstOrDefault
    End Function

    Public Function BuscarTabla(nombre As String) As Tabla
        Return AllTables.Where(Function(s) s.Name.EsIgualA(nombre)).FirstOrDefault
    End Function

    Public Function BuscarVista(nombre As String) As Vista
        Return AllViews.Where(Function(s) s.Name.EsIgualA(nombre)).FirstOrDefault
    End Function

    ''' <summary>
    ''' Every read gathers and sorts the statements from all files again, so a caller that loops
    ''' over the result should keep it in a variable rather than read the property on each pass.
    ''' </summary>
    Public ReadOnly Property Procedimientos As List(Of Procedimiento)
        Get
            Return GetInstrucciones(Of Procedimiento)()

        End Get
    End Property
    Public ReadOnly Property Tablas As IEnumerable(Of Tabla)
        Get
            Return GetInstrucciones(Of Tabla)()
        End Get
    End Property

    Public ReadOnly Property Databases As List(Of Database)
        Get
            Return GetInstrucciones(Of Database)()
        End Get
    End Property

    Public ReadOnly Property Esquemas As List(Of Esquema)
        Get
            Return GetInstrucciones(Of Esquema)()
        End Get
    End Property

    Public ReadOnly Property Funciones As List(Of Funcion)
        Get
            Return GetInstrucciones(Of Funcion)()
        End Get
    End Property

    Public ReadOnly Property Vistas As List(Of Vista)
        Get
            Return GetInstrucciones(Of Vista)()
        End Get
    End Property

    Public ReadOnly Property Selects As IEnumerable(Of SentenciaSelect)
        Get
            Return GetInstrucciones(Of SentenciaSelect)()
        End Get
    End Property

    Public ReadOnly Property Origenes As IEnumerable(Of String)
        Get
            ' Flattens the sources of every SELECT statement in the project and drops duplicates
            ' ignoring case, so "Sales" and "SALES" give one entry; ToList fixes the result when
            ' the property is read.
            Return Selects.SelectMany(Function(s) s.Origenes).DistinctCaseInsensitive.ToList
        End Get
    End Property

    Public ReadOnly Property Loads As IEnumerable(Of Load)
        Get
            Return GetInstrucciones(Of Load)()
        End Get
    End Property

    ''' <summary>
    ''' Tables take priority: a view with the same name is returned only when no table matches.
    ''' </summary>
    Public Function BuscarTablaOVista(name As String) As TableOrViewStatementInfo
        Dim tbl = BuscarTabla(name)
        If tbl Is Nothing Then
            Return BuscarVista(name)
        Else
            Return tbl
        End If
    End Function

    Public Function Buscar(name As String) As StatementInfo
        ' Returns the first match in load order, not in the sorted SydadexFiles order.
        Return _ProjectFiles.Select(Function(f) New With {f, .i = f.Buscar(name)}).Where(Function(d) d.i IsNot Nothing).Select(Function(d) d.i).FirstOrDefault
    End Function

    ''' <summary>
    ''' Only deployable files are returned, ordered by full path, so this order does not follow the
    ''' EsDeployable-then-FilePath order of SydadexFiles.
    ''' </summary>
    Public Function DeployFiles() As IEnumerable(Of IO.FileInfo)
        Return SydadexFiles _
            .Where(Function(f) f.EsDeployable) _
            .OrderBy(Function(f) f.FileInfo.FullName) _
            .Select(Function(f) f.FileInfo)

    End Function

    Public Function AllTables() As IEnumerable(Of Tabla)
        Return GetInstrucciones(Of Tabla)()
    End Function

    Public Function AllViews() As IEnumerable(Of Vista)
        Return GetInstrucciones(Of Vista)()
    End Function

    Public Function AllProcedures() As IEnumerable(Of Procedimiento)
        Return GetInstrucciones(Of Procedimiento)()
    End Function

    ''' <summary>
    ''' A procedure is returned only when exactly one is marked main; zero or several give Nothing.
    ''' AllMainProcedures is evaluated twice here, and each time the procedure list is rebuilt.
    ''' </summary>
    Public Function MainProcedure() As Procedimiento
        If AllMainProcedures.Count = 1 Then
            Return AllMainProcedures.Single
        Else
            Return Nothing
        End If
    End Function

    Public Function AllMainProcedures() As IEnumerable(Of Procedimiento)
        Return AllProcedures.Where(Function(p) p.IsMain)
    End Function

    Public Function AllFunctions() As IEnumerable(Of Funcion)
        Return GetInstrucciones(Of Funcion)()
    End Function

    ''' <summary>
    ''' Runs the per-file extraction in parallel; the OrderBy on Name then gives one list sorted by
    ''' name, so the order of the result does not follow the order in which threads finish.
    ''' </summary>
    Private Function GetInstrucciones(Of T As StatementInfo)() As List(Of T)
        Return SydadexFiles.AsParallel.SelectMany(Function(f) f.GetInstrucciones(Of T)()).OrderBy(Function(i) i.Name).ToList

    End Function

    Public Sub CheckTablesUsedByCatalogs()

        Dim listaTodasTablas As List(Of TableOrViewStatementInfo) = Tablas.Cast(Of TableOrViewStatementInfo).Concat(Vistas).ToList

        listaTodasTablas.ForEach(Sub(t)
                                     Dim al = t.CatalogsWithReference
                                 End Sub)
    End Sub

    ''' <summary>
    ''' The project file is always Sydadex.etlproj directly inside the given folder.
    ''' </summary>
    Public Shared Function ArchivoProyectoDe(dir As IO.DirectoryInfo) As IO.FileInfo
        Return dir.Combine("Sydadex.etlproj")
    End Function

    Public Shared Function ExisteProyectoEn(dir As IO.DirectoryInfo) As Boolean
        Return ArchivoProyectoDe(dir).Exists
    End Function

    Private _Entornos As New Entornos(Me)

    Public Property Entornos As Entornos
        Get
            Return _Entornos
        End Get
        Set(value As Entornos)
            _Entornos = value
        End Set
    End Property

    ''' <summary>
    ''' The text written on save. Carpeta is marked NoSerialize, so the folder is not stored; Read
    ''' sets it from the file's directory instead.
    ''' </summary>
    Function FileContent() As String Implements ISaveable.FileContent
        Return Me.SydadexSerialize
    End Function

    Public ReadOnly Property ArchivoProyecto As IO.FileInfo
        Get
            Return ArchivoProyectoDe(Carpeta)
        End Get
    End Property

    Public ReadOnly Property SaveLocation As IFileLocation Implements ISaveable.SaveLocation
        Get
            Return ArchivoProyecto.ToFileLocation
        End Get
    End Property

    ''' <summary>
    ''' Writes the project folder first, then builds the project object, and saves it before
    ''' returning it. With the demo copy, the extracted project is read back and its first
    ''' environment is renamed to this computer and given the connection. Without the demo, a new
    ''' project gets its view flags and default ETL options, plus one environment only when a
    ''' connection is given.
    ''' </summary>
    Public Shared Function CreateProject(projectDir As IO.DirectoryInfo,
                                          connection As Global.Sydadex.Sql.IDataSource, copyDemoProject As Boolean) As Proyecto
        CopyDefaultProject(projectDir, fullCopy:=copyDemoProject)

        Dim pr As Proyecto

        If copyDemoProject Then
            pr = ArchivoProyectoDe(projectDir).SydadexDeserialize(Of Proyecto)

            pr.Entornos.First().Name = Device.ComputerName

            If connection IsNot Nothing Then
                pr.Entornos.First().Datasource = connection
            Else
                ' Without a connection, the first data source of the demo project is cast to
                ' DatasourceSqlServer and pointed at this computer; a data source of another type
                ' would make CType throw.
                CType(pr.Entornos.First().Datasource, DatasourceSqlServer).Server = Device.ComputerName
            End If
        Else
            pr = New Proyecto With {.IsSourceViewVisible = True,
                                            .IsJobViewVisible = True,
                                            .IsMetadataViewVisible = False,
                                            .EtlOptions = EtlResources.DefaultEtlOptions}

            If connection IsNot Nothing Then
                pr.Entornos.Add(New EtlEnvironment() With {.Name = Device.ComputerName, .Datasource = connection})
            End If

        End If

        ' Carpeta must be set here, before TrySave, because ArchivoProyecto and SaveLocation are
        ' derived from it.
        pr.Carpeta = projectDir

        ' The default project's strategies file is the project's one.
        If String.IsNullOrEmpty(pr.StrategiesFileName) AndAlso projectDir.Combine(DefaultStrategiesFileName).Exists Then
            pr.StrategiesFileName = DefaultStrategiesFileName
        End If

        pr.TrySave()

        Return pr
    End Function

    ''' <summary>
    ''' A full copy extracts the whole default project into the folder. Otherwise the Procedures,
    ''' Tables and jobs folders are created, the default project is extracted to a temporary folder
    ''' only so the strategies file and three table scripts can be copied from it, the load,
    ''' initialization and sample job scripts are written from resources, and the temporary folder
    ''' is deleted.
    ''' </summary>
    Friend Shared Sub CopyDefaultProject(projectDir As IO.DirectoryInfo, fullCopy As Boolean)
        If fullCopy Then
            EtlResources.ExtractDefaultProjectTo(projectDir)
        Else
            projectDir.CombineDirectory("Procedures").CreateIfNotExists
            projectDir.CombineDirectory("Tables").CreateIfNotExists
            projectDir.CombineDirectory(DefaultJobsFolderPath).CreateIfNotExists
            Dim tempDir = TempDirectory.CreateTempDirectory()

            EtlResources.ExtractDefaultProjectTo(tempDir)

            Dim mandatoryFiles = New List(Of String) From {
                DefaultStrategiesFileName,
                "Tables\audit.Logs.sql",
                "Tables\audit.LogStatements.sql",
                "Tables\dwh.DimDates.sql"}

            For Each file In mandatoryFiles
                Dim srcFile = tempDir.Combine(file)
                Dim destFile = projectDir.Combine(file)
                srcFile.CopyToFile(destFile)
            Next

            projectDir.Combine("Procedures\dwh.Load.sql").WriteText(EtlResources.DefaultLoad)
            projectDir.Combine("Procedures\Initialization.sql").WriteText(EtlResources.DefaultInit)
            ' The sample job goes under the literal "Jobs" folder, which is the same name as
            ' DefaultJobsFolderPath.
            projectDir.Combine("Jobs\Load.job").WriteText(EtlResources.SampleJob)

            tempDir.Delete(True)
        End If

    End Sub

    ''' <summary>
    ''' When the project file is missing, a demo project without a connection is created in the
    ''' folder before reading. After reading, each project file's watcher is updated.
    ''' </summary>
    Public Shared Function Read(projectDir As IO.DirectoryInfo) As Proyecto
        Dim projectFile As IO.FileInfo = ArchivoProyectoDe(projectDir)

        If Not projectFile.ExistsNow Then
            CreateProject(projectDir, Nothing, copyDemoProject:=True)
        End If

        Dim pr = Read(projectFile)

        ' ToList copies the sorted file list so ForEach can run over it.
        pr.SydadexFiles.ToList.ForEach(Sub(f) f.ActualizarWatcher)

        Return pr

    End Function

    <NoSerialize>
    Public Property Carpeta As IO.DirectoryInfo

    ''' <summary>
    ''' Order matters: Carpeta must be set before CreateSydadexFiles and SetCatalogFiles, which both
    ''' scan that folder. The watcher on the project file is configured after the scan, and its
    ''' Changed handler raises ExternalyModified.
    ''' </summary>
    Public Shared Function Read(projectFile As IO.FileInfo) As Proyecto

        Dim pr As Proyecto

        If projectFile.Exists Then
            pr = projectFile.SydadexDeserialize(Of Proyecto)
            pr.Carpeta = projectFile.Directory
            pr.CreateSydadexFiles()
            pr.SetCatalogFiles()
        Else
            Throw New NotImplementedException

        End If

        pr.FileWatcher.ConfigureForFile(pr.ArchivoProyecto)

        AddHandler pr.FileWatcher.Changed, AddressOf pr.OnProjectExternalyModified

        Return pr

    End Function

    ''' <summary>
    ''' Paths relative to Carpeta, tested with List.Contains, so the exact string form matters;
    ''' OnBeforeSave drops entries whose file no longer exists.
    ''' </summary>
    Public Property ExcludedFiles As New List(Of String)

    ''' <summary>
    ''' Wraps each visible file under Carpeta whose relative path is not excluded. The list keeps
    ''' scan order, which is the order Buscar searches in.
    ''' </summary>
    Private Sub CreateSydadexFiles()
        Dim sydadexFiles As IEnumerable(Of SydadexFile) = Me.Carpeta.GetAllVisibleFiles _
            .Where(Function(file) Not ExcludedFiles.Contains(Carpeta.RutaRelativa(file))) _
            .Select(Function(file) New SydadexFile(Me, file))

        Me._ProjectFiles = sydadexFiles.ToList

    End Sub

    Public ReadOnly Property SydadexFiles As IEnumerable(Of SydadexFile)
        Get
            ' Sorted with non-deployable files first, since False sorts before True, then by
            ' FilePath. It is a new list on each read, so callers can enumerate it while
            ' _ProjectFiles changes.
            Return _ProjectFiles.OrderBy(Function(f) f.EsDeployable).ThenBy(Function(f) f.FilePath).ToList
        End Get
    End Property

    Public ReadOnly Property Catalogs As IEnumerable(Of ICommonCatalog)
        Get
            ' Catalog files whose Catalog is Nothing are skipped, and the location catalogs are
            ' appended after them; EmptyIfNull covers the time before SetCatalogFiles has run.
            Return _CatalogFiles.EmptyIfNull _
                .Where(Function(catFile) catFile.Catalog IsNot Nothing) _
                .Select(Function(catFile) catFile.Catalog) _
                .Concat(LocationCatalogs)
        End Get
    End Property

    Public ReadOnly Property CatalogFiles As IEnumerable(Of CatalogFile)
        Get
            Return _CatalogFiles
        End Get
    End Property

    Private Sub SetCatalogFiles()
        ' Only files with the metadata extension are read, and the catalog file list is replaced,
        ' not merged.
        Me._CatalogFiles = Me.Carpeta.GetAllVisibleFiles(FileExtensions.metadata) _
            .Select(Function(file) New CatalogFile(file)) _
                .ToList
    End Sub

    ''' <summary>
    ''' After the rescan each table is told to forget its catalog references, so references taken
    ''' from the old catalog files are not kept.
    ''' </summary>
    Public Sub RefreshCatalogs()
        SetCatalogFiles()
        AllTables.ForEach(Sub(t)
                              t.ForgetCatalogReferences()
                          End Sub)
    End Sub

    Private _ProjectFiles As List(Of SydadexFile)
    Private _CatalogFiles As List(Of CatalogFile)
    Private Const DefaultJobsFolderPath As String = "Jobs"
    Private Const DefaultStrategiesFileName As String = "Procedures\Strategies.sql"

    ''' <summary>
    ''' Relative to Carpeta; JobsDirectory combines the two.
    ''' </summary>
    Public Property JobsFolderPath As String = DefaultJobsFolderPath

    Public Property ProceduresViewMode As ProceduresViewMode = ProceduresViewMode.Workflow

    Public ReadOnly Property MyFilesDirectory As IO.DirectoryInfo
        Get
            Return Carpeta.CombineDirectory("My Files")
        End Get
    End Property

    Public ReadOnly Property JobsDirectory As IO.DirectoryInfo
        Get
            Return Carpeta.CombineDirectory(JobsFolderPath)
        End Get
    End Property

    Public ReadOnly Property NombreCompleto As String
        Get
            Return Carpeta.FullName
        End Get
    End Property

    <NoSerialize>
    Public Property EntornoActivo As EtlEnvironment
        Get
            Return Entornos.EntornoActivo
        End Get
        Set(value As EtlEnvironment)
            Entornos.EntornoActivo = value
            _EngineContext = Nothing 'tiene que recalcularlo al proximo intento de uso
        End Set
    End Property

    Public Function ActiveReplacements() As IEnumerable(Of Replacement)
        Return ActiveReplacements(EntornoActivo)
    End Function

    ''' <summary>
    ''' With incluirTodasSustituciones False the list is always empty. With True, a missing
    ''' environment falls back to the active one. Each call returns a new list.
    ''' </summary>
    Public Function Replacements(Optional ent As EtlEnvironment = Nothing,
                                 Optional incluirTodasSustituciones As Boolean = True) As List(Of Replacement)


        Dim lista As New List(Of Replacement)

        If incluirTodasSustituciones Then
            If ent Is Nothing Then
                ent = EntornoActivo
            End If

            lista.AddRange(ActiveReplacements(ent))
        End If

        Return lista

    End Function

    Public Function GetFilesWithReferenceTo(name As String) As IEnumerable(Of SydadexFile)

        ' Files holding a reference are ordered by file name, grouped by full path, and the first
        ' of each group is kept, so a file listed twice appears once, in the order of the name
        ' sort.
        Return SydadexFiles.Where(Function(f) f.ContieneReferenciaA(name)).OrderBy(Function(f) f.FileInfo.Name).GroupBy(Function(f) f.FileInfo.FullName, Function(f) f, Function(groupName, d) New With {groupName, .Group = d}).Select(Function(d) d.Group.First)
    End Function

    Public Function ActiveReplacements(entorno As EtlEnvironment) As IEnumerable(Of Replacement)

        ' The null-conditional chain gives Nothing when the environment itself is Nothing.
        Dim databaseName = entorno?.Datasource.TryCast(Of DatasourceSqlServer)?.DatabaseName

        Dim ents As New List(Of Replacement)

        ' Added only when the given environment's data source is SQL Server and has a database
        ' name.
        If databaseName IsNot Nothing Then
            ents.Add(New Replacement() With {.Key = "ConnectionDatabaseName", .Value = databaseName})
        End If

        ' The database name entry comes first, then the environment's variables, then the
        ' replacements of the folder's engine context; how duplicate keys are resolved is decided
        ' by Combine.
        Return _
            ents.Combine(entorno?.Variables) _
                .Combine(Me.Carpeta.EngineContext.AllReplacements)


    End Function

    ''' <summary>
    ''' Parses after applying the replacements and keeps none of the instructions; the only result
    ''' is whether parsing succeeded. Any exception becomes an Error result carrying its message.
    ''' </summary>
    Public Function CheckSydadexSql(code As String) As ExecutionResult
        Dim res As New ExecutionResult(String.Empty, ExecutionResultType.Correct)
        Try
            code.ApplyReplacements(Replacements(EntornoActivo, incluirTodasSustituciones:=True)).ToInstructions()

            res.ResultType = ExecutionResultType.Correct

        Catch ex As Exception
            res.ResultType = ExecutionResultType.Error
            res.Message = ex.Message
        End Try

        Return res
    End Function

    Public Function EsCodigoSydadexSqlValido(codigo As String) As Boolean
        Return CheckSydadexSql(codigo).ResultType = ExecutionResultType.Correct
    End Function

    Public Function GetInstructions(sydadexSql As String, Optional applyStrategy As Boolean = True) As IEnumerable(Of IInstruccion)
        ' With applyStrategy False no strategies file is passed to the parser.
        Dim estrategiaFile As IO.FileInfo = If(applyStrategy, StrategiesFile, Nothing)

        ' Empty code returns no instructions without calling the parser. The variables of the
        ' active environment are replaced before the parse, as in CheckSydadexSql.
        If sydadexSql.IsEmptyCode Then
            Return {}
        Else
            Return sydadexSql.ApplyReplacements(EntornoActivo?.Variables).ToInstructions(estrategiaFile)
        End If

    End Function

    ''' <summary>
    ''' This is an iterator, so nothing is parsed or transpiled until the caller enumerates the
    ''' result. Transpiled with the engine context of the active environment (its dialect and
    ''' the project's ETL options), as deploys and runs are.
    ''' </summary>
    Public Iterator Function Transpile(sydadexSql As String) As IEnumerable(Of String)
        ' Empty code yields nothing, and no engine context is built for it.
        Dim existeCodigo As Boolean = Not sydadexSql.IsEmptyCode

        If existeCodigo Then
            ' A new context is built on each call instead of using the cached EngineContext, so
            ' the current environment and settings are used.
            Dim context As EngineContext = CreateEngineContext()

            For Each instruccion In GetInstructions(sydadexSql)
                For Each linea In instruccion.Transpile(context)
                    Yield linea
                Next
            Next
        End If
    End Function

    ''' <summary>
    ''' Replaces each active key in turn, ignoring case, and passes each result to the next step. A
    ''' value that holds a later key is therefore replaced again: with A→B and then B→C, the text
    ''' "A" becomes "B" and then "C".
    ''' </summary>
    Public Function TratarCodigoSinDefiniciones(codigo As String) As String

        Dim replacements As List(Of Replacement) = ActiveReplacements().ToList

        Return replacements.Aggregate(codigo, Function(current, var) current.ReplaceCaseInsensitive(var.Key, var.Value))

    End Function

    ''' <summary>
    ''' Without an active environment there is no Return, so the function gives Nothing.
    ''' </summary>
    Public Function Datasource() As IDataSource
        Dim ent As EtlEnvironment = Me.EntornoActivo

        If ent IsNot Nothing Then
            Return ent.Datasource.ActualDatasource
        End If

    End Function

    Private _EngineContext As EngineContext

    ''' <summary>
    ''' Built on first use and kept until the EntornoActivo or MaxRows setter clears it. Changing
    ''' EtlOptions, the catalogs or the variables does not clear it.
    ''' </summary>
    Public ReadOnly Property EngineContext As EngineContext
        Get
            If _EngineContext Is Nothing Then
                _EngineContext = CreateEngineContext()

            End If

            Return _EngineContext

        End Get

    End Property

    ''' <summary>
    ''' Starts from the folder's engine context and sets its connection, options, row limit,
    ''' replacements, catalogs and parse options from the active environment and this project.
    ''' </summary>
    Public Function CreateEngineContext() As EngineContext

        Dim context As EngineContext = Carpeta.EngineContext

        context.Connection = Datasource()
        context.EtlOptions = EtlOptions
        context.MaxRows = MaxRowsEfectivo
        context.Replacements = Replacements(EntornoActivo, incluirTodasSustituciones:=True)
        context.Catalogs = Catalogs
        context.ParseOptions = Device.CurrentWindowsUser.DefaultParseOptions

        Return context


    End Function

    Public Property Dialect As SqlDialect

    ''' <summary>
    ''' The setter appends to Entornos rather than replacing them, and casts each item to
    ''' EtlEnvironment, so an IEnvironment of another class makes CType throw.
    ''' </summary>
    Private Property Environments As List(Of IEnvironment)
        Get
            Return Entornos.Select(Function(e) DirectCast(e, IEnvironment)).ToList
        End Get
        Set(value As List(Of IEnvironment))
            Entornos.AddRange(value.Select(Function(ent) CType(ent, EtlEnvironment)))
        End Set
    End Property

    Private _MaxRows As Integer = 100000

    Public Property MaxRows As Integer
        Get
            Return _MaxRows
        End Get
        Set(value As Integer)
            _MaxRows = value
            _EngineContext = Nothing
        End Set
    End Property

    Public ReadOnly Property MaxRowsEfectivo As Integer?
        Get
            ' Zero or a negative value means no limit: MaxRows 0 gives Nothing, and 500 gives 500.
            Return If(MaxRows > 0, MaxRows, New Integer?)
        End Get
    End Property

    Public Property EtlOptions As IEtlOptions

    Public Property AllowSaveWithErrors As Boolean

    Public Event TableFilterChanged As EventHandler

    Private _TableFilter As String = "*"

    ''' <summary>
    ''' Surrounding spaces are trimmed, and a blank value reads as "*". The event fires only when
    ''' this effective value changes, so setting "  " while the filter is "*" raises nothing.
    ''' </summary>
    Public Property TableFilter As String
        Get
            Return If(Me._TableFilter.Trim <> String.Empty, Me._TableFilter.Trim, "*")
        End Get
        Set(value As String)
            Dim lastValue = Me.TableFilter
            Me._TableFilter = value

            If lastValue <> Me.TableFilter Then
                RaiseEvent TableFilterChanged(Me, EventArgs.Empty)
            End If

        End Set
    End Property

    Private Closed As Boolean = False

    ''' <summary>
    ''' Stops and drops each file's watcher, empties the exclusion and file lists, and stops the
    ''' project watcher. Closed then keeps RaiseProjectFilesChanged from raising the event or
    ''' saving.
    ''' </summary>
    Public Sub ClearResources()

        For Each file In SydadexFiles
            file.FileWatcher.Desactivate
            file.FileWatcher = Nothing
        Next

        ExcludedFiles.Clear()
        _ProjectFiles.Clear()
        FileWatcher.Desactivate()

        Closed = True

    End Sub

    Public Event ProjectFilesChanged As EventHandler

    ''' <summary>
    ''' Each change notice also saves the project file, unless ClearResources has already run.
    ''' </summary>
    Public Sub RaiseProjectFilesChanged()

        If Not Closed Then
            RaiseEvent ProjectFilesChanged(Me, EventArgs.Empty)
            Me.TrySave()
        End If

    End Sub

    Public Delegate Sub InstructionsChangedEventHandler(sender As Proyecto, e As EventArgs)
    Public Event InstructionsChanged As InstructionsChangedEventHandler

    Public ReadOnly FileWatcher As New IO.FileSystemWatcher

    ''' <summary>
    ''' The watcher stays off while handlers run, so a save made by a handler does not fire this
    ''' handler again.
    ''' </summary>
    Private Sub OnProjectExternalyModified(sender As Object, e As IO.FileSystemEventArgs)
        FileWatcher.Desactivate

        RaiseExternalyModified()

        FileWatcher.Activate

    End Sub

    Public Event ExternalyModified As EventHandler

    Private Sub RaiseExternalyModified()
        RaiseEvent ExternalyModified(Me, EventArgs.Empty)
    End Sub

    Public ReadOnly Property Schemas As IEnumerable(Of Schema)
        Get
            ' Schema names are taken from the files, made distinct ignoring case, and sorted. The
            ' query is deferred, so each enumeration creates new Schema objects.
            Dim list = SydadexFiles.Where(Function(f) f.SchemaName IsNot Nothing).Select(Function(f) f.SchemaName).DistinctCaseInsensitive()
            Return list.OrderBy(Function(name) name).Select(Function(name) New Schema(Me, name))
        End Get
    End Property

    Public Property IsProceduresViewVisible As Boolean = True
    Public Property IsSourceViewVisible As Boolean = False
    Public Property IsOthersViewVisible As Boolean = False
    Public Property IsJobViewVisible As Boolean = False
    Public Property IsMetadataViewVisible As Boolean = False

    Public Function ImportarTabla(name As String) As SydadexFile
        Dim existente = BuscarTablaOVista(name)

        If existente IsNot Nothing Then
            Return existente.SydadexFile
        End If

        Dim exist As StatementInfo = BuscarTabla(name)

        If exist Is Nothing Then
            exist = BuscarVista(name)
        End If

        If exist IsNot Nothing Then
            With exist.SydadexFile.FileInfo

            End With
        Else
            Dim dir = Carpeta.Combine(name)

        End If

        Throw New NotImplementedException

    End Function

    Public ReadOnly Property CmlVariables As New StringDictionary(Of String)

    ''' <summary>
    ''' A path that is already excluded leaves everything unchanged and raises no event.
    ''' </summary>
    Public Sub ExcludeFile(subjectFile As SydadexFile)
        If Not ExcludedFiles.Contains(subjectFile.FilePath) Then
            ExcludedFiles.Add(subjectFile.FilePath)
            ' The file leaves the project's lists now, as it would on the next load.
            _ProjectFiles.RemoveAll(Function(f) f.FilePath.EsEquivalente(subjectFile.FilePath))
            Me.RaiseProjectFilesChanged()
        End If
    End Sub

    ''' <summary>
    ''' Removes the path from the exclusions if present and appends a new wrapper. The project is
    ''' saved twice: once inside RaiseProjectFilesChanged unless closed, and again by TrySave.
    ''' </summary>
    Public Function IncludeFile([file] As IO.FileInfo) As SydadexFile
        Dim sydadexFile As SydadexFile = New SydadexFile(Me, [file])

        If ExcludedFiles.Contains(sydadexFile.FilePath) Then
            ExcludedFiles.Remove(sydadexFile.FilePath)
        End If

        Me._ProjectFiles.Add(sydadexFile)
        Me.RaiseProjectFilesChanged()
        Me.TrySave()
        Return sydadexFile
    End Function

    ''' <summary>
    ''' The file named by StrategiesFileName; without a name, the first project file that holds
    ''' strategies.
    ''' </summary>
    Public ReadOnly Property StrategiesFile As IO.FileInfo
        Get
            ' StrategiesFileName is a path relative to Carpeta, and the file is returned whether
            ' or not it exists.
            If Not String.IsNullOrEmpty(StrategiesFileName) Then Return Carpeta.Combine(StrategiesFileName)
            Return Me.SydadexFiles.Where(Function(d) d.IsStrategyFile).FirstOrDefault?.FileInfo
        End Get
    End Property

    Public ReadOnly Property StrategyFile As IO.FileInfo
        Get
            Return Me.StrategiesFile
        End Get
    End Property

    ''' <summary>
    ''' Suspends the project-file watchers (the project's own, and that of the file's entry among
    ''' the project's files) so this save is not reported as a change, which would save again;
    ''' OnAfterSave turns them back on. Exclusions whose file no longer exists under Carpeta are
    ''' dropped before the content is written. Iterating a copy lets the loop remove entries.
    ''' </summary>
    Private Sub OnBeforeSave() Implements ISaveable.OnBeforeSave
        FileWatcher.Desactivate()
        _ProjectFiles?.FirstOrDefault(Function(f) f.FileInfo.IsSameFile(ArchivoProyecto))?.FileWatcher.Desactivate()
        For Each deletedFile In ExcludedFiles.ToList
            If Not Carpeta.Combine(deletedFile).Exists Then
                ExcludedFiles.Remove(deletedFile)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Turns back on the same two watchers that OnBeforeSave stopped. The ?. lets a save made
    ''' before the files are scanned go through.
    ''' </summary>
    Public Sub OnAfterSave() Implements ISaveable.OnAfterSave
        FileWatcher.Activate()
        _ProjectFiles?.FirstOrDefault(Function(f) f.FileInfo.IsSameFile(ArchivoProyecto))?.FileWatcher.Activate()
    End Sub

End Class
