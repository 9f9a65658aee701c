' Stand-in for DevExpress.Xpf.RichEdit and DevExpress.XtraRichEdit (DevExpress Rich Text Editor): a rich text box whose document keeps character properties, and the font dialog command.
Imports DevExpress.XtraRichEdit.API.Native

Namespace DevExpress.XtraRichEdit.API.Native
  Public Enum UnderlineType
    None
    [Single]
    [Double]
    Dotted
    Dashed
    Thick
  End Enum
  Public Enum StrikeoutType
    None
    [Single]
    [Double]
  End Enum

  ''' <summary>Character formatting; Nothing means "not set" (or mixed).</summary>
  Public Class CharacterPropertiesBase
    Public Property FontName As String
    Public Property FontSize As Single?
    Public Property Bold As Boolean?
    Public Property Italic As Boolean?
    Public Property AllCaps As Boolean?
    Public Property Subscript As Boolean?
    Public Property Superscript As Boolean?
    Public Property ForeColor As System.Drawing.Color?
    Public Property Underline As UnderlineType?
    Public Property UnderlineColor As System.Drawing.Color?
    Public Property Strikeout As StrikeoutType?
    Friend Sub CopyTo(other As CharacterPropertiesBase)
      other.FontName = FontName
      other.FontSize = FontSize
      other.Bold = Bold
      other.Italic = Italic
      other.AllCaps = AllCaps
      other.Subscript = Subscript
      other.Superscript = Superscript
      other.ForeColor = ForeColor
      other.Underline = Underline
      other.UnderlineColor = UnderlineColor
      other.Strikeout = Strikeout
    End Sub
  End Class
  Public Class CharacterProperties
    Inherits CharacterPropertiesBase
    Friend Property Range As DocumentRange
  End Class

  Public Class DocumentRange
    Public Sub New(start As Integer, length As Integer)
      Me.Start = start
      Me.Length = length
    End Sub
    Public ReadOnly Property Start As Integer
    Public ReadOnly Property Length As Integer
  End Class

  ''' <summary>The document of a rich edit control: its text, its default character properties and those of its whole range.</summary>
  Public Class Document
    Private ReadOnly Owner As Global.DevExpress.Xpf.RichEdit.RichEditControl
    Private ReadOnly RangeProperties As New CharacterProperties
    Friend Sub New(owner As Global.DevExpress.Xpf.RichEdit.RichEditControl)
      Me.Owner = owner
    End Sub
    Public ReadOnly Property DefaultCharacterProperties As New CharacterProperties
    Public ReadOnly Property Range As DocumentRange
      Get
        Return New DocumentRange(0, Text.Length)
      End Get
    End Property
    Public ReadOnly Property Text As String
      Get
        Return New System.Windows.Documents.TextRange(Owner.FlowDocument.ContentStart, Owner.FlowDocument.ContentEnd).Text
      End Get
    End Property
    ''' <summary>The properties of a range: those set on the range, else the defaults (one run of formatting here).</summary>
    Public Function BeginUpdateCharacters(range As DocumentRange) As CharacterProperties
      ' The range only tags the result: every range gets the same values, the defaults until
      ' EndUpdateCharacters has run and then the properties last ended. DevExpress instead reads
      ' that range's own formatting.
      Dim result As New CharacterProperties With {.Range = range}
      DefaultCharacterProperties.CopyTo(result)
      If RangeSet Then RangeProperties.CopyTo(result)
      Return result
    End Function
    Public Sub EndUpdateCharacters(properties As CharacterProperties)
      ' Only stores the values for later reads, and for all ranges alike; unlike DevExpress, no
      ' text in the flow document changes its look.
      properties.CopyTo(RangeProperties)
      RangeSet = True
    End Sub
    Friend Property RangeSet As Boolean
    Friend Sub ResetRange()
      RangeSet = False
    End Sub
  End Class
End Namespace

Namespace DevExpress.Xpf.RichEdit
  ''' <summary>Rich text box with the vendor's document model.</summary>
  Public Class RichEditControl
    Inherits RichTextBox
    Public Sub New()
      Document = New DevExpress.XtraRichEdit.API.Native.Document(Me)
    End Sub
    Public Shadows ReadOnly Property Document As DevExpress.XtraRichEdit.API.Native.Document
    ''' <summary>The WPF flow document that holds the text.</summary>
    Public ReadOnly Property FlowDocument As System.Windows.Documents.FlowDocument
      Get
        Return MyBase.Document
      End Get
    End Property
    ''' <summary>Brings bound values up to date by running a layout pass.</summary>
    Public Sub ForceEvaluateBindings()
      UpdateLayout()
    End Sub
  End Class
