' Dialog for the properties of a bulk import action. The constructor passes the action to
' EstablecerViewModel, and Show opens the panel modally. The four properties marked ModelProperty
' are the connection, default schema, name and command timeout exposed on the panel.
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Public Class PanelBulkProperties
    Inherits PanelBase

    Public Sub New(bulk As BulkAction)
        MyBase.New(Literals.ImportationJobBulkBeteenParentheses)
        InitializeComponent()
        ' Starts at the minimum size, and IsHeightSizable set to False keeps the height from being
        ' resized.
        StartSize = New System.Windows.Size(MinWidth, MinHeight)
        IsHeightSizable = False
        AcceptIconVisible = False
        EstablecerViewModel(bulk, False)
    End Sub

    Public Shared Sub Show(bulk As BulkAction)
        ExtensionesDePanelBase.ShowDialog(New PanelBulkProperties(bulk))
    End Sub

    <ModelProperty>
    Public Property TargetConnection As IDataSource
    <ModelProperty>
    Public Property TargetDefaultSchema As String

    <ModelProperty>
    Public Property Name As String


    <ModelProperty>
    Public Property CommandTimeout As Integer


End Class
End Namespace
