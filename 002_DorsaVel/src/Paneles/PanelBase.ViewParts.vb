Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup
Imports DevExpress.Xpf.Ribbon

Namespace Paneles
''' <summary>
''' The parts a panel's view sets besides its content: the corners above the content, the bar at
''' its right and the ribbon (RibbonPanel, under its older names). A view may also place its
''' ribbon page directly before its content.
''' </summary>
<ContentProperty("Elementos")>
Partial Public Class PanelBase

    Public Shared ReadOnly LeftCornerContentProperty As DependencyProperty = DependencyProperty.Register("LeftCornerContent",
        GetType(Object), GetType(PanelBase))

    Public Shared ReadOnly RightCornerContentProperty As DependencyProperty = DependencyProperty.Register("RightCornerContent",
        GetType(Object), GetType(PanelBase))

    Public Shared ReadOnly OptionalRightContentProperty As DependencyProperty = DependencyProperty.Register("OptionalRightContent",
        GetType(Object), GetType(PanelBase))

    ''' <summary>Shown above the content, at the left.</summary>
    Public Property LeftCornerContent As Object
        Get
            Return GetValue(LeftCornerContentProperty)
        End Get
        Set(value As Object)
            SetValue(LeftCornerContentProperty, value)
        End Set
    End Property

    ''' <summary>Shown above the content, at the right.</summary>
    Public Property RightCornerContent As Object
        Get
            Return GetValue(RightCornerContentProperty)
        End Get
        Set(value As Object)
            SetValue(RightCornerContentProperty, value)
        End Set
    End Property

    ''' <summary>Shown at the right of the content, e.g. a bar of the panel's actions.</summary>
    Public Property OptionalRightContent As Object
        Get
            Return GetValue(OptionalRightContentProperty)
        End Get
        Set(value As Object)
            SetValue(OptionalRightContentProperty, value)
        End Set
    End Property

    ''' <summary>The older name of OptionalRightContent.</summary>
    Public Property BarraDerecha As Object
        Get
            Return OptionalRightContent
        End Get
        Set(value As Object)
            OptionalRightContent = value
        End Set
    End Property

    ''' <summary>Older names of RibbonPanel.</summary>
    Public Property Ribbon As UIElement
        Get
            Return RibbonPanel
        End Get
        Set(value As UIElement)
            RibbonPanel = value
        End Set
    End Property

    Public Property RibbonContenido As UIElement
        Get
            Return RibbonPanel
        End Get
        Set(value As UIElement)
            RibbonPanel = value
        End Set
    End Property

    Public Property RibbonTab As UIElement
        Get
            Return RibbonPanel
        End Get
        Set(value As UIElement)
            RibbonPanel = value
        End Set
    End Property

    ''' <summary>The older name of Content.</summary>
    Public Property Panel As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property

    ''' <summary>The older name of Titulo, the title of the window hosting the panel.</summary>
    Public Property Title As String
        Get
            Return Titulo
        End Get
        Set(value As String)
            Titulo = value
        End Set
    End Property

    ''' <summary>
    ''' How the hosting window sizes itself to the panel, as IsWidthSizable and IsHeightSizable
    ''' tell it (see VentanaBase): Height leaves the width sizable only, Width the height only.
    ''' </summary>
    Public Property SizeToContent As SizeToContent
        Get
            If IsWidthSizable AndAlso IsHeightSizable Then Return SizeToContent.WidthAndHeight
            Return If(IsWidthSizable, SizeToContent.Height, SizeToContent.Width)
        End Get
        Set(value As SizeToContent)
            IsWidthSizable = value <> SizeToContent.Width
            IsHeightSizable = value <> SizeToContent.Height
        End Set
    End Property

    ''' <summary>
    ''' Acciones: the panel does its work through its own commands at once, so accepting has
    ''' nothing to save and only closes it (BtnAceptarSoloCierra).
    ''' </summary>
    Public Property Mode As PanelBaseMode
        Get
            Return If(BtnAceptarSoloCierra, PanelBaseMode.Acciones, PanelBaseMode.Guardar)
        End Get
        Set(value As PanelBaseMode)
            BtnAceptarSoloCierra = value = PanelBaseMode.Acciones
        End Set
    End Property

    Private _Elementos As ObservableCollection(Of Object)

    ''' <summary>
    ''' What a view writes inside the panel: a ribbon, ribbon page or page category becomes the
    ''' RibbonPanel, anything else the content (only one).
    ''' </summary>
    Public ReadOnly Property Elementos As ObservableCollection(Of Object)
        Get
            If _Elementos Is Nothing Then
                _Elementos = New ObservableCollection(Of Object)
                AddHandler _Elementos.CollectionChanged, AddressOf ElementosCambiados
            End If
            Return _Elementos
        End Get
    End Property

    Private Sub ElementosCambiados(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.NewItems Is Nothing Then Return
        For Each elemento In e.NewItems
            If TypeOf elemento Is RibbonControl OrElse TypeOf elemento Is RibbonPage OrElse TypeOf elemento Is RibbonPageCategoryBase Then
                RibbonPanel = elemento
            ElseIf Content IsNot Nothing Then
                Throw New InvalidOperationException($"{Me.GetType.Name} already has a content and cannot add {elemento.GetType.Name}.")
            Else
                Content = elemento
            End If
        Next
    End Sub

    Private Shared PlantillaConPartes As ControlTemplate

    ''' <summary>
    ''' The corners and the right bar are the panel's logical children, shown by a template that
    ''' the panel takes once one of them is set. The ribbon, docked by the window, takes the
    ''' panel's data context.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is RibbonPanelProperty Then
            Dim cinta = TryCast(e.NewValue, FrameworkElement)
            If cinta IsNot Nothing AndAlso cinta.ReadLocalValue(DataContextProperty) Is DependencyProperty.UnsetValue Then
                cinta.SetBinding(DataContextProperty, New Binding(NameOf(DataContext)) With {.Source = Me})
            End If
        ElseIf e.Property Is LeftCornerContentProperty OrElse e.Property Is RightCornerContentProperty OrElse e.Property Is OptionalRightContentProperty Then
            If e.OldValue IsNot Nothing Then RemoveLogicalChild(e.OldValue)
            If e.NewValue IsNot Nothing Then
                AddLogicalChild(e.NewValue)
                If PlantillaConPartes Is Nothing Then PlantillaConPartes = CrearPlantillaConPartes()
                If Template IsNot PlantillaConPartes Then Template = PlantillaConPartes
            End If
        End If
    End Sub

    Protected Overrides ReadOnly Property LogicalChildren As IEnumerator
        Get
            Dim hijos As New List(Of Object)
            Dim delContenido = MyBase.LogicalChildren
            While delContenido IsNot Nothing AndAlso delContenido.MoveNext
                hijos.Add(delContenido.Current)
            End While
            hijos.AddRange({LeftCornerContent, RightCornerContent, OptionalRightContent}.Where(Function(p) p IsNot Nothing))
            Return hijos.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' The left and right corners in a row above the content, the right bar at its right.
    ''' </summary>
    Private Shared Function CrearPlantillaConPartes() As ControlTemplate
        Dim borde As New FrameworkElementFactory(GetType(Border))
        borde.SetValue(Border.BackgroundProperty, New TemplateBindingExtension(BackgroundProperty))
        borde.SetValue(Border.BorderBrushProperty, New TemplateBindingExtension(BorderBrushProperty))
        borde.SetValue(Border.BorderThicknessProperty, New TemplateBindingExtension(BorderThicknessProperty))
        borde.SetValue(Border.PaddingProperty, New TemplateBindingExtension(PaddingProperty))
        Dim raiz As New FrameworkElementFactory(GetType(DockPanel))
        Dim esquinas As New FrameworkElementFactory(GetType(DockPanel))
        esquinas.SetValue(DockPanel.DockProperty, Dock.Top)
        esquinas.SetValue(DockPanel.LastChildFillProperty, False)
        esquinas.AppendChild(Presentador(LeftCornerContentProperty, Dock.Left))
        esquinas.AppendChild(Presentador(RightCornerContentProperty, Dock.Right))
        raiz.AppendChild(esquinas)
        raiz.AppendChild(Presentador(OptionalRightContentProperty, Dock.Right))
        Dim contenido = Presentador(ContentProperty, Nothing)
        contenido.SetValue(ContentPresenter.ContentTemplateProperty, New TemplateBindingExtension(ContentTemplateProperty))
        raiz.AppendChild(contenido)
        borde.AppendChild(raiz)
        Return New ControlTemplate(GetType(PanelBase)) With {.VisualTree = borde}
    End Function

    Private Shared Function Presentador(parte As DependencyProperty, lado As Dock?) As FrameworkElementFactory
        Dim factoria As New FrameworkElementFactory(GetType(ContentPresenter))
        factoria.SetValue(ContentPresenter.ContentProperty, New TemplateBindingExtension(parte))
        If lado.HasValue Then factoria.SetValue(DockPanel.DockProperty, lado.Value)
        Return factoria
    End Function

End Class
End Namespace
