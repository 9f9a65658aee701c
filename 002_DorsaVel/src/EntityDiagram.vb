Imports ValmeZo

''' <summary>
''' A table of a data model as a diagram entity: the table (an ITableModel of the model, or a
''' TableInfo of a database), its identifier, the entity it was reached from (ParentNode) and the
''' tables of the model that join to it (Children). RefreshDiagram asks the diagrams showing it to
''' draw again.
''' </summary>
Public Class EntityDiagram

    Public Sub New(table As ITableModel, model As IDataModel)
        Me.New(table, model, Nothing)
    End Sub

    Public Sub New(table As ITableModel, model As IDataModel, parentNode As EntityDiagram)
        Me.Table = table
        Me.DataModel = model
        Me.ParentNode = parentNode
    End Sub

    Public ReadOnly Property Table As ITableModel
    Public ReadOnly Property DataModel As IDataModel
    Public ReadOnly Property ParentNode As EntityDiagram

    ''' <summary>The diagram of this entity changed and must be drawn again.</summary>
    Public Event DiagramChanged As EventHandler

    Public ReadOnly Property TableIdentifier As IIdentifier
        Get
            If TypeOf Table Is ITableModel Then Return Table.Identifier
            If TypeOf Table Is TableInfo Then Return DirectCast(Table, TableInfo).FullTableName.ToIdentifier
            Return TryCast(Table, IIdentifier)
        End Get
    End Property

    ''' <summary>The table of the model this entity stands for.</summary>
    Public ReadOnly Property TableModel As ITableModel
        Get
            Return If(Table, DataModel.FindTable(TableIdentifier))
        End Get
    End Property

    ''' <summary>The tables of the model that join to this one, as entities reached from it.</summary>
    Public ReadOnly Property Children As IEnumerable(Of EntityDiagram)
        Get
            Dim model = TableModel
            If model Is Nothing Then Return Enumerable.Empty(Of EntityDiagram)
            ' A table already on the path from the root is not drawn again (joins can make cycles).
            Return DataModel.FindTableChildren(model).EmptyIfNull.Where(Function(child) Not EnElCamino(child)).Select(Function(child) New EntityDiagram(child, DataModel, Me)).ToList
        End Get
    End Property

    Private Function EnElCamino(t As ITableModel) As Boolean
        Dim e = Me
        While e IsNot Nothing
            If e.TableModel Is t Then Return True
            e = e.ParentNode
        End While
        Return False
    End Function

    Public Sub RefreshDiagram()
        RaiseEvent DiagramChanged(Me, EventArgs.Empty)
    End Sub
End Class
