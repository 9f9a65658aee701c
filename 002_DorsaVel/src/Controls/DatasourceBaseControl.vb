' Abstract base for editor controls that each edit one kind of IDataSource. Assigning DataSource
' stores it and replaces the DataContext with a ViewModelClon built from that source and the
' control. Subclasses make that assignment in their constructors before InitializeComponent. Each
' subclass rebuilds a fresh source from its own properties through CopiaDataSource, and
' TestConnection passes that copy to the connection test and shows the result.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf
Imports Crono.Sql
Imports ValmeZo

Namespace Controls
Public MustInherit Class DataSourceBaseControl
    Inherits UserControl

#Region " Propiedades  "
    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(DataSourceBaseControl), New PropertyMetadata(False))
    Public Property IsReadOnly As Boolean
        Get
            Return GetValue(IsReadOnlyProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

    Public Property DataSource As IDataSource
        Get
            Return _Datasource
        End Get
        Set(value As IDataSource)
            _Datasource = value
            DataContext = New ViewModelClon(Of IDataSource)(value, Me)
        End Set
    End Property
    Dim _Datasource As IDataSource

    Public Overridable ReadOnly Property Options As Bars.BarLinkContainerItem
        Get
            Return Nothing
        End Get
    End Property
#End Region
#Region " Contructor  "
    Shared Sub New()
        ' Makes this control and every subclass non-focusable unless they override it again.
        FocusableProperty.OverrideMetadata(GetType(DataSourceBaseControl), New FrameworkPropertyMetadata(False))
    End Sub
#End Region
#Region " Shared  "
    Protected MustOverride Function CopiaDataSource() As IDataSource
#End Region
#Region " Metodos  "
    Public Sub TestConnection()
        UserInteraction.Box(ValmeZo.ExtensionesDeDataSource.TestConnection(CopiaDataSource))
    End Sub
#End Region
End Class
End Namespace
