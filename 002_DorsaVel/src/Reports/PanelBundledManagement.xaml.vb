' Edits the bundling setup of a query in a dialog. Show builds the panel, and its view model wraps
' each query column in a BundledColumnViewModel seeded from that column's current or default
' bundle. The user checks columns, picks a bundle type or aggregation function, and switches
' bundling on or off. GuardarCambios then runs the view model's Save, which writes the choices
' back to the columns and sets Query.IsBundled. Each column check change is passed up to the
' parent, so bindings on AreAllColumnsChecked see it.
Imports ValmeZo
Imports ValmeZo.Model
Imports Crono.Sql
Imports DorsaVel.Paneles
Imports System.Windows
Imports System.Windows.Media

Namespace Reports
    Partial Public Class PanelBundledManagement
        Inherits PanelBase

        ''' <summary>
        ''' Private, so the panel can only be created through Show. The view model keeps a reference
        ''' back to this panel so it can call Aceptar after a delete.
        ''' </summary>
        Private Sub New(query As Query)
            MyBase.New(Common.Language.Literals.ManageBundled)
            InitializeComponent()
            DataContext = New PanelBundledManagementViewModel(query, Me)
            StartSize = New Size(520, 500)
            AcceptIconVisible = False

        End Sub
        Class PanelBundledManagementViewModel
            Inherits NotifyPropertyChanged

            Private _IsBundledActive As Boolean
            Private ReadOnly Query As Common.Query
            Private ReadOnly Panel As PanelBundledManagement

            Friend Sub New(query As Common.Query, panel As PanelBundledManagement)
                Me.Query = query
                Me.Panel = panel

                _IsBundledActive = query.IsBundled

                ' ToList builds the wrappers once, so the same instances are edited and later
                ' saved. This must run before AreAllColumnsChecked, which reads BundledColumns.
                _BundledColumns = query.Columns.Select(Function(col) New BundledColumnViewModel(col, Me)).ToList

                ' All returns true for an empty column list too, so a query with no columns also
                ' starts with bundling active.
                If AreAllColumnsChecked Then
                    Me._IsBundledActive = True
                End If

            End Sub

            Public ReadOnly Property AreAllColumnsChecked As Boolean
                Get
                    Return BundledColumns.All(Function(col) col.IsChecked)
                End Get
            End Property

            Public Property IsBundledActive As Boolean
                Get
                    Return Me._IsBundledActive
                End Get
                Set(ByVal value As Boolean)
                    Me._IsBundledActive = value
                    RaisePropertyChanged(NameOf(IsBundledActive))

                End Set
            End Property

            Private _BundledColumns As IEnumerable(Of BundledColumnViewModel)
            Public ReadOnly Property BundledColumns As IEnumerable(Of BundledColumnViewModel)
                Get
                    Return _BundledColumns
                End Get
            End Property

            Public ReadOnly Property ActivateBundleCommand As New Comando(Sub() IsBundledActive = True)

            Public ReadOnly Property DisableBundleCommand As New Comando(Sub() IsBundledActive = False)

            Public ReadOnly Property DeleteBundledCommand As New Comando(Sub() DeleteBundled())

            ''' <summary>
            ''' Checking every column makes a later Save take the all-checked branch, which sets
            ''' each column to BundleType.None. Bundling is switched off before the call to
            ''' Panel.Aceptar.
            ''' </summary>
            Private Sub DeleteBundled()
                If UserInteraction.Question(Common.Language.Literals.AskEnsureWantDeleteAllBundledConfiguration) Then
                    BundledColumns.ForEach(Sub(col) col.IsChecked = True)
                    IsBundledActive = False
                    Panel.Aceptar()
                End If
            End Sub

            Private Sub RaiseAreAllColumnsCheckedPropertyChanged()
                RaisePropertyChanged(NameOf(AreAllColumnsChecked))
            End Sub

            Class BundledColumnViewModel
                Inherits NotifyPropertyChanged

                Private _IsChecked As Boolean
                Property IsChecked As Boolean
                    Get
                        Return _IsChecked
                    End Get
                    Set(value As Boolean)
                        _IsChecked = value
                        RaisePropertyChanged(NameOf(IsChecked))
                        ' Tells the parent to notify AreAllColumnsChecked after each toggle. The
                        ' constructor sets _IsChecked directly and skips this.
                        Parent.RaiseAreAllColumnsCheckedPropertyChanged()
                    End Set
                End Property

                ReadOnly Property Name As String
                    Get
                        Return Column.AliasInterno
                    End Get
                End Property

                ReadOnly Property Icon As ImageSource
                    Get
                        Return Column.CronoExpression.Icon
                    End Get
                End Property

                ReadOnly Property IsCalculatedColumn As Boolean
                    Get
                        Return Column.EsCalculoFinal
                    End Get
                End Property

                ''' <summary>
                ''' Holds either a BundleType or an AggregationFunction, and Save tells the two
                ''' apart with TypeOf.
                ''' </summary>
                Private _SelectedBundleType As Object
                Property SelectedBundleType As Object
                    Get
                        Return _SelectedBundleType
                    End Get
                    Set(value As Object)
                        _SelectedBundleType = value
                        RaisePropertyChanged(NameOf(SelectedBundleType))
                    End Set
                End Property

                Private _Parent As PanelBundledManagementViewModel
                Public ReadOnly Property Parent As PanelBundledManagementViewModel
                    Get
                        Return _Parent
                    End Get
                End Property
                Private ReadOnly Column As Common.QueryColumn
                Sub New(col As Common.QueryColumn, parentViewModel As PanelBundledManagementViewModel)
                    Me._Parent = parentViewModel
                    Me.Column = col
                    Dim defaultBundle = col.CalculateDefaultBundle
                    ' The column's actual bundle wins, and the default is used only when the
                    ' actual one is Nothing. For example, with ActualBundle Nothing and a default
                    ' Aggregate bundle, the column starts checked with the default's aggregation
                    ' function selected.
                    Dim relevantBundle = {col.ActualBundle, defaultBundle}.FirstNotNull()

                    ' An unbundled column starts unchecked but still preselects the default
                    ' bundle, so a selection is ready if it is checked later.
                    If relevantBundle.BundleType = Sql.BundleType.NoBundled Then
                        _IsChecked = False
                        _SelectedBundleType = If(defaultBundle.BundleType = Sql.BundleType.Aggregate, defaultBundle.AggregationFunction, defaultBundle.BundleType)
                    Else


                        If relevantBundle.BundleType = Sql.BundleType.Aggregate Then
                            _SelectedBundleType = relevantBundle.AggregationFunction
                            _IsChecked = True

                        Else
                            _SelectedBundleType = relevantBundle.BundleType
                            _IsChecked = True
                        End If
                    End If
                End Sub
                Friend Sub Save()
                    ' An unchecked column always saves NoBundled, whatever SelectedBundleType
                    ' holds.
                    If IsChecked = False Then
                        Column.SetBundleType(Sql.BundleType.NoBundled)
                    Else
                        If TypeOf (SelectedBundleType) Is BundleType Then
                            Column.SetBundleType(CType(SelectedBundleType, BundleType))
                        Else
                            ' Any selection that is not a BundleType is cast to
                            ' AggregationFunction and stored as an Aggregate bundle.
                            Column.SetBundleType(BundleType.Aggregate, CType(SelectedBundleType, AggregationFunction))
                        End If
                    End If
                End Sub

            End Class

            Friend Sub Save()
                ' When every column is checked, no per-column choice is saved. Every query column
                ' is set to BundleType.None instead.
                If AreAllColumnsChecked Then
                    Query.Columns.ForEach(Sub(col) col.SetBundleType(BundleType.None))
                Else
                    BundledColumns.ForEach(Sub(col) col.Save())
                End If

                Query.IsBundled = Me.IsBundledActive
            End Sub
        End Class

        Public Overrides Function GuardarCambios() As Boolean
            DirectCast(DataContext, PanelBundledManagementViewModel).Save()
            ' Always reports success, since the view model's Save has no failure path here.
            Return True
        End Function

        Public Shared Function Show(query As Common.Query) As Boolean
            ' Returns whatever MostrarVentana reports for the dialog.
            Return VentanaBase.MostrarVentana(New PanelBundledManagement(query))
        End Function

    End Class


End Namespace
