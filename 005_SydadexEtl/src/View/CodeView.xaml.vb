' Hosts the editor tabs, opens files into the editor their extension selects, and keeps a
' back/forward history of selected tabs with their line positions. When the user picks a tab, the
' tab control's selection handler writes the read-only TabSeleccionado. Its change callback then
' appends to ListaNavegacion and moves IndiceNavegacion, unless IsNavigating is set. Navegar sets
' that flag while it reselects or reopens a history entry, so moving through history does not
' rewrite it. When the selected tab is closed, the next tab comes from that same history.
Imports Sydadex.Etl.TelviZoModels
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup

Namespace View

    Partial Public Class CodeView

#Region "Atributos"

        ''' <summary>
        ''' Handed to every editor this view creates.
        ''' </summary>
        Private _App As App
        ''' <summary>
        ''' History ordered oldest to newest; entries after IndiceNavegacion are the forward
        ''' history.
        ''' </summary>
        Private ListaNavegacion As _
            New List(Of NavegationReference)

        ''' <summary>
        ''' Current history entry; it becomes -1 whenever the list is emptied, since it is then set
        ''' to Count - 1.
        ''' </summary>
        Private IndiceNavegacion As Integer
        ''' <summary>
        ''' True only while Navegar selects or reopens a tab, so TabSeleccionado_Cambiado leaves the
        ''' history as it is.
        ''' </summary>
        Private IsNavigating As Boolean

#End Region 'Atributos

#Region "Constructor"

        Public Sub New()
            ' Back is enabled when the index is above 0 and forward when it is below Count - 1;
            ' with three entries at index 2, only back is enabled.
            NavegarAtrasCommand = New Comando(Sub() Navegar(IndiceNavegacion - 1),
                                              Function() IndiceNavegacion > 0)
            NavegarAdelanteCommand = New Comando(Sub() Navegar(IndiceNavegacion + 1),
                                                 Function() IndiceNavegacion < ListaNavegacion.Count - 1)
            InitializeComponent()
        End Sub

#End Region 'Constructor

#Region "Propiedades"

#Region "Proyecto"

        ''' <summary>
        ''' Propiedad de dependencia llamada "Proyecto"
        ''' </summary>
        Public Shared ReadOnly ProyectoProperty As _
            DependencyProperty =
            DependencyProperty.Register("Proyecto", GetType(Proyecto), GetType(CodeView),
                    New FrameworkPropertyMetadata _
                        (AddressOf Proyecto_Cambiado))

        ''' <summary>
        ''' Propiedad de CLR para acceder a la propiedad de dependencia "Proyecto" 
        ''' </summary>
        Public Property Proyecto As Proyecto
            Get
                Return DirectCast _
                    (GetValue(ProyectoProperty), Proyecto)
            End Get
            Set(ByVal value As Proyecto)
                SetValue(ProyectoProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Any change of project, including to Nothing, removes every open tab.
        ''' </summary>
        Private Shared Sub Proyecto_Cambiado _
            (ByVal obj As DependencyObject,
             ByVal e As DependencyPropertyChangedEventArgs)
            CType(obj, CodeView).Tabs.Clear()
        End Sub

#End Region 'Proyecto

