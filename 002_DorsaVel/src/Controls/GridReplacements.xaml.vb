' Shows a list of Replacement items in a data grid and lets the user add, edit and remove them
' through three commands, two of which open a PanelReplacement window. Replacements is a
' dependency property whose change callback swaps the assigned list for its SydadexClone while
' UseClonedList is true, which is the default, so the grid works on that list instead of the
' caller's. Each change path ends in Actualizar, which refreshes the grid and raises Changed.
' Selection changes make the edit and remove commands re-check whether they are enabled.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports Sydadex.Sql
Imports ValmeZo.Language

Namespace Controls
Partial Public Class GridReplacements
    Public Event Changed As EventHandler
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets a collection used to generate the datagrid content
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shared ReadOnly ReplacementsProperty As DependencyProperty = DependencyProperty.Register("Replacements", GetType(List(Of Replacement)), GetType(GridReplacements), New FrameworkPropertyMetadata(New List(Of Replacement)(), AddressOf OnReplacementsPropertyChanged))
    Public Property Replacements As List(Of Replacement)
        Get
            Return GetValue(ReplacementsProperty)
        End Get
        Set(ByVal value As List(Of Replacement))
            SetValue(ReplacementsProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Holds the list produced by SydadexClone; the change callback compares Replacements against
    ''' it to tell its own reassignment apart from an outside one.
    ''' </summary>
    <Description(GetType([Literals]), "GetsOrSetsACollectionUsedToGenerateTheDatagridContent")>
    <Category("Replacements")>
    Dim _Replacements As List(Of Replacement)
    Private Shared Sub OnReplacementsPropertyChanged(ByVal dg As GridReplacements, ByVal e As DependencyPropertyChangedEventArgs)
        ' Setting Replacements on the last line re-enters this callback, but by then Replacements
        ' Is _Replacements, so the condition fails and the recursion stops after one round.
        If dg.UseClonedList AndAlso dg.Replacements IsNot dg._Replacements Then
            ' With UseClonedList, the grid keeps the result of SydadexClone instead of the
            ' caller's list, and edits go to that list.
            dg._Replacements = dg.Replacements.SydadexClone
            dg.Replacements = dg._Replacements
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a collection of datagrid columns
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <Description(GetType([Literals]), "GetsACollectionOfDatagridColumns")>
    <Category("Columns")>
    Public ReadOnly Property Columns As ObservableCollection(Of DataGridColumn)
        Get
            Return Me.DataGridVariables.Columns
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Indicates whether variable modifications are made directly on the list or in a copy
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <Description(GetType([Literals]), "IndicatesWhetherVariableModificationsAreMadeDirectlyOnTheListOrInACopy")>
    <Category("Columns")>
    Public Property UseClonedList As Boolean = True

    Private Function VariableSeleccionada() As Replacement
        Return DataGridVariables.SelectedValue
    End Function
    Public Property AnadirCommand As New Comando(Sub() AnadirVariable)
    ''' <summary>
    ''' Edit and remove are enabled only while a row is selected; DataGridVariables_SelectionChanged
    ''' makes both commands re-check this.
    ''' </summary>
    Public Property EditarCommand As New Comando(Sub() EditarVariable, Function() VariableSeleccionada() IsNot Nothing)
    Public Property EliminarCommand As New Comando(Sub() EliminarVariable, Function() VariableSeleccionada() IsNot Nothing)

    Private Sub AnadirVariable()
        Dim Replacement = New Replacement
        ' The panel also receives the current list; the new item is added only if it passes
        ' IsValid after the panel returns, otherwise the list is left untouched.
        Paneles.VentanaBase.MostrarVentana(New Paneles.PanelReplacement(Replacement, Replacements))
        If Replacement.IsValid Then
            ' Assigning a new list runs the change callback, which may swap it for a clone; Add
            ' then goes to whichever list Replacements returns afterwards.
            If Replacements Is Nothing Then Replacements = New List(Of Replacement)
            Replacements.Add(Replacement)
            Actualizar()
        End If
    End Sub
    Private Sub EditarVariable()
        If VariableSeleccionada() Is Nothing Then Exit Sub
        Paneles.VentanaBase.MostrarVentana(New Paneles.PanelReplacement(VariableSeleccionada(), Replacements))
        ' Actualizar runs whatever the panel did, so the row is redrawn even when the item was
        ' changed in place.
        Actualizar()
    End Sub
    Private Sub EliminarVariable()
        If VariableSeleccionada() Is Nothing Then Exit Sub
        Replacements.Remove(VariableSeleccionada)
        Actualizar()
    End Sub

    Private Sub Actualizar()
        ' A List raises no change notifications, so Items.Refresh is what makes added, removed or
        ' edited rows appear.
        Me.DataGridVariables.Items.Refresh()
        RaiseEvent Changed(Me, EventArgs.Empty)
        Me.Replacements = Me.Replacements
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Gives each instance its own list; otherwise all instances would share the single list
        ' created as the metadata default.
        Me.SetCurrentValue(ReplacementsProperty, New List(Of Replacement)())
        Me.ColumnaClave.Header = [Literals].Key
        Me.ColumnaValor.Header = [Literals].Value
    End Sub

    Private Sub DataGridVariables_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGridVariables.SelectionChanged
        Me.EditarCommand.RaiseCanExecuteChanged()
        Me.EliminarCommand.RaiseCanExecuteChanged()
    End Sub
End Class
End Namespace
