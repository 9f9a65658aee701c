' Stand-in for DevExpress.Xpf.Editors and DevExpress.Xpf.Editors.Settings (DevExpress WPF Editors): editors on the nearest WPF controls, with EditValue kept in step with the control's own value.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Core.Native

Namespace DevExpress.Xpf.Editors

  Public Enum MaskType
    None
    DateTime
    DateTimeAdvancingCaret
    Numeric
    Simple
    TimeSpan
  End Enum

  Public Class EditValueChangedEventArgs
    Inherits RoutedEventArgs
    Public Sub New(oldValue As Object, newValue As Object)
      Me.OldValue = oldValue
      Me.NewValue = newValue
    End Sub
    Public ReadOnly Property OldValue As Object
    Public ReadOnly Property NewValue As Object
  End Class
  Public Delegate Sub EditValueChangedEventHandler(sender As Object, e As EditValueChangedEventArgs)

  ''' <summary>Single-line or multi-line text editor on TextBox; EditValue follows Text.</summary>
  Public Class TextEdit
    Inherits TextBox
    Public Shared ReadOnly EditValueProperty As DependencyProperty = DependencyProperty.Register("EditValue", GetType(Object), GetType(TextEdit), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnEditValueChanged))
    ''' <summary>
    ''' NullValuePrompt is only stored in this stub and is never shown in an empty editor, unlike
    ''' DevExpress, which displays the prompt while the editor is empty.
    ''' </summary>
    Public Shared ReadOnly NullValuePromptProperty As DependencyProperty = Reg("NullValuePrompt", GetType(String), GetType(TextEdit))
    Public Shared ReadOnly MaskTypeProperty As DependencyProperty = Reg("MaskType", GetType(MaskType), GetType(TextEdit))
    ''' <summary>
    ''' Mask and MaskType restrict no typing in this stub; MaskType only decides how ParseText turns
    ''' the text into EditValue, whereas DevExpress enforces the mask as the user types.
    ''' </summary>
    Public Shared ReadOnly MaskProperty As DependencyProperty = Reg("Mask", GetType(String), GetType(TextEdit))
    Public Shared ReadOnly DisplayFormatStringProperty As DependencyProperty = Reg("DisplayFormatString", GetType(String), GetType(TextEdit))
    Public Event EditValueChanged As EditValueChangedEventHandler
    Private Syncing As Boolean

    Public Property EditValue As Object
      Get
        Return GetValue(EditValueProperty)
      End Get
      Set(value As Object)
        SetValue(EditValueProperty, value)
      End Set
    End Property
    Public Property NullValuePrompt As String
      Get
        Return GetValue(NullValuePromptProperty)
      End Get
      Set(value As String)
        SetValue(NullValuePromptProperty, value)
      End Set
    End Property
    Public Property MaskType As MaskType
      Get
        Return GetValue(MaskTypeProperty)
      End Get
      Set(value As MaskType)
        SetValue(MaskTypeProperty, value)
      End Set
    End Property
    Public Property Mask As String
      Get
        Return GetValue(MaskProperty)
      End Get
      Set(value As String)
        SetValue(MaskProperty, value)
      End Set
    End Property
    Public Property DisplayFormatString As String
      Get
        Return GetValue(DisplayFormatStringProperty)
      End Get
      Set(value As String)
        SetValue(DisplayFormatStringProperty, value)
      End Set
    End Property
    ''' <summary>
    ''' MaskUseAsDisplayFormat is ignored in this stub; FormatValue formats with DisplayFormatString
    ''' alone.
    ''' </summary>
    Public Property MaskUseAsDisplayFormat As Boolean

    Private Shared Sub OnEditValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim t = DirectCast(d, TextEdit)
      If Not t.Syncing Then
        t.Syncing = True
        t.Text = If(e.NewValue Is Nothing, String.Empty, FormatValue(e.NewValue, t.DisplayFormatString))
        t.Syncing = False
      End If
      RaiseEditValueChanged(t, e.OldValue, e.NewValue)
    End Sub
    Private Shared Sub RaiseEditValueChanged(t As TextEdit, oldValue As Object, newValue As Object)
      t.OnEditValueChangedCore(New EditValueChangedEventArgs(oldValue, newValue))
    End Sub
    Protected Overridable Sub OnEditValueChangedCore(e As EditValueChangedEventArgs)
      RaiseEvent EditValueChanged(Me, e)
    End Sub
    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
      MyBase.OnTextChanged(e)
      If Syncing Then Return
      Syncing = True
      EditValue = ParseText(Text)
      Syncing = False
    End Sub
    ''' <summary>With a DateTime or Numeric mask the text becomes a Date or Decimal when it parses; otherwise the text.</summary>
    Private Function ParseText(s As String) As Object
      If String.IsNullOrEmpty(s) Then Return Nothing
      Select Case MaskType
        Case MaskType.DateTime, MaskType.DateTimeAdvancingCaret
          Dim d As Date
          If Date.TryParse(s, d) Then Return d
        Case MaskType.Numeric
          Dim n As Decimal
          If Decimal.TryParse(s, n) Then Return n
      End Select
      Return s
    End Function
    Friend Shared Function FormatValue(value As Object, fmt As String) As String
      If String.IsNullOrEmpty(fmt) Then Return Convert.ToString(value)
      If fmt.Contains("{0") Then Return String.Format(fmt, value)
      Dim f = TryCast(value, IFormattable)
      Return If(f Is Nothing, Convert.ToString(value), f.ToString(fmt, Nothing))
    End Function
  End Class

  ''' <summary>
  ''' PasswordBoxEdit keeps plain TextBox behavior here, so typed characters show as plain text,
  ''' unlike DevExpress, which hides them.
  ''' </summary>
  Public Class PasswordBoxEdit
    Inherits TextEdit
  End Class


  ''' <summary>Check box; EditValue follows IsChecked.</summary>
  Public Class CheckEdit
    Inherits CheckBox
    Public Shared ReadOnly EditValueProperty As DependencyProperty = DependencyProperty.Register("EditValue", GetType(Object), GetType(CheckEdit), New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnEditValueChanged))
    Public Property ContentPlacement As Object
    Public Property LayoutMode As Object
    Public Property EditValue As Object
      Get
        Return GetValue(EditValueProperty)
      End Get
      Set(value As Object)
        SetValue(EditValueProperty, value)
      End Set
    End Property
    Private Shared Sub OnEditValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim c = DirectCast(d, CheckEdit)
      Dim v As Boolean? = If(e.NewValue Is Nothing, CType(Nothing, Boolean?), CBool(e.NewValue))
      If Not Object.Equals(c.IsChecked, v) Then c.IsChecked = v
    End Sub
    Protected Overrides Sub OnChecked(e As RoutedEventArgs)
      MyBase.OnChecked(e)
      EditValue = True
    End Sub
    Protected Overrides Sub OnUnchecked(e As RoutedEventArgs)
      MyBase.OnUnchecked(e)
      EditValue = False
    End Sub
    Protected Overrides Sub OnIndeterminate(e As RoutedEventArgs)
      MyBase.OnIndeterminate(e)
      EditValue = Nothing
    End Sub
  End Class

  ''' <summary>Numeric editor; Value kept within MinValue and MaxValue.</summary>
  Public Class SpinEdit
    Inherits TextEdit
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Decimal), GetType(SpinEdit), New FrameworkPropertyMetadata(0D, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged, AddressOf CoerceValue))
    Public Property MinValue As Decimal? = Nothing
    Public Property MaxValue As Decimal? = Nothing
    Public Property Value As Decimal
      Get
        Return GetValue(ValueProperty)
      End Get
      Set(value As Decimal)
        SetValue(ValueProperty, value)
      End Set
    End Property
    ''' <summary>
    ''' This stub has no spin buttons and no Increment, so Value changes only through typed text or
    ''' code, unlike DevExpress, which also spins the value up and down.
    ''' </summary>
    Public Sub New()
      MaskType = MaskType.Numeric
    End Sub
    Private Shared Function CoerceValue(d As DependencyObject, v As Object) As Object
      Dim s = DirectCast(d, SpinEdit)
      Dim x = CDec(v)
      If s.MinValue.HasValue AndAlso x < s.MinValue.Value Then x = s.MinValue.Value
      If s.MaxValue.HasValue AndAlso x > s.MaxValue.Value Then x = s.MaxValue.Value
      Return x
    End Function
    Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim s = DirectCast(d, SpinEdit)
      If Not Object.Equals(s.EditValue, e.NewValue) Then s.EditValue = e.NewValue
    End Sub
    Protected Overrides Sub OnEditValueChangedCore(e As EditValueChangedEventArgs)
      If e.NewValue IsNot Nothing AndAlso IsNumeric(e.NewValue) Then Value = CDec(e.NewValue)
      MyBase.OnEditValueChangedCore(e)
    End Sub
  End Class


  ''' <summary>Combo box; EditValue is the selected item's ValueMember (or the item, or the typed text).</summary>
  <ContentProperty("Items")>
  Public Class ComboBoxEdit
    Inherits ComboBox
    Public Shared ReadOnly EditValueProperty As DependencyProperty = DependencyProperty.Register("EditValue", GetType(Object), GetType(ComboBoxEdit), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnEditValueChanged))
    ''' <summary>
    ''' StyleSettings is only stored in this stub; a SearchComboBoxStyleSettings value adds no
    ''' search box to the drop-down.
    ''' </summary>
    Public Shared ReadOnly StyleSettingsProperty As DependencyProperty = Reg("StyleSettings", GetType(Object), GetType(ComboBoxEdit))
    Public Event EditValueChanged As EditValueChangedEventHandler
    Private Syncing As Boolean

    Public Property EditValue As Object
      Get
        Return GetValue(EditValueProperty)
      End Get
      Set(value As Object)
        SetValue(EditValueProperty, value)
      End Set
    End Property
    Public Property StyleSettings As Object
      Get
        Return GetValue(StyleSettingsProperty)
      End Get
      Set(value As Object)
        SetValue(StyleSettingsProperty, value)
      End Set
    End Property
    Public Property DisplayMember As String
      Get
        Return DisplayMemberPath
      End Get
      Set(value As String)
        DisplayMemberPath = value
      End Set
    End Property
    Public Property ValueMember As String
      Get
        Return SelectedValuePath
      End Get
      Set(value As String)
        SelectedValuePath = value
      End Set
    End Property
    ''' <summary>
    ''' AllowAutoComplete and DisplayFormatString are never read in this stub, so typed text is not
    ''' completed from the items and shown items are not formatted, unlike DevExpress.
    ''' </summary>
    Public Property AllowAutoComplete As Boolean = True
    Public Property DisplayFormatString As String

    ''' <summary>The caret position of the editable text box of the template.</summary>
    Public Property CaretIndex As Integer
      Get
        Dim tb = TryCast(Template?.FindName("PART_EditableTextBox", Me), TextBox)
        Return If(tb Is Nothing, If(Text, "").Length, tb.CaretIndex)
      End Get
      Set(value As Integer)
        Dim tb = TryCast(Template?.FindName("PART_EditableTextBox", Me), TextBox)
        If tb IsNot Nothing Then tb.CaretIndex = value
      End Set
    End Property

    Public Sub ShowPopup()
      IsDropDownOpen = True
    End Sub

    Private Shared Sub OnEditValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim c = DirectCast(d, ComboBoxEdit)
      If Not c.Syncing Then
        c.Syncing = True
        If String.IsNullOrEmpty(c.SelectedValuePath) Then
          c.SelectedItem = e.NewValue
        Else
          c.SelectedValue = e.NewValue
        End If
        If c.SelectedItem Is Nothing AndAlso c.IsEditable Then c.Text = Convert.ToString(e.NewValue)
        c.Syncing = False
      End If
      c.OnEditValueChangedCore(New EditValueChangedEventArgs(e.OldValue, e.NewValue))
    End Sub
    Protected Overridable Sub OnEditValueChangedCore(e As EditValueChangedEventArgs)
      RaiseEvent EditValueChanged(Me, e)
    End Sub
    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
      MyBase.OnSelectionChanged(e)
      If Syncing Then Return
      Syncing = True
      EditValue = If(String.IsNullOrEmpty(SelectedValuePath), SelectedItem, SelectedValue)
      Syncing = False
    End Sub
  End Class

  ''' <summary>Style settings of a combo box with a search box (kept as a marker).</summary>
  Public Class SearchComboBoxStyleSettings
    Inherits DependencyObject
  End Class

  Public Class ListBoxEditItem
    Inherits ListBoxItem
  End Class

  ''' <summary>List box; EditValue follows the selected item.</summary>
  Public Class ListBoxEdit
    Inherits ListBox
    Public Shared ReadOnly EditValueProperty As DependencyProperty = DependencyProperty.Register("EditValue", GetType(Object), GetType(ListBoxEdit), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnEditValueChanged))
    Public Property IsAllItemsVisibleCalculated As Boolean
    Public Property EditValue As Object
      Get
        Return GetValue(EditValueProperty)
      End Get
      Set(value As Object)
        SetValue(EditValueProperty, value)
      End Set
    End Property
    Private Shared Sub OnEditValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim l = DirectCast(d, ListBoxEdit)
      If Not Object.Equals(l.SelectedItem, e.NewValue) Then l.SelectedItem = e.NewValue
    End Sub
    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
      MyBase.OnSelectionChanged(e)
      EditValue = SelectedItem
    End Sub
    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
      Return New ListBoxEditItem()
    End Function
    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
      Return TypeOf item Is ListBoxEditItem
    End Function
  End Class

  ''' <summary>An SVG image by URI; the stand-in has no SVG renderer, so it gives no image (Nothing) and keeps Uri and Size.</summary>
  <MarkupExtensionReturnType(GetType(ImageSource))>
  Public Class SvgImageSourceExtension
    Inherits MarkupExtension
    Public Property Uri As Uri
    Public Property Size As Size
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
      Return Nothing
    End Function
  End Class

  ''' <summary>The element form of SvgImageSource (used inside property elements).</summary>
  Public Class SvgImageSource
    Inherits MarkupExtension
    Public Property Uri As Uri
    Public Property Size As Size
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
      Return Nothing
    End Function
  End Class

