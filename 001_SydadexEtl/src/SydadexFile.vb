' Represents one file of a Proyecto, kept as a path relative to the project folder, and turns its
' text into parsed instructions and typed statement wrappers such as tables, views, procedures and
' selects. Parsing is lazy and cached: Instrucciones parses once, and GetInstrucciones builds and
' caches wrappers per type under a lock. A FileSystemWatcher on the file clears every cache
' through ClearInstructions when the file changes, then notifies the project. Project must be set
' before FilePath, because the path setter arms the watcher through FileInfo, which needs the
' project folder.
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports ValmeZo
Imports Sydadex.Sql

Public Class SydadexFile
    Implements IFile

#Region "Archivo Sydadex"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Project is assigned first because setting FilePath calls ActualizarWatcher, and FileInfo
    ''' stays Nothing until Project has a folder.
    ''' </summary>
    Public Sub New(p As Proyecto, fi As IO.FileInfo)
        Project = p
        FilePath = p.Carpeta.RutaRelativa(fi)
    End Sub
    <Parent>
    Public Property Project As Proyecto

    Friend WithEvents FileWatcher As New IO.FileSystemWatcher

    Public Property FilePath As String Implements IFile.FilePath
        Get
            Return _FilePath
        End Get
        Set(value As String)
            _FilePath = value
            ActualizarWatcher()
        End Set
    End Property
    Private _FilePath As String

    ''' <summary>
    ''' Points the watcher at this single file in its directory and starts it, but only when the
    ''' file resolves and exists now. During tests it stays off unless TestActiveWatcher is set.
    ''' Calling it again re-targets the same watcher.
    ''' </summary>
    Friend Sub ActualizarWatcher()
        If FileInfo IsNot Nothing AndAlso
           ExistsNow(FileInfo) AndAlso
           Not (CurrentDomain.IsTesting AndAlso Not TestActiveWatcher) Then
            Me.FileWatcher.Path = FileInfo.DirectoryName
            FileWatcher.Filter = FileInfo.Name
            FileWatcher.NotifyFilter = IO.NotifyFilters.CreationTime Or
                                       IO.NotifyFilters.DirectoryName Or
                                       IO.NotifyFilters.FileName Or
                                       IO.NotifyFilters.LastAccess Or
                                       IO.NotifyFilters.LastWrite
            FileWatcher.EnableRaisingEvents = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilt on each read from the project folder and FilePath, so it follows changes to either.
    ''' It is Nothing when there is no project or no folder.
    ''' </summary>
    Public ReadOnly Property FileInfo As IO.FileInfo
        Get
            Dim d = Project?.Carpeta
            If d Is Nothing Then Return Nothing
            Return d.Combine(Me.FilePath)
        End Get
    End Property

    ''' <summary>
    ''' Nothing when FileInfo is Nothing or the file does not exist. The Long length is converted
    ''' with CType, which throws OverflowException above Int32.MaxValue.
    ''' </summary>
    Public ReadOnly Property FileSize As Int32?
        Get
            Return If(FileInfo?.Exists, CType(FileInfo.Length, Int32?), Nothing)
        End Get
    End Property

    Public ReadOnly Property FileLastWriteTime As Date?
        Get
            Return If(FileInfo?.Exists, CType(FileInfo.LastWriteTime, Date?), Nothing)
        End Get
    End Property

    Public ReadOnly Property FileCreationTime As Date?
        Get
            Return If(FileInfo?.Exists, CType(FileInfo.CreationTime, Date?), Nothing)
        End Get
    End Property


#End Region

#Region "Propiedades del contenido"

    ''' <summary>
    ''' Raw parse of the file body with the YAML header removed, without the project's strategies or
    ''' variable replacements. It is cached until ClearInstructions.
    ''' </summary>
    Private ReadOnly Property FileInstructions As IEnumerable(Of IInstruccion)
        Get
            If _FileInstructions Is Nothing Then _FileInstructions =
                FileInfo.RemoveYamlHeader(Nothing).ToInstructions
            Return _FileInstructions
        End Get
    End Property
    Private _FileInstructions As IEnumerable(Of IInstruccion)
    Public ReadOnly Property HasErrors As Boolean
        Get
            ' Excepcion is set only while Instrucciones is being read, so a parse error shows here
            ' only after Instrucciones has been read.
            Return Not FileInfo.ExistsNow() OrElse Excepcion IsNot Nothing
        End Get
    End Property
    Friend Excepcion As Exception

    ''' <summary>
    ''' Why HasErrors is True: the file is missing, or the message of its parse error. Nothing
    ''' when the file has no errors.
    ''' </summary>
    Public ReadOnly Property [Error] As String
        Get
            If Not FileInfo.ExistsNow() Then Return String.Format(Language.Literals.FileNotFoundParameter, FilePath)
            Return Excepcion?.Message
        End Get
    End Property

    Public ReadOnly Property Instrucciones As IEnumerable(Of IInstruccion)
        Get
            ' A missing file returns an empty list without caching it, so a later read parses the
            ' file once it appears. A parse failure instead caches an empty list, which stays
            ' until ClearInstructions.
            If _Instrucciones Is Nothing Then
                If Not ExistsNow(FileInfo) Then Return {}
                Me.ActualizarWatcher()
                Dim h = 0
                Try
                    ' Each statement's location, and a parse error's, names this file and counts its lines from the
                    ' file's top (the YAML header's lines too), so it can be opened from there.
                    Dim t = IO.File.ReadAllText(FileInfo.FullName) : h = t.Substring(0, t.Length - t.RemoveYamlHeader.Length).Count(Function(c) c = vbLf)
                    Dim sf = Me.Project?.StrategiesFile
                    ' Other files are parsed against the project's strategies file, if any, with
                    ' the active environment's variables replaced, as in Proyecto.GetInstructions
                    ' (so a flow's deploy sends what the project's deploy sends). A strategy file is
                    ' parsed on its own, so it is never applied to itself.
                    If Not IsStrategyFile And Project IsNot Nothing Then
                        ' Replacements run on the text before parsing, with Nothing as the
                        ' variables when no environment is active. AllInstructions includes nested
                        ' instructions, so every location in the file gets shifted below.
                        Dim i = FileInfo.RemoveYamlHeader().ApplyReplacements(Project.EntornoActivo?.Variables).ToInstructions(sf)
                        _Instrucciones = i.AllInstructions.ToList
                    Else
                        _Instrucciones = FileInstructions.AllInstructions
                    End If
                    _Instrucciones.ForEach(Sub(ins) If ins.Location IsNot Nothing Then ins.Location.File = FileInfo : ins.Location.LineNumber += h : ins.Location.EndLine += h)
                    Excepcion = Nothing
                Catch ex As Exception
                    ' Only a SyntaxErrorException carries a location. It is shifted by the same
                    ' header count so the reported error line matches the file.
                    Dim l = TryCast(ex, SyntaxErrorException)?.Location
                    If l IsNot Nothing Then l.LineNumber += h : l.EndLine += h
                    Excepcion = ex
                    _Instrucciones = {}
                End Try
            End If
            Return _Instrucciones
        End Get
    End Property
    Private _Instrucciones As IEnumerable(Of IInstruccion)

    ''' <summary>
    ''' Top-level instructions only, meaning those with no Parent.
    ''' </summary>
    Public ReadOnly Property InstruccionesPadre As IEnumerable(Of IInstruccion)
        Get
            Return Instrucciones.
                Where(Function(i) i.Parent Is Nothing).
                ToList
        End Get
    End Property

    ''' <summary>
    ''' Cache of wrappers per requested type, filled by GetInstructionsInternal. It is also the lock
    ''' object that guards the cache.
    ''' </summary>
    Private DicInstrucciones As New Dictionary(Of Type, IEnumerable(Of StatementInfo))

    Friend Function Tablas() As IEnumerable(Of Tabla)
        Return GetInstrucciones(Of Tabla)()
    End Function
    Public ReadOnly Property Vistas As IEnumerable(Of Vista)
        Get
            Return GetInstrucciones(Of Vista)()
        End Get
    End Property
    Friend Function Procedures() As IEnumerable(Of Procedimiento)
        Return GetInstrucciones(Of Procedimiento)()
    End Function

    ''' <summary>
    ''' Searches tables, then views, then procedures, then functions, and returns the first match,
    ''' so a table wins over a view with the same name.
    ''' </summary>
    Public Function Buscar(name As String) As StatementInfo
        Dim p As StatementInfo
        p = Buscar(Of Tabla)(name)
        If p Is Nothing Then p = Buscar(Of Vista)(name)
        If p Is Nothing Then p = Buscar(Of Procedimiento)(name)
        If p Is Nothing Then p = Buscar(Of Funcion)(name)
        Return p
    End Function

