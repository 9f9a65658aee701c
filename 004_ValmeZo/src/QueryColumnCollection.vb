Imports Sydadex.Sql
Imports Sydadex.Sql.ExtensionesDeBusinessItem
Imports System.Collections.ObjectModel
Imports Sydadex.Sql.ExtensionesDeObject_Sql

''' <summary>
''' The collection keeps Dimensiones and Indicadores in step with its own order and forwards
''' column events to the report.
''' </summary>
Public Class QueryColumnCollection
    Inherits ObservableCollection(Of QueryColumn)

    ''' <summary>
    ''' Objeto al que están asociadas estas columnas
    ''' </summary>
    Private ReadOnly _Query As Query
    Public ReadOnly Property Query() As Query
        Get
            Return _Query
        End Get
    End Property
    Private ReadOnly Property Panel As DataPanel
        Get
            Return Query.Panel
        End Get
    End Property
    Public ReadOnly Property AllowChanges As Boolean
        Get
            Return Query.AllowChanges
        End Get
    End Property

    Private _IsInitialized As Boolean
    Private Property IsInitialized As Boolean
        Get
            Return _IsInitialized
        End Get
        Set(value As Boolean)
            _IsInitialized = value
        End Set
    End Property

    Public Sub New(c As Common.Query)
        _Query = c
        ' A collection built empty counts as loaded at once, so its first dimension gets the
        ' default sort.
        IsInitialized = True
    End Sub

    ''' <summary>
    ''' Constructor. Crea datos a partir de un IEnumerable(Of IQueryColumn) de otros datos
    ''' </summary>
    Public Sub New(c As Query, cols As IEnumerable(Of IQueryColumn))
        Me.New(c)
        ' With IsInitialized false, inserts skip the first-dimension default sort and
        ' collection events skip the group refresh, so the groups are built once after the
        ' loop. Any element that is not a QueryColumn makes CType throw.
        IsInitialized = False
        For Each col In cols.ToList
            Add(CType(col, QueryColumn))
        Next
        IsInitialized = True
        RefreshColumnsTypes()
    End Sub

    Public Overridable Function NewColumn(o As ICommonBusinessItem) As QueryColumn
        Return New QueryColumn(Me.Query, o)
    End Function

    Public Overridable Function NewColumn(col As ISydadexColumn) As QueryColumn
        Return New QueryColumn(Me.Query, col)
    End Function

    Public Sub AddColumna(o As ICommonBusinessItem)
        AddColumna(Me.NewColumn(o))
    End Sub

    Public Sub AddColumna(o As ICommonBusinessItem, op As CustomSqlFunctions)
        Dim str As String = Nothing
        If op = CustomSqlFunctions.countdistinct Then
            ' countdistinct takes a second argument: the SQL of the first usable measure, or
            ' the item itself when there is none.
            str = String.Format(op.GetEnumAttribute(Of PatternAttribute).Pattern, CType(o, IBusinessItem).NameWithGuid, ExtensionesDeObject_Common.IfIsNull(IndicadoresUtiles.FirstOrDefault?.SydadexSql, CType(o, IBusinessItem).NameWithGuid()))
        Else
            str = String.Format(op.GetEnumAttribute(Of PatternAttribute).Pattern, CType(o, IBusinessItem).NameWithGuid)
        End If
        AddColumna(str.ToExpression(o.Catalog))
    End Sub

    Public Sub AddColumna(col As ISydadexColumn)
        AddColumna(Me.NewColumn(col))
    End Sub

    Public Sub AddColumna(exp As IExpression)
        Dim col As QueryColumn = Query.NewColumn()
        col.IsAutomaticAlias = True
        ' An expression without a catalog is treated as a calculated column.
        col.IsCalculated = exp.Catalog Is Nothing
        col.SydadexExpression.Value = exp
        AddColumna(col)
    End Sub
    ''' <summary>
    ''' Añadir columna. Trata de ponerla al final, pero tiene en cuenta si hay en el informe
    ''' dimensiones después de medidas.
    ''' </summary>
    ''' <param name="c"></param>
    Public Sub AddColumna(c As QueryColumn)
        ' A new dimension goes before the first measure while every dimension still precedes
        ' every measure. Example: [D1, M1] plus D2 gives [D1, D2, M1]. If a dimension already
        ' follows a measure, or the column is a measure, it is appended.
        If Not c.IsMeasure AndAlso EstanLasDimensionesAlFinal() Then
            Dim listaIndicadores = Me.Indicadores
            If listaIndicadores.Count > 0 Then
                InsertColumna(listaIndicadores.First, c)
            Else
                Add(c)
            End If
        Else
            Add(c)
        End If
    End Sub

    Private Sub AsignarmeComoPadreDe(item As Common.QueryColumn)
        item.SetParent(Me)
        SuscribirseAEventosColumna(item)
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As QueryColumn)
        ' When changes are not allowed the insert is ignored without an error. RemoveItem
        ' behaves the same way.
        If AllowChanges Then
            ' Dimensiones still holds the groups from before this insert. So only the first
            ' dimension added to a collection with none gets Order 0 ascending.
            If IsInitialized AndAlso Dimensiones.Count = 0 AndAlso Not item.IsMeasure Then
                'La primera dimensión se ordena
                item.Order = 0
                item.OrderMode = OrderMode.Asc
            End If
            AsignarmeComoPadreDe(item)
            MyBase.InsertItem(index, item)
        End If
    End Sub

    Public Sub InsertColumna(referencedColumn As QueryColumn, o As ICommonBusinessItem)
        InsertColumna(referencedColumn, NewColumn(o))
    End Sub

    Public Sub InsertColumna(referencedColumn As QueryColumn, newColumn As QueryColumn)
        Insert(IndexOf(referencedColumn), newColumn)
    End Sub

    Public Sub InsertColumnaAfter(referencedColumn As QueryColumn, o As ICommonBusinessItem)
        Insert(IndexOf(referencedColumn) + 1, NewColumn(o))
    End Sub

    Protected Overrides Sub MoveItem(oldIndex As Integer, newIndex As Integer)
        ' AndAlso binds tighter than OrElse, so this reads (AllowChanges AndAlso no panel)
        ' OrElse (panel present AndAlso AllowMoveColumns); with a panel, only AllowMoveColumns
        ' decides. A refused move is dropped silently.
        If AllowChanges AndAlso Panel Is Nothing OrElse Panel IsNot Nothing AndAlso Panel.AllowMoveColumns Then
            MyBase.MoveItem(oldIndex, newIndex)
        End If
    End Sub

    Public Sub Replace(referencedColumn As QueryColumn, o As ICommonBusinessItem)
        Replace(referencedColumn, NewColumn(o))
    End Sub

    Public Sub Replace(referencedColumn As QueryColumn, newColumn As QueryColumn)
        ' Carries the sort settings over so the replacement keeps the old column's place in
        ' the ordering.
        newColumn.Order = referencedColumn.Order
        newColumn.OrderMode = referencedColumn.OrderMode
        AsignarmeComoPadreDe(newColumn)
        DescribirseAEventosColumna(referencedColumn)
        ' Assigning through the indexer bypasses InsertItem, so parent, event wiring and the
        ' AllowChanges check are not applied there; the parent and events are set up
        ' explicitly above. referencedColumn must be in the collection.
        Me(IndexOf(referencedColumn)) = newColumn
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        If AllowChanges Then
            ' Unhooked first so the removed column's events are no longer forwarded.
            DescribirseAEventosColumna(Me(index))
            MyBase.RemoveItem(index)
            ' Run after the removal so it sees the collection without the removed column.
            Query.DisableColumnsWithErrors()
        End If
    End Sub

    Protected Overridable Sub SuscribirseAEventosColumna(c As QueryColumn)
        AddHandler c.RequestUpdateEvent, AddressOf RaiseRequestUpdate
        AddHandler c.ColumnaOrdenada, AddressOf LanzarColumnaOrdenada
        AddHandler c.VisibilityChanged, AddressOf RaiseColumnVisibilityChanged
        AddHandler c.CalculatedColumnIsMeasureChanged, AddressOf OnCalculatedColumnIsMeasureChanged
        AddHandler c.ChartSerieTypeChanged, AddressOf RaiseChartSerieTypeChanged
        AddHandler c.BundleChangedEvent, AddressOf RaiseBundleChanged
    End Sub

    Protected Overridable Sub DescribirseAEventosColumna(c As QueryColumn)
        RemoveHandler c.RequestUpdateEvent, AddressOf RaiseRequestUpdate
        RemoveHandler c.ColumnaOrdenada, AddressOf LanzarColumnaOrdenada
        RemoveHandler c.VisibilityChanged, AddressOf RaiseColumnVisibilityChanged
        RemoveHandler c.CalculatedColumnIsMeasureChanged, AddressOf OnCalculatedColumnIsMeasureChanged
        RemoveHandler c.ChartSerieTypeChanged, AddressOf RaiseChartSerieTypeChanged
        RemoveHandler c.BundleChangedEvent, AddressOf RaiseBundleChanged
    End Sub

    ''' <summary>
    ''' Devuelve las columnas visibles de la query
    ''' </summary>
    Public Function ColumnasVisibles() As IEnumerable(Of QueryColumn)
        Return From c As QueryColumn In Me Where c.IsVisible Select c
    End Function
    ''' <summary>
    ''' Dimensiones de la intersección
    ''' </summary>
    Private _Dimensiones As New List(Of QueryColumn)
    Public ReadOnly Property Dimensiones As IEnumerable(Of QueryColumn)
        Get
            Return _Dimensiones
        End Get
    End Property
    ''' <summary>
    ''' Indicadores de la intersección
    ''' </summary>
    Private _Indicadores As New List(Of QueryColumn)
    Public ReadOnly Property Indicadores As IEnumerable(Of QueryColumn)
        Get
            Return _Indicadores
        End Get
    End Property
    ''' <summary>
    ''' Replaces both lists with new instances. Enumerables obtained earlier from Dimensiones or
    ''' Indicadores keep the old contents.
    ''' </summary>
    Public Sub RefreshColumnsTypes()
        Dim d As New List(Of QueryColumn)
        Dim i As New List(Of QueryColumn)
        For Each c As QueryColumn In Me
            If c.IsMeasure Then
                i.Add(c)
            Else
                d.Add(c)
            End If
        Next
        _Dimensiones = d
        _Indicadores = i
    End Sub
    ''' <summary>
    ''' Comprueba si ha cambiado el tipo de la columna y la pasa de dimensión a indicador
    ''' o viceversa. Es necesario cuando se cambia la propiedad IsMeasure. La nueva columna
    ''' tiene que estar ya en el grupo. La cambio de grupo pero sin generar un cambio de una sola columna
    ''' (el evento se ha disparado arriba)
    ''' </summary>
    ''' <param name="col"></param>
    Friend Sub CheckColumnType(col As QueryColumn)
        ' Moves the column to the other group without raising a collection event. Its position
        ' is the number of columns of the target group that come before it in the collection.
        ' Example: with [D1, M1, C, M2], C turning into a measure gives [M1, C, M2].
        If IsInitialized AndAlso Contains(col) Then
            Dim esIndicador As Boolean = col.IsMeasure
            Dim referencedList As List(Of QueryColumn) = Nothing
            If Dimensiones.Contains(col) AndAlso esIndicador Then
                _Dimensiones.Remove(col)
                referencedList = _Indicadores
            ElseIf Indicadores.Contains(col) AndAlso Not esIndicador Then
                _Indicadores.Remove(col)
                referencedList = _Dimensiones
            End If
            If Not referencedList Is Nothing Then
                Dim i As Integer = 0
                For Each c As QueryColumn In Me
                    If c Is col Then
                        referencedList.Insert(i, col)
                        Exit For
                    ElseIf referencedList.Contains(c) Then
                        i += 1
                    End If
                Next
            End If
        End If
    End Sub
    Public Function DimensionesUtiles() As IEnumerable(Of QueryColumn)
        Return (From c As QueryColumn In Dimensiones Where c.IsUsable).ToList
    End Function
    Public Function IndicadoresUtiles() As IEnumerable(Of QueryColumn)
        Return (From c As QueryColumn In Indicadores Where c.IsUsable).ToList
    End Function
    ''' <summary>
    ''' Dimensiones de un cierto tipo
    ''' </summary>
    Public Function DimensionsOfType(Of Ttype)() As IEnumerable(Of QueryColumn)
        ' The data type must match exactly; derived types do not qualify.
        Return Dimensiones.Where(Function(col As QueryColumn) col.DataType() Is GetType(Ttype) AndAlso col.IsUsable)
    End Function
    ''' <summary>
    ''' Dimensiones de un tipo distinto que la pasada como parámetro
    ''' </summary>
    Public Function DimensionsOfDistinctType(Of Ttype)() As IEnumerable(Of QueryColumn)
        Return Dimensiones.Where(Function(col As QueryColumn) col.DataType IsNot GetType(Ttype) AndAlso col.IsUsable)
    End Function
    ''' <summary>
    ''' Dimensions with IsGeograpy
    ''' </summary>
    Public Function DimensionesGeograficas() As IEnumerable(Of QueryColumn)
        Return (From c As QueryColumn In Dimensiones
                Where Not c.IsMeasure AndAlso c.EsDimensionGeografica AndAlso c.IsUsable
                ).ToList
    End Function
    ''' <summary>
    ''' Indicadores no numéricos de la colección
    ''' </summary>
    ''' <param name="dt"></param>
    Public Function IndicadoresNoNumericos(dt As DataTable) As IEnumerable(Of QueryColumn)
        Return (From col As QueryColumn In Indicadores
                Where dt.Columns.Contains(col.AliasInterno)
                Let dataColumn = dt.Columns(col.AliasInterno)
                Where Not dataColumn.DataType.IsNumericType
                Select col
            ).ToList
    End Function
    ''' <summary>
    ''' Devuelve true si todas las dimensiones están al principio de la colección
    ''' </summary>
    Private Function EstanLasDimensionesAlFinal() As Boolean
        ' Holds the last measure seen. Any dimension after it means the dimensions are not all
        ' at the front. An empty collection returns True.
        Dim ultimaDimension As QueryColumn = Nothing
        For Each c As QueryColumn In Me
            If c.IsMeasure Then
                ultimaDimension = c
            ElseIf Not ultimaDimension Is Nothing Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Si argumentosIntercambiados es true, la primera columna será la segunda. Tiene en cuenta
    ''' las dimensiones que realmente se van a visualizar, no todas las que hay en el informe
    ''' </summary>
    ''' <param name="argumentosIntercambiados"></param>
    Public Function ColumnaPrimeraDimensionEfectiva(argumentosIntercambiados As Boolean) As QueryColumn
        Dim dims = DimensionesUtiles()
        ' With one usable dimension, a swap has no effect and the first is returned; with
        ' none, the result is Nothing.
        If argumentosIntercambiados And dims.Count > 1 Then
            Return dims.ElementAt(1)
        End If
        Return dims.FirstOrDefault
    End Function
    ''' <summary>
    ''' Si argumentosIntercambiados es true, la segunda será la primera. Tiene en cuenta
    ''' las dimensiones que realmente se van a visualizar, no todas las que hay en el informe
    ''' </summary>
    ''' <param name="argumentosIntercambiados"></param>
    Public Function ColumnaSegundaDimensionEfectiva(argumentosIntercambiados As Boolean) As QueryColumn
        Dim dims = DimensionesUtiles()
        ' Fewer than two usable dimensions means there is no second axis.
        If dims.Count < 2 Then
            Return Nothing
        ElseIf Not argumentosIntercambiados Then
            Return dims.ElementAt(1)
        Else
            Return dims.First
        End If
    End Function

    Friend Function ColumnsWithReferenceTo(columnName As String) As IEnumerable(Of QueryColumn)
        Return (From col As QueryColumn In Me
                Where col.IsCalculated AndAlso col.SydadexSql.Contains(columnName)
                ).ToList
    End Function

    ''' <summary>
    ''' Devuelve las columnas con orden seleccionado, ordenadas por su orden
    ''' </summary>
    Public Function ColumnasOrden() As IEnumerable(Of QueryColumn)
        Return From c As QueryColumn In Me
               Where c.Order >= 0 AndAlso c.IsEnabled
               Order By c.Order
    End Function
    Public Function ColumnaOrden(argumentosIntercambiados As Boolean) As QueryColumn
        ' When the axes are swapped, this requires exactly two dimensions, counting unusable
        ' ones too.
        If argumentosIntercambiados AndAlso Dimensiones.Count <> 2 Then
            Return Nothing
        End If
        ' The second-axis column is excluded, so the column returned is the Order 0 column
        ' that is not on that axis.
        Dim columnOfSecondAxis As QueryColumn = ColumnaSegundaDimensionEfectiva(argumentosIntercambiados)
        'Si el eje realmente utilizado es sólo uno, ponemos el order con la ese primera columna sólo
        'Si son pivotes, la columna de la que depende el orden es la primera columna no primer, segunda etc de la segunda
        Return (From c As QueryColumn In Me
                Where c.Order = 0 AndAlso Not c Is columnOfSecondAxis
                ).FirstOrDefault
    End Function

    ''' <summary>
    ''' Devuelve la nueva posición que tendrá una columna si se la quiere colocar en la coordenada pasada
    ''' teniendo en cuenta que sólo se muestran las visibles en la retícula. Ver MoverColumnas en QueryTab 
    ''' </summary>
    ''' <param name="posicionDeseada"></param>
    Public Function NuevoIndexVisible(posicionDeseada As Integer) As Integer
        ' Turns a position among visible columns into a collection index by skipping hidden
        ' ones. Example: with [A, hidden H, B], visible position 1 gives 2. A position at or
        ' past Count throws.
        Dim resultado As Integer = posicionDeseada
        Dim i As Integer = 0
        Do While i <= resultado
            If Not Item(i).IsVisible Then
                resultado += 1
            End If
            i += 1
        Loop
        Return resultado
    End Function

    Public ReadOnly Property IsCollectionBeingModified As Boolean
    Protected Overrides Sub OnCollectionChanged(e As Specialized.NotifyCollectionChangedEventArgs)
        ' While loading, the event passes straight through, with no group refresh and no
        ' RequestUpdateEvent.
        If Not IsInitialized Then
            MyBase.OnCollectionChanged(e)
        ElseIf Not _IsCollectionBeingModified Then
            ' The groups are rebuilt before handlers run, so handlers already see the new
            ' Dimensiones and Indicadores.
            RefreshColumnsTypes()
            _IsCollectionBeingModified = True
            MyBase.OnCollectionChanged(e)
            _IsCollectionBeingModified = False
            ' The sender is the collection, not a column, so RaiseRequestUpdate skips
            ' CheckColumnType.
            RaiseRequestUpdate(Me, e)
        End If
    End Sub

    Private Sub OnCalculatedColumnIsMeasureChanged(sender As Object, e As EventArgs)
        CheckColumnType(CType(sender, QueryColumn))
    End Sub

#Region "Mover Columnas"
    ''' <summary>
    ''' Actualiza el orden de las columnas para que coincida con las columnas visibles no
    ''' las ocultas
    ''' </summary>
    ''' <param name="cols"></param>
    ''' <remarks>Ver MoverColumnas en QueryTab</remarks>
    Public Sub EnsureSameVisibleOrder(cols As IEnumerable(Of QueryColumn))
        ' cols must be exactly the visible columns in their new order; any other count or a
        ' foreign column throws.
        If cols.Count <> ColumnasVisibles.Count OrElse
            cols.Any(Function(col As QueryColumn) Not Contains(col)) Then
            Throw New NotExpectedException
        End If
        ' Suppresses a notification per move; a single Reset is raised at the end, and only if
        ' something moved.
        _IsCollectionBeingModified = True
        Dim orderChanged As Boolean = False
        Dim indexInVisible As Integer = 0
        For Each col In cols
            ' Visible positions are recomputed on each pass because earlier moves shift them.
            Dim newVisibleIndex As Integer = ColumnasVisibles.IndexOf(col)
            If newVisibleIndex <> indexInVisible Then
                Move(IndexOf(col), NuevoIndexVisible(indexInVisible))
                orderChanged = True
            End If
            indexInVisible += 1
        Next
        _IsCollectionBeingModified = False
        If orderChanged Then OnCollectionChanged(New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
    End Sub
#End Region

#Region "Eventos"
    Public Event RequestUpdateEvent As EventHandler
    Private Sub RaiseRequestUpdate(sender As Object, e As EventArgs)
        If TypeOf sender Is QueryColumn Then
            ' A column update may come from an IsMeasure change, so its group is re-checked
            ' before the event is forwarded.
            CheckColumnType(CType(sender, QueryColumn))
        End If
        RaiseEvent RequestUpdateEvent(sender, e)
    End Sub
    Public Event ColumnaOrdenada As EventHandler

    Private Sub LanzarColumnaOrdenada(sender As Object, e As EventArgs)
        RaiseEvent ColumnaOrdenada(sender, e)
    End Sub
    Public Event ColumnVisibilityChanged As EventHandler
    Private Sub RaiseColumnVisibilityChanged(sender As Object, e As EventArgs)
        RaiseEvent ColumnVisibilityChanged(sender, e)
    End Sub
    Public Event ChartSerieTypeChanged As EventHandler
    Private Sub RaiseChartSerieTypeChanged(sender As Object, e As EventArgs)
        RaiseEvent ChartSerieTypeChanged(sender, e)
    End Sub
    Public Event BundleChangedEvent As EventHandler
    Private Sub RaiseBundleChanged(sender As Object, e As EventArgs)
        RaiseEvent BundleChangedEvent(sender, e)
    End Sub
#End Region

    Public Sub UpdateCatalog()
        Me.ForEach(Sub(col As QueryColumn) col.UpdateCatalog())
        ' Updating the catalog may change whether columns are measures, so the groups are
        ' rebuilt.
        RefreshColumnsTypes()
    End Sub
End Class