End Namespace

Namespace DevExpress.Xpf.Editors.DateNavigator
  ''' <summary>Calendar on the WPF Calendar; SelectedDates and EditValue follow its selection.</summary>
  Public Class DateNavigator
    Inherits Calendar
    Public Shared ReadOnly EditValueProperty As DependencyProperty = DependencyProperty.Register("EditValue", GetType(Object), GetType(DateNavigator), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnEditValueChanged))
    Public Property EditValue As Object
      Get
        Return GetValue(EditValueProperty)
      End Get
      Set(value As Object)
        SetValue(EditValueProperty, value)
      End Set
    End Property
    ''' <summary>The selected dates; setting it replaces the selection.</summary>
    Public Shadows Property SelectedDates As IList(Of Date)
      Get
        Return MyBase.SelectedDates
      End Get
      Set(value As IList(Of Date))
        MyBase.SelectedDates.Clear()
        For Each d In If(value, New List(Of Date))
          MyBase.SelectedDates.Add(d)
        Next
      End Set
    End Property
    Private Shared Sub OnEditValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim n = DirectCast(d, DateNavigator)
      If TypeOf e.NewValue Is Date AndAlso Not Object.Equals(n.SelectedDate, e.NewValue) Then n.SelectedDate = CDate(e.NewValue)
    End Sub
    Protected Overrides Sub OnSelectedDatesChanged(e As SelectionChangedEventArgs)
      MyBase.OnSelectedDatesChanged(e)
      EditValue = SelectedDate
    End Sub
  End Class

