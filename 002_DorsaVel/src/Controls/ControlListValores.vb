Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports ValmeZo

Namespace Controls
''' <summary>
''' List of values of a business item (or of any sequence given in ListSchemaSource) from which one or more
''' values are picked. ValoresSeleccionados / SelectedValues hold the picked values; a double click raises
''' ListaDobleClick and each change of selection raises SeleccionadoCambiado.
''' </summary>
Public Class ControlListValores
    Inherits UserControl

    Public Shared ReadOnly ObjetoProperty As DependencyProperty = DependencyProperty.Register("Objeto", GetType(ICommonBusinessItem), GetType(ControlListValores), New FrameworkPropertyMetadata(Nothing, AddressOf OnSourceChanged))
    Public Shared ReadOnly ListSchemaSourceProperty As DependencyProperty = DependencyProperty.Register("ListSchemaSource", GetType(Object), GetType(ControlListValores), New FrameworkPropertyMetadata(Nothing, AddressOf OnSourceChanged))
    Public Shared ReadOnly ValueDataTypeMemberProperty As DependencyProperty = DependencyProperty.Register("ValueDataTypeMember", GetType(String), GetType(ControlListValores))
    Public Shared ReadOnly SelectedValuesProperty As DependencyProperty = DependencyProperty.Register("SelectedValues", GetType(IEnumerable(Of Object)), GetType(ControlListValores), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnSelectedValuesChanged))

    Public Event ListaDobleClick As MouseButtonEventHandler
    Public Event SeleccionadoCambiado As EventHandler

    Private ReadOnly Lista As New ListBox With {.SelectionMode = SelectionMode.Extended}
    Private ReadOnly Valores As New ObjectModel.ObservableCollection(Of Object)
    Private ReadOnly Vista As ICollectionView
    Private TextoFiltro As String
    Private Sincronizando As Boolean
    Private Carga As Integer

    Public Sub New()
        Vista = CollectionViewSource.GetDefaultView(Valores)
        Vista.Filter = AddressOf PasaFiltro
        Lista.ItemsSource = Vista
        AddHandler Lista.SelectionChanged, AddressOf OnListaSelectionChanged
        AddHandler Lista.MouseDoubleClick, Sub(s, e) RaiseEvent ListaDobleClick(Me, e)
        Content = Lista
    End Sub

    ''' <summary>
    ''' The business item whose list of values is shown.
    ''' </summary>
    Public Property Objeto As ICommonBusinessItem
        Get
            Return GetValue(ObjetoProperty)
        End Get
        Set(value As ICommonBusinessItem)
            SetValue(ObjetoProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A sequence of values shown instead of the business item's list of values.
    ''' </summary>
    Public Property ListSchemaSource As Object
        Get
            Return GetValue(ListSchemaSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ListSchemaSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Name of the member of ListSchemaSource that tells the values' data type (e.g. "ValueType").
    ''' </summary>
    Public Property ValueDataTypeMember As String
        Get
            Return GetValue(ValueDataTypeMemberProperty)
        End Get
        Set(value As String)
            SetValue(ValueDataTypeMemberProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The values' data type: read from ListSchemaSource through ValueDataTypeMember, else the business
    ''' item's, else Object.
    ''' </summary>
    Public ReadOnly Property ValueDataType As Type
        Get
            Dim source = ListSchemaSource
            If source IsNot Nothing AndAlso ValueDataTypeMember.IsNotNullOrEmpty Then
                Dim member = source.GetType.GetProperty(ValueDataTypeMember)
                If member IsNot Nothing AndAlso TypeOf member.GetValue(source) Is Type Then Return member.GetValue(source)
            End If
            If Objeto IsNot Nothing Then Return If(Objeto.GetDataType, GetType(Object))
            Return GetType(Object)
        End Get
    End Property

    Public Property SelectedValues As IEnumerable(Of Object)
        Get
            Return GetValue(SelectedValuesProperty)
        End Get
        Set(value As IEnumerable(Of Object))
            SetValue(SelectedValuesProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The picked values, in list order. Setting it selects those values, adding to the list the ones it
    ''' does not hold yet.
    ''' </summary>
    Public Property ValoresSeleccionados As IEnumerable(Of Object)
        Get
            Return Lista.SelectedItems.Cast(Of Object).ToList
        End Get
        Set(value As IEnumerable(Of Object))
            Seleccionar(value)
        End Set
    End Property

    ''' <summary>
    ''' Shows only the values whose text contains <paramref name="texto"/> (case-insensitive); an empty text
    ''' shows them all.
    ''' </summary>
    Public Sub Filtrar(texto As String)
        TextoFiltro = texto
        Vista.Refresh()
    End Sub

    Private Function PasaFiltro(item As Object) As Boolean
        If String.IsNullOrEmpty(TextoFiltro) Then Return True
        Return If(item?.ToString, "").IndexOf(TextoFiltro, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    Private Sub Seleccionar(values As IEnumerable(Of Object))
        Sincronizando = True
        Try
            Lista.SelectedItems.Clear()
            For Each v In values.EmptyIfNull
                If v Is Sql.SelectAll.Value Then Continue For
                Dim existing = Valores.FirstOrDefault(Function(x) Equals(x, v))
                If existing Is Nothing Then
                    Valores.Add(v)
                    existing = v
                End If
                Lista.SelectedItems.Add(existing)
            Next
        Finally
            Sincronizando = False
        End Try
    End Sub

    Private Sub OnListaSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If Sincronizando Then Return
        Sincronizando = True
        Try
            SelectedValues = ValoresSeleccionados
        Finally
            Sincronizando = False
        End Try
        RaiseEvent SeleccionadoCambiado(Me, EventArgs.Empty)
    End Sub

    Private Shared Sub OnSelectedValuesChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim c = DirectCast(d, ControlListValores)
        If Not c.Sincronizando Then c.Seleccionar(TryCast(e.NewValue, IEnumerable(Of Object)))
    End Sub

    Private Shared Sub OnSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ControlListValores).CargarValores()
    End Sub

    ''' <summary>
    ''' Reloads the values: ListSchemaSource when it is a sequence, else the business item's list of values,
    ''' read off the UI thread. The current selection is kept for the values still listed.
    ''' </summary>
    Private Async Sub CargarValores()
        Dim seleccion = ValoresSeleccionados
        Carga += 1
        Dim estaCarga = Carga
        Dim nuevos As List(Of Object)
        Dim source = TryCast(ListSchemaSource, IEnumerable)
        If source IsNot Nothing AndAlso TypeOf source IsNot String Then
            nuevos = source.Cast(Of Object).ToList
        ElseIf Objeto IsNot Nothing AndAlso Objeto.HasListOfValues Then
            Dim item = Objeto
            nuevos = Await Task.Run(Function() item.TryListOfValues)
        Else
            nuevos = New List(Of Object)
        End If
        ' A newer load started meanwhile: its result wins.
        If estaCarga <> Carga Then Return
        Valores.Clear()
        For Each v In nuevos
            Valores.Add(v)
        Next
        Seleccionar(seleccion.Where(Function(v) Valores.Contains(v)).ToList)
    End Sub

End Class
End Namespace