#Region "Funcion que cachea los elementos"
    ''' <summary>
    ''' Compares names with EsIgualA and returns the first match, or Nothing when there is none.
    ''' </summary>
    Friend Function Buscar(Of T As StatementInfo)(name As String) As StatementInfo
        Return Me.
            GetInstrucciones(Of T)().
            Where(Function(i) i.Name.EsIgualA(name)).
            FirstOrDefault()
    End Function


    ''' <summary>
    ''' Builds wrappers by reflection. The type's TipoCreateAttribute lists which instruction types
    ''' belong to it, and the type must have a constructor taking (SydadexFile, IStatement).
    ''' </summary>
    Private Function GetInstructionsInternal(Of T As {StatementInfo})() As IEnumerable(Of T)
        Dim tipo As Type = GetType(T)
        If Not DicInstrucciones.ContainsKey(tipo) Then
            'Busco el atributo del tipo para poder obtener las diferentes instrucciones
            Dim att As TipoCreateAttribute = tipo.GetAttribute(Of TipoCreateAttribute)
            'Busco el constructor para poder instanciar el nuevo objeto
            Dim ctor = tipo.GetConstructor({GetType(SydadexFile), GetType(IStatement)})
            'Realizo una consulta en la instrucciones del archivo en busca de todas las instrucciones 
            '    del tipo actual para disparar el contructor e ir agregando instancias a una colección
            Dim li = Instrucciones.
                    Where(Function(i) att.Contains(i.Type)).
                    Select(Function(i) CType(ctor.Invoke({Me, i}), StatementInfo)).
                    ToList
            ' Tables also come from the ETL loads of procedures: either an explicit CreateTable,
            ' or a table implied by AddCreateTable. The call for Procedimiento re-enters the lock
            ' on the same thread, which Monitor allows.
            If tipo Is GetType(Tabla) Then
                Dim etlS = Me.GetInstructionsInternal(Of Procedimiento)().SelectMany(Function(p) p.Loads)
                For Each etl As IEtlStatement In etlS
                    If etl.CreateTable IsNot Nothing Then
                        li.Add(New Tabla(Me, CType(etl.CreateTable, IInstruccion)))
                    ElseIf etl.AddCreateTable Then
                        li.Add(New Tabla(Me, etl))
                    End If
                Next
            End If
            DicInstrucciones.Add(tipo, li)
        End If
        Return DicInstrucciones(tipo).Cast(Of T)
    End Function

    ''' <summary>
    ''' Because this is an iterator, the lock is taken at the first MoveNext rather than at the
    ''' call, and is held only while the list is fetched or built. Enumeration of the cached list
    ''' happens outside the lock.
    ''' </summary>
    Public Iterator Function GetInstrucciones(Of T As {StatementInfo})() As IEnumerable(Of T)
        Dim l As IEnumerable(Of T) = Nothing
        SyncLock DicInstrucciones
            l = Me.GetInstructionsInternal(Of T)
        End SyncLock
        For Each i In l
            Yield i
        Next
    End Function
