Imports System.Collections
Imports System.Text.RegularExpressions
Imports DorsaVel.Converters

Namespace Controls
''' <summary>
''' One labelled row of a form: the label is the text of the property Entrada is bound to (its
''' Literals text, else the property name split into words), and the editor edits Entrada. An enum
''' value, a Seleccion list or a binding through the EsCombo converter give a combo box (editable
''' for EsCombo); anything else a text box. Rows of one Grid.IsSharedSizeScope align their labels.
''' </summary>
Public Class WrapRow
    Inherits System.Windows.Controls.Grid

    Public Shared ReadOnly EntradaProperty As DependencyProperty = DependencyProperty.Register("Entrada", GetType(Object), GetType(WrapRow), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly SeleccionProperty As DependencyProperty = DependencyProperty.Register("Seleccion", GetType(IEnumerable), GetType(WrapRow), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly EtiquetaProperty As DependencyProperty = DependencyProperty.Register("Etiqueta", GetType(String), GetType(WrapRow), New FrameworkPropertyMetadata(Nothing, Sub(d, e) DirectCast(d, WrapRow).Rotulo.Content = e.NewValue))

    Protected ReadOnly Rotulo As New Label With {.VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(3)}
    Private Editor As FrameworkElement

    Public Sub New()
        ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition With {.Width = GridLength.Auto, .SharedSizeGroup = "WrapRowLabel"})
        ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star), .MinWidth = 150})
        Children.Add(Rotulo)
        AddHandler Loaded, Sub() Construir()
    End Sub

    Public Property Entrada As Object
        Get
            Return GetValue(EntradaProperty)
        End Get
        Set(value As Object)
            SetValue(EntradaProperty, value)
        End Set
    End Property

    Public Property Seleccion As IEnumerable
        Get
            Return GetValue(SeleccionProperty)
        End Get
        Set(value As IEnumerable)
            SetValue(SeleccionProperty, value)
        End Set
    End Property

    ''' <summary>The label; when not set, the text of the bound property's name.</summary>
    Public Property Etiqueta As String
        Get
            Return GetValue(EtiquetaProperty)
        End Get
        Set(value As String)
            SetValue(EtiquetaProperty, value)
        End Set
    End Property

    Protected Function EntradaBinding() As Binding
        Return BindingOperations.GetBinding(Me, EntradaProperty)
    End Function

    Private Sub Construir()
        If Editor IsNot Nothing Then Return
        If Etiqueta Is Nothing Then Rotulo.Content = TextoDe(EntradaBinding()?.Path?.Path)
        Editor = CrearEditor()
        Editor.Margin = New Thickness(3)
        Editor.VerticalAlignment = VerticalAlignment.Center
        SetColumn(Editor, 1)
        Children.Add(Editor)
    End Sub

    ''' <summary>The text of a property name: its Literals text, else the name split into words.</summary>
    Protected Shared Function TextoDe(nombre As String) As String
        If String.IsNullOrEmpty(nombre) Then Return String.Empty
        nombre = nombre.Substring(nombre.LastIndexOf("."c) + 1)
        Dim text = ValmeZo.Language.Literals.ResourceManager.GetString(nombre, ValmeZo.Language.Literals.Culture)
        If text IsNot Nothing Then Return text
        Dim words = Regex.Replace(nombre, "(?<=[a-z0-9])(?=[A-Z])", " ").ToLower
        Return Char.ToUpper(words(0)) & words.Substring(1)
    End Function

    Protected Function EnlaceEntrada() As Binding
        Return New Binding(NameOf(Entrada)) With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged}
    End Function

    Protected Overridable Function CrearEditor() As FrameworkElement
        Dim esCombo = TypeOf EntradaBinding()?.Converter Is EsComboConverter
        If esCombo OrElse Seleccion IsNot Nothing OrElse TypeOf Entrada Is [Enum] Then
            Dim combo As New ComboBox With {.IsEditable = esCombo}
            If TypeOf Entrada Is [Enum] AndAlso Seleccion Is Nothing Then
                combo.ItemsSource = [Enum].GetValues(Entrada.GetType)
            Else
                combo.SetBinding(ComboBox.ItemsSourceProperty, New Binding(NameOf(Seleccion)) With {.Source = Me})
            End If
            combo.SetBinding(If(esCombo, ComboBox.TextProperty, ComboBox.SelectedItemProperty), EnlaceEntrada)
            Return combo
        End If
        Dim texto As New TextBox
        texto.SetBinding(TextBox.TextProperty, EnlaceEntrada)
        Return texto
    End Function
End Class
End Namespace
