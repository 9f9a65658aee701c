Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Controls

Namespace Paneles
''' <summary>
''' Chooses and edits a data source: a list of the offered source types and, below it, the editor of the
''' chosen type (SQL Server, SQL Server file, generic ODBC/OLE DB, named connection). Select returns the
''' edited copy when accepted, and the starting value (DefaultValue, possibly Nothing) when cancelled.
''' </summary>
Public Class PanelDataSource
    Inherits PanelBase

    ''' <summary>
    ''' Every source type the panel can edit, in the order offered.
    ''' </summary>
    Public Shared ReadOnly Property AllDataSourceTypes As IEnumerable(Of Type) = {GetType(DatasourceSqlServer), GetType(DatasourceSqlServerFile), GetType(DatasourceGeneric), GetType(DatasourceNamed)}

    Private ReadOnly Options As PanelDataSourceOptions
    Private ReadOnly Tipos As New ComboBox With {.Margin = New Thickness(2)}
    Private ReadOnly Nombre As New TextBox With {.Margin = New Thickness(2)}
    Private ReadOnly Editor As New ContentControl With {.Margin = New Thickness(2)}
    Private Result As IDataSource

    Private Sub New(options As PanelDataSourceOptions)
        MyBase.New(ValmeZo.Language.Literals.Connection)
        Me.Options = options

        Dim types = If(options.AvailableDataSourceTypes, AllDataSourceTypes).ToList
        ' A named connection cannot point to another named connection.
        If options.IsNamedDataSource Then types.Remove(GetType(DatasourceNamed))
        Dim startType = If(options.DefaultValue?.GetType, types.FirstOrDefault)
        If startType IsNot Nothing AndAlso Not types.Contains(startType) Then types.Insert(0, startType)
        Tipos.ItemsSource = types
        Tipos.DisplayMemberPath = NameOf(Type.Name)

        Dim panel As New DockPanel
        If options.IsNamedDataSource Then
            Dim nameRow As New DockPanel
            Dim lbl As New TextBlock With {.Text = ValmeZo.Language.Literals.Name, .MinWidth = 90, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(2)}
            nameRow.Children.Add(lbl)
            nameRow.Children.Add(Nombre)
            DockPanel.SetDock(nameRow, Dock.Top)
            panel.Children.Add(nameRow)
            Nombre.Text = options.DefaultValue?.Name
        End If
        DockPanel.SetDock(Tipos, Dock.Top)
        panel.Children.Add(Tipos)
        If options.ShowAdditionalFunctions Then
            Dim test As New Button With {.Content = ValmeZo.Language.Literals.CheckConnection, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(2)}
            AddHandler test.Click, Sub() TryCast(Editor.Content, DataSourceBaseControl)?.TestConnection()
            DockPanel.SetDock(test, Dock.Bottom)
            panel.Children.Add(test)
        End If
        panel.Children.Add(Editor)
        Content = panel

        AddHandler Tipos.SelectionChanged, Sub() CrearEditor(TryCast(Tipos.SelectedItem, Type), Nothing)
        Tipos.SelectedItem = startType
        If options.DefaultValue IsNot Nothing Then CrearEditor(startType, options.DefaultValue)

        StartSize = New System.Windows.Size(450, 380)
        AcceptIconVisible = False
    End Sub

    ''' <summary>
    ''' Shows the editor of the chosen type, loaded with a copy of <paramref name="source"/> when given.
    ''' </summary>
    Private Sub CrearEditor(type As Type, source As IDataSource)
        Dim control As DataSourceBaseControl
        If type Is GetType(DatasourceSqlServer) Then
            control = New SqlServerDatasourceControl
        ElseIf type Is GetType(DatasourceSqlServerFile) Then
            control = New SqlServerFileDatasourceControl
        ElseIf type Is GetType(DatasourceGeneric) Then
            control = New GenericDatasourceControl
        ElseIf type Is GetType(DatasourceNamed) Then
            control = New NamedDatasourceControl
        Else
            control = Nothing
        End If
        If control IsNot Nothing AndAlso source IsNot Nothing AndAlso source.GetType Is type Then
            control.DataSource = source.SydadexClone()
        End If
        Editor.Content = control
    End Sub

    ''' <summary>
    ''' Writes the editor's values into its data source; a named source also needs its name.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        Dim control = TryCast(Editor.Content, DataSourceBaseControl)
        If control Is Nothing Then
            UserInteraction.Box(ValmeZo.Language.Literals.SelectTheType)
            Return False
        End If
        If Options.IsNamedDataSource AndAlso String.IsNullOrWhiteSpace(Nombre.Text) Then
            UserInteraction.Box(ValmeZo.Language.Literals.YouMustSpecifyConnectionName)
            Return False
        End If
        TryCast(control.DataContext, IViewModel)?.SaveModel()
        Result = control.DataSource
        If Options.IsNamedDataSource Then Result.Name = Nombre.Text.Trim
        Return True
    End Function

    Public Shared Function [Select](options As PanelDataSourceOptions) As IDataSource
        Dim panel As New PanelDataSource(If(options, New PanelDataSourceOptions))
        If VentanaBase.MostrarVentana(panel) Then Return panel.Result
        Return panel.Options.DefaultValue
    End Function

    ''' <summary>
    ''' Creates a named connection called <paramref name="name"/> and adds it to the configured
    ''' connections, unless the user cancels.
    ''' </summary>
    Public Shared Sub CrearNuevoNamedDataSource(name As String)
        Dim panel As New PanelDataSource(New PanelDataSourceOptions With {.IsNamedDataSource = True, .ShowAdditionalFunctions = True})
        panel.Nombre.Text = name
        If Not VentanaBase.MostrarVentana(panel) OrElse panel.Result Is Nothing Then Return
        Config.Common.Connections = Config.Common.Connections.EmptyIfNull.Concat({panel.Result}).ToList
        Config.Common.Save()
    End Sub
End Class
End Namespace