#End Region

#End Region

#Region "Propiedades de detalle del archivo"

    ''' <summary>
    ''' Only SQL files that are not strategy files are deployed.
    ''' </summary>
    Public Function EsDeployable() As Boolean
        Return EsSql(FileInfo) AndAlso
               Not IsStrategyFile
    End Function

    ''' <summary>
    ''' Every watcher event clears the caches before the project is notified, so handlers that read
    ''' this file reparse it. FileSystemWatcher raises these events on a thread-pool thread.
    ''' </summary>
    Private Sub watcher_Changed(sender As Object, e As System.IO.FileSystemEventArgs) Handles FileWatcher.Changed, FileWatcher.Deleted, FileWatcher.Created, FileWatcher.Renamed
        ClearInstructions()
        Project.RaiseProjectFilesChanged()
    End Sub
    ''' <summary>
    ''' _IsStrategyFile is reset too, because it is computed from the file's content.
    ''' </summary>
    Friend Sub ClearInstructions()
        Me.DicInstrucciones.Clear()
        Me._FileInstructions = Nothing
        Me._Instrucciones = Nothing
        _IsStrategyFile = Nothing
    End Sub


    Public Overrides Function ToString() As String
        Return FilePath
    End Function

#End Region

#Region "Propiedades de la edición"
    Public ReadOnly Property Selects As IEnumerable(Of SentenciaSelect)
        Get
            Return Me.GetInstrucciones(Of SentenciaSelect)()
        End Get
    End Property

    ''' <summary>
    ''' True when any select statement in the file refers to name.
    ''' </summary>
    Public Function ContieneReferenciaA(name As String) As Boolean
        Return Me.Selects.
            Where(Function(s) s.ContieneReferenciaA(name)).
            Count <> 0
    End Function

#End Region

#Region "Fachada a proyecto para mantener situacion"
    Public Event Deleted As EventHandler

    Public Event Excluded As EventHandler


    ''' <summary>
    ''' Exclude runs first, so Excluded fires even when the delete fails. Deleted fires only if the
    ''' file is gone afterwards.
    ''' </summary>
    Public Sub Delete()
        Exclude()
        FileInfo.TryDelete
        If Not FileInfo.ExistsNow Then
            RaiseEvent Deleted(Me, EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' The watcher is deactivated before the project drops the file, and Excluded is raised last.
    ''' </summary>
    Public Sub Exclude()
        FileWatcher.Desactivate
        Project.ExcludeFile(Me)
        RaiseEvent Excluded(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Matches FilePath against the project's excluded list using EsEquivalente.
    ''' </summary>
    Public ReadOnly Property IsExcluded As Boolean
        Get
            Return Project.ExcludedFiles.
                Any(Function(f) f.EsEquivalente(Me.FilePath))
        End Get
    End Property
#End Region

#Region "Propiedades para detectar consitencia"

    ''' <summary>
    ''' Schema of the first table, or of the first procedure when there is no table or the table has
    ''' no schema.
    ''' </summary>
    Public ReadOnly Property SchemaName As String
        Get
            Return If(Me.Tablas.FirstOrDefault?.MainIdentifier?.Schema,
                      Me.Procedures.FirstOrDefault?.MainIdentifier?.Schema)
        End Get
    End Property

    ''' <summary>
    ''' True only when the file has procedures and no tables or views. Tablas includes tables
    ''' created by ETL loads, so a procedure that loads into a created table means the file is not a
    ''' workflow.
    ''' </summary>
    Public ReadOnly Property EsWorkflow As Boolean
        Get
            Return Me.Procedures.Count <> 0 And
            Me.Tablas.Count = 0 And
            Me.Vistas.Count = 0
        End Get
    End Property
    ''' <summary>
    ''' A file is a strategy file when its raw parse contains any IfSchema or IfNotExists
    ''' instruction. A parse failure counts as False. The result is cached in the nullable field
    ''' until ClearInstructions.
    ''' </summary>
    Public ReadOnly Property IsStrategyFile As Boolean
        Get
            If _IsStrategyFile.IsNull Then
                Try
                    _IsStrategyFile = FileInstructions _
                        .Any(
                            Function(instruction As IInstruccion) instruction.Type.IsIn({InstructionType.IfSchema, InstructionType.IfNotExists})
                           )
                Catch ex As Exception
                    _IsStrategyFile = False
                End Try
            End If
            Return _IsStrategyFile.Value
        End Get
    End Property

    Private _IsStrategyFile As Boolean?

#End Region

#Region "Test"

    ''' <summary>
    ''' Lets tests turn on real file watching, which ActualizarWatcher otherwise skips while the
    ''' domain is testing.
    ''' </summary>
    Friend Shared TestActiveWatcher As Boolean = False

#End Region

End Class
