' Defines the fixed set of eight views, each created once as a shared instance that pairs a
' display text with a string Id. Views compare by reference, so code must use these shared
' instances and not build its own. FromId turns a stored Id back into the shared instance.
' IsVisible lets a project hide four of the views.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Public Module AvailableViews

    Public ReadOnly SQLEditor As New AvailableView(Literals.SqlEditor, "SQLEditor")
    Public ReadOnly ProjectDiagram As New AvailableView(Literals.DataModel, "ProjectDiagram")
    Public ReadOnly Tables As New AvailableView(Literals.Tables, "Tables")
    Public ReadOnly Procedures As New AvailableView(Literals.Procedures, "Procedures")
    Public ReadOnly Others As New AvailableView(Literals.Others, "Others")
    Public ReadOnly Sources As New AvailableView(Literals.Sources, "Sources")
    Public ReadOnly Files As New AvailableView(Literals.Files, "Files")
    Public ReadOnly Jobs As New AvailableView(Literals.Jobs, "Jobs")

    Public Class AvailableView
        Public ReadOnly Property Id As String
        Public ReadOnly Property Description As String
        ''' <summary>
        ''' Friend limits construction to this assembly, which keeps the shared fields as the views
        ''' that exist.
        ''' </summary>
        Friend Sub New(ByVal desc As String, ByVal id As String)
            Me.Description = desc
            Me.Id = id
        End Sub

        Friend Function IsVisible(ByVal project As Proyecto) As Boolean
            ' Select Case compares with the overloaded = operator, so each case matches only the
            ' exact shared instance.
            Select Case Me
                Case Procedures
                    Return project.IsProceduresViewVisible
                Case Sources
                    Return project.IsSourceViewVisible
                Case Others
                    Return project.IsOthersViewVisible
                Case Jobs
                    Return project.IsJobViewVisible
                ' SQLEditor, ProjectDiagram, Tables and Files are always visible.
                Case Else
                    Return True
            End Select
        End Function

        Public Shared Operator =(ByVal av1 As AvailableView, ByVal av2 As AvailableView) As Boolean
            ' Equality is by reference: two views with the same Id but separate instances are
            ' unequal.
            Return av1 Is av2
        End Operator

        Public Shared Operator <>(ByVal av1 As AvailableView, ByVal av2 As AvailableView) As Boolean
            Return Not av1 Is av2
        End Operator

    End Class

    Public Function FromId(ByVal id As String) As AvailableView
        ' Returns Nothing when no view has the Id.
        Return Enumerate.FirstOrDefault(Function(av) av.Id = id)
    End Function

    Public Function Enumerate() As IEnumerable(Of AvailableView)
        ' A new view must be listed here, or FromId will never find it.
        Return {SQLEditor, ProjectDiagram, Tables, Procedures, Others, Sources, Files, Jobs}
    End Function

End Module