End Namespace

Namespace DevExpress.Xpf.Editors.DateNavigator.Controls
  Public Class DateNavigatorCalendarCellButton
    Inherits Button
  End Class
End Namespace

Namespace DevExpress.Xpf.Editors.Settings
  ''' <summary>Editor settings of a grid column: display format and mask.</summary>
  Public Class BaseEditSettings
    Inherits FrameworkContentElement
    Public Shared ReadOnly DisplayFormatProperty As DependencyProperty = Reg("DisplayFormat", GetType(String), GetType(BaseEditSettings))
    Public Property DisplayFormat As String
      Get
        Return GetValue(DisplayFormatProperty)
      End Get
      Set(value As String)
        SetValue(DisplayFormatProperty, value)
      End Set
    End Property
    ''' <summary>
    ''' BaseEditSettings and TextEditSettings only store their values in this stub; no cell editor
    ''' is built from them, so DisplayFormat, masks, alignment and wrapping have no effect on a grid
    ''' column, unlike DevExpress.
    ''' </summary>
    Public Property HorizontalContentAlignment As HorizontalAlignment
  End Class
  Public Class TextEditSettings
    Inherits BaseEditSettings
    Public Property MaskType As DevExpress.Xpf.Editors.MaskType
    Public Property Mask As String
    Public Property MaskUseAsDisplayFormat As Boolean
    Public Property TextWrapping As TextWrapping
  End Class
End Namespace
