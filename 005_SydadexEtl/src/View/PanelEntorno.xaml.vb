' Edits an EtlEnvironment's name, data source, replacement variables, background colour and
' default flag. The constructor calls EstablecerViewModel with the environment before filling the
' variables grid from Replacements, and the grid's Changed event writes its rows back into
' Replacements. GuardarCambios refuses to save without a name; otherwise it commits the base
' changes and then saves the project, reporting any result that is not correct.
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel
Imports System.Windows.Media
Imports DorsaVel.Paneles
Imports DorsaVel.Controls

Namespace View
Public Class PanelEntorno
    Inherits PanelBase
    Private ReadOnly Entorno As EtlEnvironment
    Public Sub New(e As EtlEnvironment, project As Proyecto)
        MyBase.New(ValmeZo.Language.Literals.EnvironmentProperties)
        InitializeComponent()
        Me.Project = project
        Me.Entorno = e
        Me.StartSize = New System.Windows.Size(550, 500)
        EstablecerViewModel(e, False)
        ' The grid edits Replacement items; each change comes back as the model's IReplacement list.
        Me.DataGridVariables.Replacements = Replacements?.Cast(Of Sql.Replacement).ToList
        ' The last grid column takes all remaining width.
        Me.DataGridVariables.Columns.Last.Width = New DataGridLength(1, DataGridLengthUnitType.Star)
    End Sub
    Public Shared Sub Show(environment As EtlEnvironment, project As Proyecto)
        VentanaBase.MostrarVentana(New PanelEntorno(environment, project))
    End Sub


    <ModelProperty> Public Property Name As String

    <ModelProperty> Public Property Datasource As IDataSource

    <ModelProperty> Public Property Replacements As List(Of Sql.IReplacement)
    <ModelProperty> Public Property BackgroundColor As NamedColor
    <ModelProperty> Public Property IsDefault As Boolean
    Public Property EnvironmentBackgroundColor As Color
        Get
            ' A missing BackgroundColor shows as white; the setter converts the picked colour back
            ' through ToNamedColor.
            If BackgroundColor Is Nothing Then
                Return Colors.White
            Else
                Return BackgroundColor.ToMediaColor
            End If
        End Get
        Set(value As Color)
            BackgroundColor = value.ToNamedColor
        End Set
    End Property

    Public Property VerificarCadenaConexionCommand As New Comando(AddressOf VerificarConexion, Function() Datasource IsNot Nothing)
    Private Sub VerificarConexion()
        UserInteraction.Box(Datasource.TestConnection)
    End Sub
    Public Overrides Function GuardarCambios() As Boolean
        ' A null or empty name only warns and returns False, without calling the base save or
        ' saving the project.
        If Not String.IsNullOrEmpty(Name) Then
            MyBase.GuardarCambios()
            ' The whole project is saved, not just this environment; only a Correct result returns
            ' True, and any other result is shown to the user.
            Dim r = Project.TrySave
            If r.ResultType = ExecutionResultType.Correct Then
                Return True
            Else
                UserInteraction.Box(r)
                Return False
            End If
        Else
            UserInteraction.BoxWarning(ValmeZo.Language.Literals.ANameForThisEnvironmentMustBeEstablished)
            Return False
        End If
    End Function
    Private Sub OnReplacementsChanged() Handles DataGridVariables.Changed
        Replacements = DataGridVariables.Replacements.Cast(Of Sql.IReplacement).ToList
    End Sub
    Private ReadOnly Project As Proyecto
End Class
End Namespace
