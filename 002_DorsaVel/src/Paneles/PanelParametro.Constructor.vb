Imports ValmeZo
Imports Sydadex.Sql

Namespace Paneles
Partial Public Class PanelParametro

    ''' <summary>
    ''' Edits a copy of <paramref name="parameter"/>; GuardarCambios copies it back once it is valid.
    ''' <paramref name="currentParameters"/> are the parameters the key must not repeat. The key can be
    ''' edited only for a parameter that is not among them yet (a new one).
    ''' </summary>
    Public Sub New(parameter As Parameter, currentParameters As IEnumerable(Of Parameter), parameterDependent As IParameterDependent, catalog As ICommonCatalog)
        MyBase.New(ValmeZo.Language.Literals.Parameter)
        InitializeComponent()

        Me.ParameterSource = parameter
        Me.CurrentParameters = currentParameters.EmptyIfNull.ToList
        Me._Parameter = parameter.SydadexClone()
        Me._ParameterDependent = parameterDependent
        Me._Catalog = catalog
        Me._AllowEditKey = Not Me.CurrentParameters.Contains(parameter)
        ' Formulas and business items have their own views, so the constant view offers the rest.
        Me._ConstantParameterTypes = EnumItem(Of ParametersDataType).GetValues().
            Where(Function(item) item.Value <> ParametersDataType.Expression AndAlso item.Value <> ParametersDataType.BusinessItem).ToList

        SelectAvailableBusinessItemsCommand = New Comando(AddressOf SelectAvailableBusinessItems, Function() Me.Catalog IsNot Nothing)
        SelectObjectCommand = New Comando(AddressOf SelectObject, Function() Me.Catalog IsNot Nothing)
        AddHandler Loaded, Sub() OnLoaded()

        StartSize = New System.Windows.Size(500, 420)
        AcceptIconVisible = False
        DataContext = New Clon(Me)
    End Sub

End Class
End Namespace
