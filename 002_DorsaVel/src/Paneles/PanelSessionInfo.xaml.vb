' Shows the recorded session log as a tree and lets the user drill into timing statistics for one
' entry. NodeSessionInformationRoot and NodeSessionInformation build the tree from
' SessionInformation.AllItems, linking children by their Parent reference. Double-clicking an
' entry that has categories calls SelectSessionInfo. Each later double-click on a category, name
' or item fills the next list and raises the depth counter, which BackCommand lowers again. The
' panel can also copy the whole log as indented text and clear it.
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DevExpress.Xpf.Grid.Hierarchy
Imports DevExpress.Xpf.Ribbon
Imports System.Threading
Imports System.Windows

Namespace Paneles
    Public Class PanelSessionInfo
        Inherits PanelBase

        Public Property SelectedView As PanelSessionInfoViews
        Public Property Categories As IEnumerable(Of LogGroupViewModel)
        Public Property Names As IEnumerable(Of LogGroupViewModel)
        Public Property Items As IEnumerable(Of LogTimeViewModel)
        Public Property SelectedHierarchy As IEnumerable(Of LogTimeViewModel)

        ''' <summary>
        ''' Drill-down level: 0 is the tree, then categories, names, items and one item's parent
        ''' chain, each step adding one. Commands change _Deep directly, and the Deep setter ignores
        ''' assignments.
        ''' </summary>
        Private _Deep As Integer = 0
        Public Property Deep As Integer
            Get
                Return _Deep
            End Get
            Set(value As Integer)
            End Set
        End Property


        ''' <summary>
        ''' Private, so the panel is only created through Show. The root node needs Me, so it is
        ''' attached after InitializeComponent has created treeView.
        ''' </summary>
        Private Sub New()
            MyBase.New(Literals.SessionInformation)

            Me.InitializeComponent()
            Me.treeView.NodoPadre = New NodeSessionInformationRoot(Me)
            Me.StartSize = New Size(770, 670)

            Me.DataContext = New Clon(Me)
            Me.AcceptIconVisible = False
            Me.MostrarBtnCancelar = False
        End Sub

        Friend Sub SelectSessionInfo(item As SessionInformationItem)
            ' Each category's Percentaje is measured against the whole entry's duration in
            ' milliseconds. ToList fixes the instances the list shows.
            Me.Categories = item.LogCategories.Select(Function(cat) New LogGroupViewModel(cat, item.Duration.TotalMilliseconds)).ToList()
            Me._Deep += 1

            Me.NotifySomePropertiesMightHaveChanged()
        End Sub

        ''' <summary>
        ''' Enabled only while Deep is above zero.
        ''' </summary>
        Public ReadOnly Property BackCommand As New Comando(Sub() Me._Deep -= 1, Function() Me.Deep > 0)
        ''' <summary>
        ''' The guards accept only the expected view-model type, so the handlers can take typed
        ''' parameters.
        ''' </summary>
        Public ReadOnly Property CategoryDoubleClickCommand As New Comando(AddressOf OnCategoryDoubleClick, Function(item) TypeOf item Is LogGroupViewModel)
        Public ReadOnly Property NameDoubleClickCommand As New Comando(AddressOf OnNameDoubleClick, Function(item) TypeOf item Is LogGroupViewModel)
        Public ReadOnly Property ItemDoubleClickCommand As New Comando(AddressOf OnItemDoubleClick, Function(item) TypeOf item Is LogTimeViewModel)
        Public ReadOnly Property CopyAsTextCommand As New Comando(AddressOf CopyAsText)
        Public ReadOnly Property ClearLogsCommand As New Comando(AddressOf ClearLogs)

        Private Sub ClearLogs()
            SessionInformation.Clear()
            _Deep = 0
            ' Rebuilds the tree from the now empty AllItems, after the depth has been reset to the
            ' tree level.
            treeView.NodoPadre.Actualizar()
        End Sub

        Private Sub CopyAsText()
            If Not SessionInformation.AllItems.Any() Then Return
            ' The first item's thread is the reference. Lines from any other thread get '*' after
            ' the timestamp.
            Dim mainThreadId = SessionInformation.AllItems.First().ThreadId
            ' Each line is timestamp, mark, tab, four spaces per Level, description and, for
            ' finished items, the duration. A level 2 item gets eight spaces of indent.
            Dim text = SessionInformation.AllItems.Select(Function(item) CStr(item.StartTime.ToIsoFormatWithMilliseconds & IIf(item.ThreadId = mainThreadId, " ", "*") & vbTab & New String(" "c, item.Level * 4) & item.Description & " " & IIf(item.EndTime.HasValue, String.Format(Literals.ParenthesesParameterMs, item.Duration.TotalMilliseconds.ToString("N0")), String.Empty))).JoinLines()
            SystemClipboard.Copy(text)
        End Sub

        Private Sub OnCategoryDoubleClick(category As LogGroupViewModel)
            Me.Names = category.LogNames.ToList()
            Me._Deep += 1
        End Sub

        Private Sub OnNameDoubleClick(name As LogGroupViewModel)
            ' Left as a lazy query, so new LogTimeViewModel objects are made each time the list is
            ' enumerated.
            Me.Items = name.LogItems.Select(Function(item) New LogTimeViewModel(item))
            Me._Deep += 1
        End Sub

        Private Sub OnItemDoubleClick(item As LogTimeViewModel)
            Dim hierarchy = New List(Of LogTimeViewModel)
            Dim actual = item.LogTime
            Dim level As Integer = 0

            ' Walks from the clicked entry up to the root. For an entry with a parent and
            ' grandparent, levels 0, 1 and 2 indent names by 0, 7 and 14 spaces.
            While Not actual Is Nothing
                hierarchy.Add(New LogTimeViewModel(actual, level))
                actual = actual.Parent
                level += 1
            End While

            Me.SelectedHierarchy = hierarchy
            Me._Deep += 1
        End Sub


        Public Shared Sub Show()
            VentanaBase.MostrarVentana(New PanelSessionInfo)
        End Sub

        Public Class LogGroupViewModel
            Inherits ViewModel(Of LogGroup)

            <ModelProperty> Public Property Category As String
            <ModelProperty> Public Property Name As String
            <ModelProperty> Public Property Duration As Double
            <ModelProperty> Public Property TotalDuration As Double
            <ModelProperty> Public Property Count As Integer
            Public ReadOnly Property AvgDuration As Double
            Public ReadOnly Property Percentaje As Double

            Public ReadOnly Property LogNames As IEnumerable(Of LogGroupViewModel)
                Get
                    ' Rebuilt on every read. Each child's Percentaje is relative to this group's
                    ' Duration.
                    Return Me.Model.LogNames.Select(Function(log) New LogGroupViewModel(log, Me.Duration))
                End Get
            End Property

            Public ReadOnly Property LogItems As IEnumerable(Of LogTime)
                Get
                    Return Me.Model.Items
                End Get
            End Property

            Public Sub New(group As LogGroup, parentGroupDuration As Double)
                MyBase.New(group, True)
                ' Duration and Count are read right after the base call, so they already hold the
                ' group's values. Duration 50, Count 5 and parent 200 give AvgDuration 10 and
                ' Percentaje 0.25, a fraction. A zero Count or parent duration gives infinity or
                ' NaN, not an exception.
                Me._AvgDuration = Me.Duration / Me.Count
                Me._Percentaje = Me.Duration / parentGroupDuration

            End Sub
        End Class

        Public Class LogTimeViewModel
            Public ReadOnly Property Name As String
            Public ReadOnly Property Duration As Double
            Public ReadOnly Property TotalDuration As Double
            Friend ReadOnly LogTime As LogTime

            Public Sub New(log As LogTime)
                Me.LogTime = log
                Me._Name = log.Name
                Me._Duration = log.Duration.TotalMilliseconds
                Me._TotalDuration = log.TotalDuration.TotalMilliseconds
            End Sub

            Public Sub New(log As LogTime, level As Integer)
                Me.New(log)
                Me._Name = New String(" "c, level * 7) & Me.Name
            End Sub
        End Class
    End Class

    Friend Class NodeSessionInformation
        Inherits Nodo

        Public ReadOnly Property Item As SessionInformationItem
        Private ReadOnly Panel As PanelSessionInfo

        Public Sub New(item As SessionInformationItem, p As PanelSessionInfo)
            Me.Item = item
            Me.Panel = p

            Dim durationText = IIf(item.EndTime.HasValue, String.Format(Literals.ParenthesesParameterMs, item.Duration.TotalMilliseconds.ToString("N0")), String.Empty)
            Dim description = item.Description
            ' This compares against the thread building the node, not the first item's thread as
            ' CopyAsText does, so the '*' marks can differ.
            Dim threadMark = IIf(item.ThreadId = Thread.CurrentThread.ManagedThreadId, " ", "*")
            Me.Texto = $"{threadMark}{description} {durationText}"
            Me.ToolTip = String.Concat(item.StartTime.ToIsoFormatWithMilliseconds, threadMark, vbTab, description, " ", durationText)
            ' Only entries with categories get the bug icon and the double-click that opens their
            ' statistics.
            If item.LogCategories.IsNullOrEmpty Then
                Me.Icono = Recursos.BitmapImage("/Resources/img/16x16/information2.png")
            Else
                Me.Icono = Recursos.BitmapImage("/Resources/img/16x16/bug_yellow.png")
                Me.ComandoDobleClick = Me.SelectItemOnPanel
            End If
            ' Children are the items whose Parent is this exact item. They use the same node type,
            ' so the tree recurses to any depth.
            Me.ObtenedorHijos = Function() SessionInformation.AllItems.Where(Function(subItem) subItem.Parent Is item)
            Me.ConstructorNodos = Function(itm) New NodeSessionInformation(itm, p)
            Me.AutoLeerHijos = True
            Me.AutoExpandir = True

        End Sub


        Public ReadOnly Property SelectItemOnPanel As New Comando(Sub() Me.Panel.SelectSessionInfo(Me.Item))
    End Class

    Friend Class NodeSessionInformationRoot
        Inherits Nodo

        Private MainThreadId As Integer

        Public Sub New(p As PanelSessionInfo)
            ' The root itself is hidden. Its children are the items with no parent.
            MostrarComoPadre = False
            ObtenedorHijos = Function() SessionInformation.AllItems.Where(Function(item) item.Parent Is Nothing)
            ConstructorNodos = Function(item) New NodeSessionInformation(item, p)
            AutoLeerHijos = True
        End Sub

    End Class
End Namespace
