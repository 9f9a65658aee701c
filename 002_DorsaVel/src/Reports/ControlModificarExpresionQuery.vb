' Hosts a Query in a WPF dependency property and offers two commands that open a
' PanelQueryProperties on it: one with the view passed as the command parameter, and one with
' VistaEditor.Table. When VentanaBase.MostrarVentana returns True, panel.Query replaces the bound
' Query. That change fires OnQueryPropertyChanged, which makes both commands re-check whether they
' can run. Business items received through IBusinessItemReceiver are passed on to the current
' Query.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports DorsaVel.Paneles

Namespace Reports
Public Class ControlModificarExpresionQuery
    Inherits ContentControl
    Implements IBusinessItemReceiver

    Sub New()
        ' The template is looked up by this type in the dictionary at this pack path, so that file
        ' must be built into the DorsaVel assembly.
        Dim res As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Paneles/PanelFiltro/ControlModificarExpresionQueryTemplate.xaml", UriKind.Absolute)}
        ' The dictionary is keyed by the control's type, so the template entry must use that type
        ' as its key.
        Template = res(GetType(ControlModificarExpresionQuery))
    End Sub
    Public Shared ReadOnly QueryProperty As DependencyProperty = DependencyProperty.Register("Query", GetType(Query), GetType(ControlModificarExpresionQuery), New FrameworkPropertyMetadata(AddressOf OnQueryPropertyChanged))
    Public Property Query As Query
        Get
            Return GetValue(QueryProperty)
        End Get
        Set(value As Query)
            SetValue(QueryProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Both commands can run only while Query is not Nothing, so every Query change must make them
    ''' re-check that state.
    ''' </summary>
    Private Shared Sub OnQueryPropertyChanged(cmeq As ControlModificarExpresionQuery, e As DependencyPropertyChangedEventArgs)
        cmeq.EditQueryCommand.RaiseCanExecuteChanged()
        cmeq.ViewQueryResultCommand.RaiseCanExecuteChanged()
    End Sub

    ''' <summary>
    ''' The command parameter must be a VistaEditor, and it becomes the view the panel opens with.
    ''' </summary>
    Private _EditQueryCommand As New Comando(Sub(view As VistaEditor) Me.EditQuery(view), Function() Query IsNot Nothing)
    Public ReadOnly Property EditQueryCommand As Comando
        Get
            Return _EditQueryCommand
        End Get
    End Property

    Private _ViewQueryResultCommand As New Comando(Sub() Me.EditQuery(VistaEditor.Table), Function() Query IsNot Nothing)
    Public ReadOnly Property ViewQueryResultCommand As Comando
        Get
            Return _ViewQueryResultCommand
        End Get
    End Property

    Private Sub EditQuery(view As VistaEditor)
        ' This repeats the commands' CanExecute check, so the method does nothing when it is run
        ' with no Query.
        If Query Is Nothing Then Exit Sub
        Dim options As New PanelQueryPropertiesOptions(Query) With {.View = view}
        Dim panel As New PanelQueryProperties(options)
        ' If the window returns False, the bound Query is left as it was.
        If VentanaBase.MostrarVentana(panel) Then Query = panel.Query
    End Sub

    Public Sub RecibirObjeto(o As ICommonBusinessItem) Implements IBusinessItemReceiver.RecibirObjeto
        ' Query must be set before this runs, because the item is passed on with no Nothing check.
        Query.ReceiveBusinessItem(o)
    End Sub
End Class
End Namespace