End Namespace

Namespace DevExpress.XtraRichEdit.Commands
  ''' <summary>Opens a font dialog for the document's range and applies the choice to it.</summary>
  Public Class ShowFontFormCommand
    Private ReadOnly Control As DevExpress.Xpf.RichEdit.RichEditControl
    Public Sub New(control As DevExpress.Xpf.RichEdit.RichEditControl)
      Me.Control = control
    End Sub
    Public Sub Execute()
      Dim doc = Control.Document
      ' Works on the whole document, not the selection, and shows a plain dialog of family, size,
      ' bold, italic, underline, strikeout and all caps in place of the DevExpress font form.
      Dim cp = doc.BeginUpdateCharacters(doc.Range)
      Dim family As New ComboBox With {.ItemsSource = Fonts.SystemFontFamilies.Select(Function(f) f.Source).OrderBy(Function(s) s).ToList(), .IsEditable = True, .Text = cp.FontName, .Margin = New Thickness(4)}
      Dim size As New TextBox With {.Text = If(cp.FontSize.HasValue, cp.FontSize.Value.ToString(), ""), .Margin = New Thickness(4)}
      Dim bold As New CheckBox With {.Content = "Bold", .IsChecked = cp.Bold = True, .Margin = New Thickness(4)}
      Dim italic As New CheckBox With {.Content = "Italic", .IsChecked = cp.Italic = True, .Margin = New Thickness(4)}
      Dim underline As New CheckBox With {.Content = "Underline", .IsChecked = cp.Underline.HasValue AndAlso cp.Underline.Value <> UnderlineType.None, .Margin = New Thickness(4)}
      Dim strike As New CheckBox With {.Content = "Strikeout", .IsChecked = cp.Strikeout.HasValue AndAlso cp.Strikeout.Value <> StrikeoutType.None, .Margin = New Thickness(4)}
      Dim caps As New CheckBox With {.Content = "All caps", .IsChecked = cp.AllCaps = True, .Margin = New Thickness(4)}
      Dim ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(4)}
      Dim cancel As New Button With {.Content = "Cancel", .IsCancel = True, .Width = 80, .Margin = New Thickness(4)}
      Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
      buttons.Children.Add(ok)
      buttons.Children.Add(cancel)
      Dim panel As New StackPanel With {.Margin = New Thickness(8)}
      For Each el As UIElement In {family, size, bold, italic, underline, strike, caps, buttons}
        panel.Children.Add(el)
      Next
      Dim w As New Window With {.Title = "Font", .Content = panel, .SizeToContent = SizeToContent.WidthAndHeight, .Owner = Window.GetWindow(Control), .WindowStartupLocation = WindowStartupLocation.CenterOwner, .ResizeMode = ResizeMode.NoResize}
      AddHandler ok.Click, Sub() w.DialogResult = True
      If w.ShowDialog() = True Then
        cp.FontName = If(String.IsNullOrWhiteSpace(family.Text), Nothing, family.Text)
        Dim s As Single
        cp.FontSize = If(Single.TryParse(size.Text, s), s, CType(Nothing, Single?))
        cp.Bold = bold.IsChecked = True
        cp.Italic = italic.IsChecked = True
        ' Only Single or None comes back, so a Double or Dotted style read in is lost on OK.
        cp.Underline = If(underline.IsChecked = True, UnderlineType.Single, UnderlineType.None)
        cp.Strikeout = If(strike.IsChecked = True, StrikeoutType.Single, StrikeoutType.None)
        cp.AllCaps = caps.IsChecked = True
        doc.EndUpdateCharacters(cp)
      End If
    End Sub
  End Class
End Namespace
