' Lets the user edit the parameters an IParameterDependent uses before they are applied.
' ShowIfNeeded drops Picture parameters, orders the rest by their position in pd.Parameters and
' opens the dialog only if any remain. The panel works on the result of params.Clone, giving each
' parameter the catalog, and passes its Parameters to UpdateParameters only when the window
' returns True. Saving is refused while any parameter reports IsRecursive.
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Namespace Paneles

    Public Class PanelConfigurarParametros
        Inherits PanelBase
        Public Shared Sub ShowIfNeeded(pd As IParameterDependent, usedParameters As IEnumerable(Of Parameter), cat As ICommonCatalog)
            Dim allParameters = pd.Parameters.ToList

            Dim params = usedParameters.Where(
                Function(param) param.DataType <> ParametersDataType.Picture).ToList

            ' Orders the used parameters by their index in allParameters. With allParameters
            ' [A,B,C] and used [C,A], the result is [A,C]. A parameter missing from allParameters
            ' gets index -1 and sorts first.
            params.Sort(Function(p1, p2) allParameters.IndexOf(p1).CompareTo(allParameters.IndexOf(p2)))

            If params.Count > 0 Then
                Dim p As New PanelConfigurarParametros(pd, params, cat)
                ' Parameters are written back only when MostrarVentana returns True.
                If VentanaBase.MostrarVentana(p) Then
                    pd.UpdateParameters(p.Parameters)
                End If
            End If
        End Sub

        Private _ParameterDependent As IParameterDependent
        Private _Catalog As ICommonCatalog

        Public Property Parameters As IEnumerable(Of Parameter)
        Public ReadOnly Property ParameterDependent As IParameterDependent

            Get
                Return _ParameterDependent
            End Get
        End Property
        Public ReadOnly Property Catalog As ICommonCatalog
            Get
                Return _Catalog
            End Get
        End Property

        Private Sub New(pd As IParameterDependent, params As IEnumerable(Of Parameter), cat As ICommonCatalog)
            MyBase.New(Literals.ConfigureParameters)
            _ParameterDependent = pd
            _Catalog = cat
            InitializeComponent()
            Me.Parameters = params.Clone
            ' Every parameter receives the catalog before the panel binds to them through Clon.
            For Each p In Parameters
                p.UpdateCatalog(cat)
            Next

            Me.StartSize = New Size(450.0, MyBase.MinHeight)
            Me.DataContext = New Clon(Me)
            MyBase.IsHeightSizable = False
            MyBase.AcceptIconVisible = False
        End Sub

        Public Overrides Function GuardarCambios() As Boolean
            ' The first recursive parameter stops the save and names its Key in the warning. Later
            ' parameters are not checked.
            For Each p In Parameters
                If p.IsRecursive Then
                    UserInteraction.BoxWarning(String.Format(Literals.SelectedValueInParameterCausesRecursionSelectAnotherValue, p.Key))
                    Return False
                End If
            Next
            Return MyBase.GuardarCambios
        End Function
    End Class
End Namespace
