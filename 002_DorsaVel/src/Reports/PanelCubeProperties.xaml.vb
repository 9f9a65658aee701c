' Edits a cube item's name and expression, and can derive the name from the expression.
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace Reports
    Public Class PanelCubeItemProperties
        Inherits PanelBase

        Private _Name As String
        <ModelProperty>
        Public Property Name As String
            Get
                ' While AutomaticName is on and an expression exists, the derived name replaces
                ' the stored one. The setter still stores every value, and that value shows again
                ' when AutomaticName is turned off.
                If AutomaticName AndAlso Expression IsNot Nothing Then
                    Return Expression.AutomaticNameForCubeItem()
                Else
                    Return _Name
                End If
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property
        <ModelProperty>
        Public Property AutomaticName As Boolean
        <ModelProperty>
        Public Property Expression As IExpression
        Public ReadOnly Property AllowAutomaticName As Boolean

        Public Sub New(cubeItem As CubeItem)
            MyBase.New(Literals.CubeElementProperties)
            InitializeComponent()
            ' Folders cannot take an automatic name.
            _AllowAutomaticName = Not cubeItem.IsFolder
            EstablecerViewModel(cubeItem, False)
        End Sub

        Public Overrides Function GuardarCambios() As Boolean
            ' An empty name, whether stored or derived, blocks saving with a message before the
            ' base save runs.
            If Name.IsNullOrEmpty() Then
                UserInteraction.Box(Literals.YouMustSpecifyTheItemName)
                Return False
            End If
            Return MyBase.GuardarCambios()
        End Function
    End Class

End Namespace