#Region "TabSeleccionado"

        ''' <summary>
        ''' Propiedad de dependencia de solo lectura llamada "TabSeleccionado"
        ''' </summary>
        Private Shared ReadOnly TabSeleccionadoPropertyKey As DependencyPropertyKey =
            DependencyProperty.RegisterReadOnly _
                ("TabSeleccionado", GetType(TabBase), GetType(CodeView),
                 New FrameworkPropertyMetadata _
                    (AddressOf TabSeleccionado_Cambiado))

        ''' <summary>
        ''' Propiedad de dependencia de public llamada "TabSeleccionado"
        ''' </summary>
        Public Shared ReadOnly TabSeleccionadoProperty As DependencyProperty =
            TabSeleccionadoPropertyKey.DependencyProperty

        ''' <summary>
        ''' Written only by tabControl_SelectionChanged, through TabSeleccionadoPropertyKey.
        ''' </summary>
        Public ReadOnly Property TabSeleccionado As TabBase
            Get
                Return GetValue(TabSeleccionadoProperty)
            End Get
        End Property

        ''' <summary>
        ''' A tab that is not in Items gives an IndexOf of -1.
        ''' </summary>
        Private Sub SelectTab(tab As TabBase)
            Me.tabControl.SelectedIndex = tabControl.Items.IndexOf(tab)
        End Sub

        ''' <summary>
        ''' Keeps the history in step with the selection, then refreshes the command states and
        ''' raises SelectedTabChanged.
        ''' </summary>
        Private Shared Sub TabSeleccionado_Cambiado _
            (obj As DependencyObject,
             e As DependencyPropertyChangedEventArgs)
            With CType(obj, CodeView)
                If Not .IsNavigating Then
                    ' Having no selection wipes the whole history.
                    If e.NewValue Is Nothing Then
                        .ListaNavegacion.Clear()
                    Else
                        ' Selecting a new tab after going back drops the forward entries; with
                        ' [A,B,C] at index 0, selecting D leaves [A,D] at index 1.
                        For Each nav As NavegationReference In .ListaNavegacion.Skip(.IndiceNavegacion + 1).ToList()
                            .ListaNavegacion.Remove(nav)
                        Next
                        ' Stores the caret line of the entry being left, so going back returns to
                        ' that line.
                        .ListaNavegacion.LastOrDefault()?.UpdateLine()
                        .ListaNavegacion.Add(New NavegationReference(e.NewValue))
                    End If
                    .IndiceNavegacion = .ListaNavegacion.Count - 1
                End If
                ' Runs even while navigating, so the buttons follow the index that Navegar has
                ' just set.
                .CheckNavigationEnabled()
                .RaiseSelectedTabChanged(e.NewValue, e.OldValue)
            End With

        End Sub

