' Shows one statement as a diagram together with its CronoSql text and the SQL the project
' transpiles from it. Sql transpiles again on every read and joins the resulting lines with
' newlines; a transpile exception becomes its message formatted through DoubleHyphenParameter, so
' bindings still receive a string instead of an error.
Imports ValmeZo
Imports DorsaVel
Imports DorsaVel.Paneles
Imports Crono.Sql


Namespace View
Public Class PanelDiagram
    Inherits PanelBase


    Public Property SelectedView As PanelDiagramViews
    Public ReadOnly Property CronoSql As String
        Get
            Return Instruction.CronoSql
        End Get
    End Property
    Public ReadOnly Property Sql As String
        Get
            Try
                Return String.Join(vbNewLine, Project.Transpile(CronoSql))
            Catch ex As Exception
                Return String.Format(ValmeZo.Language.Literals.DoubleHyphenParameter, ex.Message)
            End Try
        End Get
    End Property
    Public Property Project As Proyecto
    Public Property Instruction As IStatement
    Public Sub New(proc As StatementInfo)
        Me.New(proc.Instruccion, proc.Project)
    End Sub

    Public Sub New(ins As IStatement, p As Proyecto)
        MyBase.New(ValmeZo.Language.Literals.Diagram)
        Me.InitializeComponent()
        Me.Instruction = ins
        Me.Project = p
        Me.StartSize = New System.Windows.Size(935, 580)
        AcceptIconVisible = False
        DataContext = New Clon(Me)


    End Sub
End Class
End Namespace
