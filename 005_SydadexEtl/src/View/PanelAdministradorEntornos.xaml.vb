' Window for listing, creating, editing and deleting a project's environments. The list is rooted
' at a NodoEntornos for the project. The edit and delete commands are enabled only while an
' environment node is selected. A selection change tells the cloned data context that properties
' may have changed, so those states get rechecked.
Imports ValmeZo
Imports ValmeZo.Language
Imports DorsaVel
Imports DorsaVel.Paneles
Imports DorsaVel.Controls
Imports Sydadex.Sql

Namespace View
Public Class PanelAdministradorEntornos
    Inherits PanelBase

    Private ReadOnly Proyecto As Proyecto

    ''' <summary>
    ''' Returns Nothing when nothing is selected or the selection is not an environment node.
    ''' </summary>
    Public ReadOnly Property EntornoSeleccionado As EtlEnvironment
        Get
            If TypeOf listaEntornos.SelectedItem Is NodoEntorno Then
                Return DirectCast(listaEntornos.SelectedItem, NodoEntorno).Entorno
            End If
            Return Nothing
        End Get
    End Property

    Sub New(pyto As Proyecto)
        MyBase.New(Literals.ManageEnvironments)

        InitializeComponent()
        Me.Proyecto = pyto
        ' The selection handler below casts this DataContext to Clon, so it must stay a clone view
        ' model.
        DataContext = New ViewModelClon(Of Proyecto)(pyto, Me)
        listaEntornos.NodoPadre = New NodoEntornos(Me.Proyecto)
        StartSize = New System.Windows.Size(475, 500)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
    End Sub


    Public Shared Sub Mostrar(pyto As Proyecto)
        VentanaBase.MostrarVentana(New PanelAdministradorEntornos(pyto))
    End Sub

    Public Property NuevoEntornoCommand As New Comando(Sub() NuevoEntorno(Me.Proyecto))

    ''' <summary>
    ''' The environment is added to the project before its editor opens. If the editor window
    ''' returns False, the environment is removed again.
    ''' </summary>
    Public Shared Sub NuevoEntorno(p As Proyecto)
        Dim env = p.Entornos.NuevoEntorno(New EtlEnvironment)
        If Not VentanaBase.MostrarVentana(New PanelEntorno(env, p)) Then
            env.EliminarEntorno()
        End If
    End Sub

    ''' <summary>
    ''' Enabled only while an environment is selected, so the editor never gets Nothing.
    ''' </summary>
    Public Property EditarEntornoCommand As New Comando(Sub()
                                                            VentanaBase.MostrarVentana(New PanelEntorno(EntornoSeleccionado, Me.Proyecto))
                                                        End Sub,
                                                        Function() EntornoSeleccionado IsNot Nothing)
    ''' <summary>
    ''' The deletion is saved to the project at once through TrySave.
    ''' </summary>
    Public Property EliminarEntornoCommand As New Comando(Sub()
                                                              EntornoSeleccionado.EliminarEntorno()
                                                              Me.Proyecto.TrySave()
                                                          End Sub, Function() EntornoSeleccionado IsNot Nothing)


    Private Sub listaEntornos_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles listaEntornos.SelectedItemChanged

        ' Makes bindings re-read values that depend on EntornoSeleccionado, such as the edit and
        ' delete enablement.
        DirectCast(DataContext, Clon).NotifySomePropertiesMightHaveChanged()
    End Sub

End Class
End Namespace
