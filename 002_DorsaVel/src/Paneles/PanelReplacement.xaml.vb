' Edits one key/value replacement in a fixed-height dialog and refuses to save an invalid or
' duplicate key. The constructor keeps the edited instance and a copy of every replacement so that
' GuardarCambios can leave that instance out of the duplicate check.
Imports ValmeZo
Imports ValmeZo.Language.Literals
Namespace Paneles
''' <summary>
''' Lógica de interacción para PanelReplacement.xaml
''' </summary>
Partial Public Class PanelReplacement
    Inherits PanelBase

    <ModelProperty> Public Property Key As String
    <ModelProperty> Public Property Value As String
    Sub New(model As Sql.Replacement, todas As IEnumerable(Of Sql.Replacement))
        MyBase.New(ValmeZo.Language.Literals.Variable)
        InitializeComponent()
        Variable = model
        StartSize = New System.Windows.Size(360, 85)
        IsHeightSizable = False
        AcceptIconVisible = False
        If todas IsNot Nothing Then AllVariables.AddRange(todas)
        EstablecerViewModel(model, False)
    End Sub
    Private ReadOnly Variable As Sql.Replacement
    Private ReadOnly AllVariables As New List(Of Sql.Replacement)
    ''' <summary>
    ''' Builds a throwaway Replacement from the bound Key and Value to test IsValid. Duplicates are
    ''' compared with ToUpper, so "Nombre" and "NOMBRE" clash, while the edited entry is skipped by
    ''' reference.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        Dim r As New Sql.Replacement With {.Key = Key, .Value = Value}
        If Not r.IsValid Then
            BoxWarning(YouMustSpecifyAValidNameForThisVariable)
            Return False
        ElseIf AllVariables.Where(Function(v) v IsNot Variable And v.Key.ToUpper = r.Key.ToUpper).FirstOrDefault IsNot Nothing Then
            BoxWarning(AVariableWithThisNameAlreadyExists)
            Return False
        End If
        Return MyBase.GuardarCambios
    End Function
End Class
End Namespace
