Imports System.IO
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A node of a workflow file: a name, what it runs (WorkflowType with its table, procedure
    ''' or file) and its child nodes.
    ''' </summary>
    <SDL("WORKFLOW")>
    Public Class Workflow

        Public Sub New()
        End Sub

        Public Sub New(type As WorkflowType)
            WorkflowType = type
        End Sub

        Public Property Name As String
        Public Property WorkflowType As WorkflowType
        Public Property Table As IIdentifier
        Public Property Procedure As IIdentifier
        Public Property File As FileInfo

        ''' <summary>The procedure run instead of the children, for packages.</summary>
        Public Property ProcedureName As String
            Get
                If _ProcedureName IsNot Nothing Then Return _ProcedureName
                If WorkflowType = WorkflowType.Paquete Then Return Procedure?.FullName
                Return Nothing
            End Get
            Set(value As String)
                _ProcedureName = value
            End Set
        End Property
        Private _ProcedureName As String

        <Content>
        Public Property WorkflowItems As List(Of Workflow) = New List(Of Workflow)

        ''' <summary>The child nodes (the same list as WorkflowItems).</summary>
        Public ReadOnly Property Items As IEnumerable(Of Workflow)
            Get
                Return WorkflowItems
            End Get
        End Property

        ''' <summary>What the run of this node is logged as (the text of its action).</summary>
        Public Function ShortDescription() As String
            Return New ValmeZo.ExecuteWorkflowAction(Me).ToString
        End Function

        Public Overrides Function ToString() As String
            Return If(Name, If(Table?.FullName, If(ProcedureName, WorkflowType.ToString)))
        End Function
    End Class
End Namespace
