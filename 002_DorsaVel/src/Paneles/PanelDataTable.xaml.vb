Imports System.Data
Imports System.Windows
Imports ValmeZo.Language

Namespace Paneles

    ''' <summary>
    ''' Shows a DataTable in a panel whose row and column counts are formatted into text when it is
    ''' built. The panel sets itself as its own data context so its bindings can read the table and
    ''' both counts, and the shared Show builds one and opens it through VentanaBase.MostrarVentana.
    ''' </summary>
    Public Class PanelDataTable
        Inherits PanelBase


        Public ReadOnly Property DataTable As DataTable

        Public ReadOnly Property RowsCount As String
        Public ReadOnly Property ColumnsCount As String

        Public Sub New(table As DataTable)
            MyBase.New(Literals.Data)
            InitializeComponent()
            MyBase.StartSize = New Size(900, 650)
            Me._DataTable = table
            ' Counts are formatted once here and do not follow later changes to the table. Passing
            ' Nothing throws here.
            Me._RowsCount = String.Format(Literals.ParameterRows, table.Rows.Count)
            Me._ColumnsCount = String.Format(Literals.ParameterColumns, table.Columns.Count)
            MyBase.AcceptIconVisible = False
            MyBase.MostrarBtnCancelar = False
            ' This is done last, after the table and counts are assigned, so bindings resolved
            ' from this context see the final values.
            Me.DataContext = Me
        End Sub
        Public Shared Sub Show(table As DataTable)
            VentanaBase.MostrarVentana(New PanelDataTable(table))
        End Sub

    End Class
End Namespace
