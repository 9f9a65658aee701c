Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace Controls
''' <summary>
''' One row of PanelConfigurarParametros for the Parameter that is its DataContext: the parameter's
''' name, in a column the rows share, and its value in an expression field that offers the values
''' of the parameter's list-of-values item. A business item is chosen from the catalog tree.
''' </summary>
Public Class EditorParametro
    Inherits ContentControl

    Public Sub New()
        ' The whole row is rebuilt only when DataContext changes, so later changes to the
        ' Parameter's DataType or LOVObjectGUID show only after the DataContext is set again.
        AddHandler DataContextChanged, Sub() Construir()
    End Sub

    Private ReadOnly Property Panel As PanelConfigurarParametros
        Get
            ' Found afresh on every read by walking up the visual tree; it is Nothing until the
            ' row sits inside a PanelConfigurarParametros.
            Return Me.VisualTreeAncestor(Of PanelConfigurarParametros)()
        End Get
    End Property

    Private Sub Construir()
        Dim parametro = TryCast(DataContext, Parameter)
        ' Any DataContext that is not a Parameter leaves the row empty.
        If parametro Is Nothing Then
            Content = Nothing
            Return
        End If
        Dim fila As New Grid
        ' The shared width applies only where an ancestor sets Grid.IsSharedSizeScope.
        fila.ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition With {.Width = GridLength.Auto, .SharedSizeGroup = "NombreParametro"})
        fila.ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition)
        ' The tooltip is the key with "@" in front; for example, ParamKey "Year" shows "@Year".
        fila.Children.Add(New TextBlock With {.Text = parametro.ToString, .ToolTip = "@" & parametro.ParamKey,
                                              .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(0, 0, 8, 0)})

        Dim campo As New CampoSydadexExpression With {.IsFunctioButtonVisible = True}
        ' The binding has no source, so it resolves against the inherited DataContext, the
        ' Parameter; TwoWay writes edits back to its Value.
        campo.SetBinding(CampoSydadexExpression.ExpresionProperty, New Binding(NameOf(Parameter.Value)) With {.Mode = BindingMode.TwoWay})
        ' Catalog settings wait for Loaded, when the panel ancestor can be found; Loaded may fire
        ' again and reapply them.
        AddHandler campo.Loaded, Sub()
                                     Dim pan = Panel
                                     If pan Is Nothing Then Return
                                     campo.Catalogo = pan.Catalog
                                     campo.ParameterDependent = pan.ParameterDependent
                                     Dim catalogo = TryCast(pan.Catalog, ICatalog)
                                     ' The list-of-values button appears only when the GUID names
                                     ' an item of the catalog.
                                     If catalogo IsNot Nothing AndAlso Not String.IsNullOrEmpty(parametro.LOVObjectGUID) Then
                                         campo.Objeto = catalogo.AllItems.ToList.FindItemByIdentifier(parametro.LOVObjectGUID)
                                         campo.IsLOVButtonVisible = campo.Objeto IsNot Nothing
                                     End If
                                 End Sub

        Dim valor As New DockPanel
        If parametro.DataType = ParametersDataType.BusinessItem Then
            ' The item is picked from the catalog tree only; the field shows it.
            campo.IsReadOnly = True
            campo.IsFunctioButtonVisible = False
            Dim elegir As New Button With {.Content = "...", .Margin = New Thickness(4, 0, 0, 0), .Padding = New Thickness(6, 0, 6, 0)}
            AddHandler elegir.Click, Sub()
                                         ' This CampoParametro exists only to run its selection
                                         ' command; outside a panel, its catalog is Nothing.
                                         Dim selector As New CampoParametro With {.Parametro = parametro, .Catalogo = Panel?.Catalog,
                                                                                  .ParameterDependent = Panel?.ParameterDependent}
                                         selector.SelectCatalogObjectCommand.Execute(Nothing)
                                         ' The command changes the parameter's Value directly, so
                                         ' the field is refreshed by hand; a Value that is not an
                                         ' expression clears it.
                                         campo.Expresion = TryCast(parametro.Value, SydadexExpression)
                                     End Sub
            ' The button must be docked before the field is added, because the last child of a
            ' DockPanel fills the remaining width.
            DockPanel.SetDock(elegir, Dock.Right)
            valor.Children.Add(elegir)
        End If
        valor.Children.Add(campo)
        Grid.SetColumn(valor, 1)
        fila.Children.Add(valor)
        Content = fila
    End Sub
End Class
End Namespace
