Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo

Namespace Controls
''' <summary>
''' Lookless control that sets its own template in the constructor, so no default style is needed.
''' Value holds the object being edited, and ValueType drives a read-only flag that the template can
''' bind to.
''' </summary>
Public Class ValueEditor
    Inherits Control

#Region "Value"

    ''' <summary>
    ''' BindsTwoWayByDefault lets a plain binding on Value write edits back without setting
    ''' Mode=TwoWay.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(
        "Value", GetType(Object), GetType(ValueEditor), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    ''' <summary>
    ''' Value is typed Object, and nothing here converts it to ValueType or checks it against
    ''' ValueType.
    ''' </summary>
    Public Property Value As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

#End Region

#Region "Value Type"

    ''' <summary>
    ''' Only a change callback is given, so ValueType defaults to Nothing until something sets it.
    ''' </summary>
    Public Shared ReadOnly ValueTypeProperty As DependencyProperty = DependencyProperty.Register(
        "ValueType", GetType(Type), GetType(ValueEditor), New FrameworkPropertyMetadata(AddressOf OnValueTypeChanged))

    Public Property ValueType As Type
        Get
            Return CType(GetValue(ValueTypeProperty), Type)
        End Get
        Set(ByVal value As Type)
            SetValue(ValueTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only OnValueTypeChanged sets this flag, so it always follows ValueType.
    ''' </summary>
    Private Shared ReadOnly ValueTypeIsNumericWithoutDecimalsPropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly(
            "ValueTypeIsNumericWithoutDecimals", GetType(Boolean), GetType(ValueEditor), New FrameworkPropertyMetadata())

    ''' <summary>
    ''' Templates and outside code can read and bind this identifier, but setting the flag needs the
    ''' private key.
    ''' </summary>
    Public Shared ReadOnly ValueTypeIsNumericWithoutDecimalsProperty As DependencyProperty =
        ValueTypeIsNumericWithoutDecimalsPropertyKey.DependencyProperty

    ''' <summary>
    ''' VB's relaxed delegate conversion lets this ValueEditor-typed handler stand in for
    ''' PropertyChangedCallback.
    ''' </summary>
    Private Shared Sub OnValueTypeChanged(ve As ValueEditor, e As DependencyPropertyChangedEventArgs)
        ' The IsNumericWithoutDecimalsType extension on Type decides which types count.
        ve.SetValue(ValueTypeIsNumericWithoutDecimalsPropertyKey, ve.ValueType.IsNumericWithoutDecimalsType)
    End Sub

#End Region

    Public Sub New()
        ' Every new instance builds its own dictionary from this pack URI.
        Dim rd As New ResourceDictionary With {
        .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ValueEditorTemplate.xaml", UriKind.Absolute)}
        ' The dictionary must hold a template keyed by ValueEditor, or the control has no
        ' template.
        Template = rd(GetType(ValueEditor))
    End Sub

End Class
End Namespace