#End Region 'TabSeleccionado

        ''' <summary>
        ''' Propiedad CLR llamada "App"
        ''' </summary>
        Public Property App As App
            Get
                Return _App
            End Get
            Set(value As App)
                _App = value
            End Set
        End Property

        Public ReadOnly Property Tabs As ItemCollection
            Get
                Return tabControl.Items
            End Get
        End Property

#End Region 'Propiedades

#Region "Métodos Públicos"

        ''' <summary>
        ''' Saves only tabs that are both modified and DebeGuardarse, through the TabViewModelBase
        ''' in their DataContext, then reselects the tab that was current at the start.
        ''' </summary>
        Friend Sub GuardarTodo()

            Dim tabActual = TabSeleccionado

            For Each tab As TabBase In EditoresAbiertos()
                If tab.EstaModificado AndAlso tab.DebeGuardarse() Then
                    CType(tab.DataContext, TabViewModelBase).Guardar()
                End If
            Next

            SelectTab(tabActual)

        End Sub

        ''' <summary>
        ''' Uses the same two flags as GuardarTodo; True as soon as one open tab has both set.
        ''' </summary>
        Public Function AlgunFicheroModificado() As Boolean

            Return EditoresAbiertos().Where(Function(fe) fe.DebeGuardarse AndAlso fe.EstaModificado()).Count <> 0

        End Function

        ''' <summary>
        ''' Every item in Tabs must be a TabBase or Nothing, or DirectCast throws; ToList takes a
        ''' snapshot, so the result does not change when Tabs changes.
        ''' </summary>
        Friend Function EditoresAbiertos() As IEnumerable(Of TabBase)
            Return Tabs.Cast(Of Object)() _
                .Select(Function(t) DirectCast(t, TabBase)) _
                .Where(Function(t) t IsNot Nothing) _
                .Select(Function(t) t) _
                .ToList
        End Function

        ''' <summary>
        ''' Evaluated lazily over the snapshot; it keeps only tabs whose DataContext is of type T.
        ''' </summary>
        Friend Function ViewModels(Of T As TabViewModelBase)() As IEnumerable(Of T)
            Return EditoresAbiertos. _
                     Where(Function(ed) TypeOf ed.DataContext Is T).
                     Select(Function(ed) CType(ed.DataContext, T))
        End Function

        Friend Overloads Sub AbrirFichero(fichero As SydadexFile, numLinea As Integer?)
            AbrirFichero(fichero.FileInfo, numLinea)
        End Sub

        ''' <summary>
        ''' Jumps to the line only when the selected tab ended up being this file's editor. A
        ''' missing file or a started .exe leaves the selection as it was, so no jump happens. A
        ''' Nothing file opens a new temporary tab and jumps in it.
        ''' </summary>
        Friend Overloads Sub AbrirFichero(fi As IO.FileInfo, numLinea As Integer?)
            AbrirFichero(fi)
            If fi Is Nothing OrElse TabSeleccionado Is BuscarEditor(fi) Then
                IrALinea(numLinea)
            End If
        End Sub

        ''' <summary>
        ''' Reuses any existing editor for the file, whatever its kind; otherwise it always creates
        ''' an SDL editor.
        ''' </summary>
        Friend Sub OpenJobEditor(file As IO.FileInfo)

            Dim ed As TabBase = BuscarEditor(file)

            If ed Is Nothing Then
                ed = New FileEditorSDL(file, App)
                Tabs.Add(ed)
            End If

            SelectTab(ed)

        End Sub

        ''' <summary>
        ''' Acts only on a FileEditorBase with a line value; UpdateLayout lays out an editor that
        ''' may have just been added before moving it to the line.
        ''' </summary>
        Private Sub IrALinea(numLinea As Integer?)

            If TabSeleccionado IsNot Nothing AndAlso
                    numLinea IsNot Nothing AndAlso
                    TypeOf TabSeleccionado Is FileEditorBase Then

                Dim sel = CType(TabSeleccionado, FileEditorBase)
                sel.UpdateLayout()
                sel.IrALinea(numLinea.Value)

            End If

        End Sub

        Friend Overloads Sub AbrirFichero(fi As IO.FileInfo)

            If fi Is Nothing Then
                NuevoFicheroTemporal()
                Exit Sub
            End If

            If fi.ExistsNow Then

                ' Executables are started instead of opened in a tab.
                If fi.FileExtension() = FileExtensions.exe Then
                    fi.Start()
                    Exit Sub
                End If

                'Crea nuevo tab
                ' comprueba si el fichero ya esta abierto
                Dim ed As TabBase = BuscarEditor(fi)
                If ed Is Nothing Then
                    'Busca el editor
                    Dim ext As FileExtensions = fi.FileExtension()

                    ' For a .fw file, the editor is chosen by the inner extension: "job.sdl.fw" is
                    ' treated as "job.sdl", which is sdl.
                    If ext = FileExtensions.fw Then
                        ext = fi.FullName.Split(".").AllButLast.Join(".").ToFileInfo.FileExtension
                    End If
                    ' An sdl file opens in the SDL editor only while Ctrl is held; without Ctrl it
                    ' falls through to the SQL editor.
                    If New FileExtensions() {FileExtensions.sdl}.Contains(ext) AndAlso
                            Device.IsControlKeyDown() Then
                        ed = New FileEditorSDL(fi, App)
                    Else
                        ' md files get the markdown editor; every other extension gets the SQL
                        ' editor.
                        Select Case ext
                            Case FileExtensions.md
                                ed = New FileEditorMD(fi, App)
                            Case Else
                                ed = New FileEditorSQL(fi, App)
                        End Select
                    End If

                    Tabs.Add(ed)

                End If

                SelectTab(ed)

            Else
                ' A missing file only shows a message; no tab is created.
                UserInteraction.Box(String.Format(ValmeZo.Language.Literals.FileNotFoundParameter, fi.FullName))
            End If

        End Sub

        ''' <summary>
        ''' An editor with no file backs the temporary tab.
        ''' </summary>
        Friend Sub NuevoFicheroTemporal()
            'Crea tab temporal
            Dim ed As New FileEditorSQL(Nothing, App)
            AddNewTab(ed)
        End Sub

        Friend Sub NewJob(t As Type)
            Dim ed As New FileEditorSDL(t, App)
            AddNewTab(ed)
        End Sub

        Private Sub AddNewTab(tab As TabBase)
            Tabs.Add(tab)
            SelectTab(tab)
        End Sub

        ''' <summary>
        ''' Returns the first tab implementing IFileEditor whose File is the same file as fi, or
        ''' Nothing if no tab matches.
        ''' </summary>
        Public Function BuscarEditor(fi As IO.FileInfo) As TabBase

            Return Tabs.Cast(Of Object)().
                        Select(Function(t) DirectCast(t, TabBase)).Select(Function(t) New With {t, .editor = TryCast(t, IFileEditor)}).
                        Where(Function(a) a.editor IsNot Nothing AndAlso a.editor.File.IsSameFile(fi)).Select(Function(a) a.editor).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Only tabs whose DataContext is a FileViewModel are asked to check for changes on disk.
        ''' </summary>
        Public Sub RevisarModificacionesExternas()

            For Each tab As TabBase In Tabs
                If TypeOf tab.DataContext Is FileViewModel Then
                    CType(tab.DataContext, FileViewModel).RevisarModificacionExterna()
                End If
            Next

        End Sub

