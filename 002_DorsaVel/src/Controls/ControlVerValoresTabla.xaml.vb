' A user control that shows query results in a grid and reports how many rows and columns were
' loaded. Connection, MaxRows (500000 by default) and CronoSql are dependency properties meant for
' binding. Actualizar awaits the grid's own refresh, reads the grid's ItemsSource as a DataTable
' to fill the two count labels, and switches Actualizando on and off with change notification so
' bindings can show a busy state.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Crono.Sql
Namespace Controls
Public Class ControlVerValoresTabla
    Inherits UserControl
    Implements INotifyPropertyChanged
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Shared ReadOnly ConnectionProperty As DependencyProperty = DependencyProperty.Register("Connection", GetType(IDataSource), GetType(ControlVerValoresTabla))
    Public Property Connection As IDataSource
        Get
            Return GetValue(ConnectionProperty)
        End Get
        Set(value As IDataSource)
            SetValue(ConnectionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxRowsProperty As DependencyProperty = DependencyProperty.Register("MaxRows", GetType(Integer), GetType(ControlVerValoresTabla), New PropertyMetadata(500000))
    Public Property MaxRows As Integer
        Get
            Return GetValue(MaxRowsProperty)
        End Get
        Set(value As Integer)
            SetValue(MaxRowsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CronoSqlProperty As DependencyProperty = DependencyProperty.Register("CronoSql", GetType(String), GetType(ControlVerValoresTabla), New PropertyMetadata(String.Empty))
    Public Property CronoSql As String
        Get
            Return GetValue(CronoSqlProperty)
        End Get
        Set(value As String)
            SetValue(CronoSqlProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever the grid currently uses as its source, treated as a DataTable; it is
    ''' Nothing before the first load.
    ''' </summary>
    Public ReadOnly Property DataTable As System.Data.DataTable
        Get
            Return DataGrid.ItemsSource
        End Get
    End Property

    Private _Actualizando As Boolean
    Public Property Actualizando As Boolean
        Get
            Return _Actualizando
        End Get
        Private Set(value As Boolean)
            ' Raises PropertyChanged on each set, even when the value does not change.
            _Actualizando = value
            NotifyPropertyChanged()
        End Set
    End Property

    Public ReadOnly Property SelectedItem As Object
        Get
            Return DataGrid.SelectedItem
        End Get
    End Property

    Private _ActualizarCommand As New Comando(Sub() Actualizar)
    Public Property ActualizarCommand As Comando
        Get
            Return _ActualizarCommand
        End Get
        Set(value As Comando)
            _ActualizarCommand = value
        End Set
    End Property

#Region "INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CallerMemberName fills in the calling property's name, so the Actualizando setter raises
    ''' "Actualizando" without passing it.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

    Public Async Sub Actualizar()
        Actualizando = True
        ' The labels are filled only after the grid's refresh finishes, so they describe the data
        ' just loaded.
        Await DataGrid.Actualizar
        Dim dt As DataTable = DataGrid.ItemsSource
        Dim nFilas As Integer = 0
        Dim nColums As Integer = 0
        ' With no table, both counts stay at zero, so the labels show zero columns and zero rows
        ' instead of failing.
        If dt IsNot Nothing Then
            nFilas = dt.Rows.Count
            nColums = dt.Columns.Count
        End If
        numColumnas.Content = String.Format(ValmeZo.Language.Literals.ParameterColumns, nColums)
        numFilas.Content = String.Format(ValmeZo.Language.Literals.ParameterRows, nFilas)
        Actualizando = False
    End Sub

End Class
End Namespace
