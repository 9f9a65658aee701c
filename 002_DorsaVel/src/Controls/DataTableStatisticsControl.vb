Imports ValmeZo

Namespace Controls
''' <summary>
''' The statistics of a result as a tab: the SydadexSQL that produced it on top, and one row per
''' column of the data (Statistics, computed from SourceDataTable when not given).
''' </summary>
Public Class DataTableStatisticsControl
    Inherits UserControl

    Private ReadOnly Codigo As New TextBlock With {.Margin = New Thickness(3), .TextWrapping = TextWrapping.Wrap, .FontFamily = New System.Windows.Media.FontFamily("Consolas")}
    Private ReadOnly Tabla As New DataGrid With {.IsReadOnly = True, .AutoGenerateColumns = True, .Margin = New Thickness(3)}
    Private _Statistics As DataTable
    Private _SourceDataTable As DataTable
    Private _SydadexSql As String

    Public Sub New()
        Dim panel As New DockPanel
        DockPanel.SetDock(Codigo, Dock.Top)
        panel.Children.Add(Codigo)
        panel.Children.Add(Tabla)
        Content = panel
    End Sub

    ''' <summary>The SydadexSQL whose result these statistics describe.</summary>
    Public Property SydadexSql As String
        Get
            Return _SydadexSql
        End Get
        Set(value As String)
            _SydadexSql = value
            Codigo.Text = value
            Codigo.Visibility = If(String.IsNullOrWhiteSpace(value), Visibility.Collapsed, Visibility.Visible)
        End Set
    End Property

    ''' <summary>The engine the SQL ran on.</summary>
    Public Property EngineContext As EngineContext

    ''' <summary>One row per column of the data.</summary>
    Public Property Statistics As DataTable
        Get
            Return _Statistics
        End Get
        Set(value As DataTable)
            _Statistics = value
            Mostrar()
        End Set
    End Property

    ''' <summary>The data itself; its statistics are computed when none are given.</summary>
    Public Property SourceDataTable As DataTable
        Get
            Return _SourceDataTable
        End Get
        Set(value As DataTable)
            _SourceDataTable = value
            Mostrar()
        End Set
    End Property

    Private Sub Mostrar()
        Dim stats = If(_Statistics, _SourceDataTable?.Statistics)
        Tabla.ItemsSource = stats?.DefaultView
    End Sub
End Class
End Namespace
