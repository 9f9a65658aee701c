' Edits a network proxy in both directions between the Proxy dependency property and six template
' parts. A new Proxy value goes through OnProxyPropertyChanged to UpdateProxyProperties, which
' copies its fields into the editors. An edit in any editor goes to OnPropertiesChangedFromView,
' which builds a fresh NetworkProxy and assigns it to Proxy. The shared IsUpdatingProperties flag
' keeps each direction from setting off the other. Editors exist only after OnApplyTemplate, and
' _IsTemplateLoaded holds back UI updates until then.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Editors
Imports ValmeZo

Namespace Controls
Public Class ControlProxy
    Inherits Control

    Private Shared _ProxyProperty As DependencyProperty = DependencyProperty.Register("Proxy", GetType(INetworkProxy), GetType(ControlProxy), New FrameworkPropertyMetadata(AddressOf OnProxyPropertyChanged))

    Shared Sub New()
        Dim mergedDict = New ResourceDictionary()
        mergedDict.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ControlProxyTemplate.xaml", UriKind.Absolute)
        Control.TemplateProperty.OverrideMetadata(GetType(ControlProxy), New FrameworkPropertyMetadata(mergedDict(GetType(ControlProxy))))
    End Sub

    Public Shared ReadOnly Property ProxyProperty As DependencyProperty
        Get
            Return _ProxyProperty
        End Get
    End Property
	Public Property Proxy As INetworkProxy
		Get
			Return GetValue(_ProxyProperty)
		End Get
		Set
			SetValue(_ProxyProperty, Value)
		End Set
    End Property

    ''' <summary>
    ''' Receives the control whose Proxy changed and refreshes its editors. Until the template is
    ''' applied, this does nothing.
    ''' </summary>
    Private Shared Sub OnProxyPropertyChanged(cp As ControlProxy, e As DependencyPropertyChangedEventArgs)
        cp.UpdateProxyProperties()
    End Sub

    Private WithEvents _ProxyType As ComboBox
    Private WithEvents _Address As TextBox
    Private WithEvents _Port As TextEdit
    Private WithEvents _Domain As TextBox
    Private WithEvents _User As TextBox
    Private WithEvents _Password As TextBox

    Private _IsTemplateLoaded As Boolean = False
    Private IsUpdatingProperties As Boolean
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' Assigning the WithEvents fields attaches the Handles clause of
        ' OnPropertiesChangedFromView to the elements just found.
        _ProxyType = ExtensionesDeControl.FindTemplateElement(Of ComboBox)(Me, "PART_Combobox_Type")
        _Address = ExtensionesDeControl.FindTemplateElement(Of TextBox)(Me, "PART_TextBox_Address")
        _Port = ExtensionesDeControl.FindTemplateElement(Of TextEdit)(Me, "PART_TextBox_Port")
        _Domain = ExtensionesDeControl.FindTemplateElement(Of TextBox)(Me, "PART_TextBox_Domain")
        _User = ExtensionesDeControl.FindTemplateElement(Of TextBox)(Me, "PART_TextBox_User")
        _Password = ExtensionesDeControl.FindTemplateElement(Of TextBox)(Me, "PART_TextBox_Password")

        ' Set before the refresh, so that a Proxy assigned before the template loaded shows up in
        ' the editors.
        _IsTemplateLoaded = True
        UpdateProxyProperties()
    End Sub
    ''' <summary>
    ''' Assigning Proxy here sets off OnProxyPropertyChanged, but the flag is already set, so
    ''' UpdateProxyProperties returns at once and does not rewrite the field being typed in.
    ''' </summary>
    Private Sub OnPropertiesChangedFromView() Handles _ProxyType.SelectionChanged, _Address.TextChanged, _Port.EditValueChanged, _User.TextChanged, _Domain.TextChanged, _Password.TextChanged
        If IsUpdatingProperties = False Then
            IsUpdatingProperties = True
            Dim nuevoProxy As NetworkProxy = Nothing
            ' Choosing None turns Proxy into Nothing and ignores the other fields.
            If _ProxyType.SelectedValue <> ProxyTypes.None Then
                ' A new object is built on every edit, so the reference always changes and the
                ' property's change callback always runs.
                nuevoProxy = New NetworkProxy() With {.ProxyType = _ProxyType.SelectedValue, .Address = _Address.Text, .Port = _Port.EditValue, .Username = _User.Text, .Password = _Password.Text, .Domain = _Domain.Text}
            End If
            Me.Proxy = nuevoProxy
            IsUpdatingProperties = False
        End If
    End Sub

    Private Sub UpdateProxyProperties()
        ' The flag also keeps the editor assignments below from reaching
        ' OnPropertiesChangedFromView and building a proxy from half-copied fields.
        If IsUpdatingProperties = False Then
            IsUpdatingProperties = True
            If _IsTemplateLoaded Then
                If Proxy IsNot Nothing Then
                    _ProxyType.SelectedValue = Proxy.ProxyType
                    _Address.Text = Proxy.Address
                    _Port.EditValue = Proxy.Port
                    _Domain.Text = Proxy.Domain
                    _User.Text = Proxy.Username
                    _Password.Text = Proxy.Password
                Else
                    ' Only the type combo is reset; the text editors keep whatever they showed
                    ' before.
                    _ProxyType.SelectedValue = ProxyTypes.None
                End If
            End If
            IsUpdatingProperties = False
        End If
    End Sub

End Class
End Namespace