#End Region 'Métodos Públicos

#Region "Navegación"

#Region "Atributos"

        Private _NavegarAtrasCommand As Comando
        Private _NavegarAdelanteCommand As Comando

#End Region 'Atributos

#Region "Propiedades"

        Public Property NavegarAtrasCommand As Comando
            Get
                Return _NavegarAtrasCommand
            End Get
            Set(value As Comando)
                _NavegarAtrasCommand = value
            End Set
        End Property

        Public Property NavegarAdelanteCommand As Comando
            Get
                Return _NavegarAdelanteCommand
            End Get
            Set(value As Comando)
                _NavegarAdelanteCommand = value
            End Set
        End Property

#End Region 'Propiedades

#Region "Métodos privados"

        ''' <summary>
        ''' Leaving the newest entry first refreshes its stored line, so going forward later returns
        ''' there. An open target is reselected under IsNavigating. A closed file editor whose file
        ''' still exists is reopened at its stored line. If its file is gone, the entry is removed
        ''' and the index pulled back when it was past that entry. Any other closed tab is skipped
        ''' in the same direction, so going back from 3 to a closed 2 tries 1.
        ''' </summary>
        Private Sub Navegar(indice As Integer)

            If IndiceNavegacion = (ListaNavegacion.Count - 1) AndAlso ListaNavegacion.Count > 0 Then
                ListaNavegacion.Last.UpdateLine()
            End If

            ' indice must be inside the list; for the first call, the commands' CanExecute checks
            ' keep it there.
            Dim ReferenciaNavegacion As NavegationReference = ListaNavegacion(indice)

            If Tabs.Contains(ReferenciaNavegacion.Tab) Then

                IsNavigating = True
                IndiceNavegacion = indice
                SelectTab(ReferenciaNavegacion.Tab)
                IrALinea(ReferenciaNavegacion.Line)
                IsNavigating = False

            Else

                If TypeOf ReferenciaNavegacion.Tab Is FileEditorBase Then
                    Dim tabFileEditor As FileEditorBase = ReferenciaNavegacion.Tab
                    If tabFileEditor.File IsNot Nothing AndAlso tabFileEditor.File.Exists Then
                        IsNavigating = True
                        IndiceNavegacion = indice
                        AbrirFichero(tabFileEditor.File, ReferenciaNavegacion.Line)
                        IsNavigating = False
                    Else
                        If IndiceNavegacion > indice Then
                            IndiceNavegacion = indice
                        End If
                        ListaNavegacion.Remove(ReferenciaNavegacion)
                    End If
                Else
                    ' At either end of the list nothing more is tried, and the index stays where
                    ' it was.
                    If IndiceNavegacion > indice AndAlso indice > 0 Then
                        Navegar(indice - 1)
                    ElseIf IndiceNavegacion < indice AndAlso indice < ListaNavegacion.Count - 1 Then
                        Navegar(indice + 1)
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Makes bound buttons re-query the CanExecute functions after the index or the list has
        ''' changed.
        ''' </summary>
        Private Sub CheckNavigationEnabled()
            NavegarAtrasCommand.RaiseCanExecuteChanged()
            NavegarAdelanteCommand.RaiseCanExecuteChanged()
        End Sub

#End Region 'Métodos privados

#Region "Eventos"

        Friend Event SelectedTabChanged(ByVal newSelected As TabBase, ByVal oldSelected As TabBase)
        Private Sub RaiseSelectedTabChanged(newSelected As TabBase, oldSelected As TabBase)
            RaiseEvent SelectedTabChanged(newSelected, oldSelected)
        End Sub
#End Region 'Eventos

#Region "Controladores de eventos"

        Private Sub tabControl_SelectionChanged _
            (ByVal sender As Object,
             ByVal e As DevExpress.Xpf.Core.TabControlSelectionChangedEventArgs) Handles tabControl.SelectionChanged

            ' The only place where TabSeleccionado is set.
            SetValue(TabSeleccionadoPropertyKey, e.NewSelectedItem)

        End Sub

        Private Sub OnTabClosed(sender As Object, e As DevExpress.Xpf.Core.TabControlTabRemovingEventArgs) Handles tabControl.TabRemoving
            ' Closing the selected tab moves the selection to the next forward entry first, then
            ' to back entries nearest first; with [A,B,C,D] at B, the order is C, D, A.
            If TabSeleccionado Is e.Item Then
                Dim ColaNavegacion = ListaNavegacion.Skip(IndiceNavegacion + 1).Concat(ListaNavegacion.Take(IndiceNavegacion).Reverse())
                For Each tab As TabBase In ColaNavegacion.Select(Function(nav) nav.Tab).ToList
                    If tab IsNot e.Item AndAlso Tabs.Contains(tab) Then
                        SelectTab(tab)
                        Exit For
                    End If
                Next
            End If
        End Sub

#End Region 'Controladores de eventos

#Region "Interno"
        ''' <summary>
        ''' One history entry: a tab, plus the line its caret was on for file editors.
        ''' </summary>
        Private Class NavegationReference

            Public ReadOnly Tab As TabBase
            Public Line As Integer?

            Public Sub New(nuevoTab As TabBase)
                Me.Tab = nuevoTab
                UpdateLine()
            End Sub

            Public Sub UpdateLine()
                If TypeOf Tab Is FileEditorBase Then
                    ' Stores Position.Y + 1, the form later passed to IrALinea; other tabs keep
                    ' Line as Nothing, so IrALinea does nothing for them.
                    Line = CType(Tab, FileEditorBase).Editor.Position.Y + 1
                End If
            End Sub


            Public Overrides Function ToString() As String
                Return $"{MyBase.ToString}: Line: {Line}; Tab: {Tab?.ToString}"
            End Function

        End Class
#End Region

#End Region 'Navegación

        Private Sub CodeView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            ' Ctrl+F4 closes the selected tab and marks the key as handled.
            If Device.IsControlKeyDown AndAlso e.Key = Key.F4 AndAlso TabSeleccionado IsNot Nothing Then
                TabSeleccionado.Cerrar()
                e.Handled = True
            End If
        End Sub
    End Class

End Namespace
