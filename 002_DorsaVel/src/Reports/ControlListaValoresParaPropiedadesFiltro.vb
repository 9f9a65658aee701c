' Provides a filter-panel control for picking values from a searchable list and passing them to
' the expression editor held in its Content. The constructor loads the template, and
' OnApplyTemplate wires the named template parts. The add button and a double-click on the list
' both send the selected values to the editor. The remove button asks the editor to drop values,
' and each key release in the search box filters the list by the box's full text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Controls

Namespace Reports

''' <summary>
''' Muestra una lista desplegable de valores disponibles para asignar a una propiedad cuyas posibilidades
''' han sido limitadas o predeterminadas.
''' </summary>
Public Class ControlListaValoresParaPropiedadesFiltro
    Inherits ContentControl

    Public Sub New()
        MyBase.New

        ' The template is the dictionary entry keyed by this control's type, and it must contain
        ' the parts that OnApplyTemplate looks up by name.
        Dim dic = New ResourceDictionary With {
           .Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Paneles/PanelFiltro/ControlListaValoresParaPropiedadesFiltroTemplate.xaml", UriKind.Absolute)
       }

        Template = dic(GetType(ControlListaValoresParaPropiedadesFiltro))
    End Sub

    Public Shared ReadOnly ObjetoProperty As DependencyProperty = DependencyProperty.Register(NameOf(Objeto), GetType(ICommonBusinessItem), GetType(ControlListaValoresParaPropiedadesFiltro))

    Public Shadows Property Objeto As ICommonBusinessItem
        Get
            Return GetValue(ObjetoProperty)
        End Get
        Set(value As ICommonBusinessItem)
            SetValue(ObjetoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly OperadorProperty As DependencyProperty = DependencyProperty.Register(NameOf(Operador), GetType(OperatorType), GetType(ControlListaValoresParaPropiedadesFiltro))

    Public Shadows Property Operador As OperatorType
        Get
            Return GetValue(OperadorProperty)
        End Get
        Set(value As OperatorType)
            SetValue(OperadorProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Content must be a ControlModificarExpresionesConListaValores, because adding and removing
    ''' values are forwarded to it.
    ''' </summary>
    Private ReadOnly Property View As ControlModificarExpresionesConListaValores
        Get
            Return Content
        End Get
    End Property
    Private WithEvents ControlListValores As ControlListValores
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' Assigning the WithEvents field attaches the ListaDobleClick handler declared with
        ' Handles on AgregarSeleccionados.
        ControlListValores = Template.FindName("ListaValores", Me)
        AddHandler DirectCast(Template.FindName("btnAgregar", Me), Button).Click, AddressOf AgregarSeleccionados
        AddHandler DirectCast(Template.FindName("btnQuitar", Me), Button).Click, AddressOf QuitarValores
        AddHandler DirectCast(Template.FindName("txtBusqueda", Me), TextBox).KeyUp, AddressOf TextBox_KeyUp
    End Sub


    Private Sub AgregarSeleccionados(sender As Object, e As EventArgs) Handles ControlListValores.ListaDobleClick
        View.AnadirValores(ControlListValores.ValoresSeleccionados)
    End Sub
    Private Sub QuitarValores(sender As Object, e As EventArgs)
        View.QuitarValores()
    End Sub
    Private Sub TextBox_KeyUp(sender As TextBox, e As KeyEventArgs)
        ControlListValores.Filtrar(sender.Text)
    End Sub
End Class

End Namespace
