Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Threading
Imports Crono.Sql

Public Module ExtensionesDeFrameworkElement
    <Runtime.CompilerServices.Extension()>
    Public Sub NotifySomePropertiesMightHaveChanged(obj As FrameworkElement)
        ' Skipped under tests. Runs synchronously on the element's dispatcher, and DataContext
        ' must be a Sql.Clon.
        If Not CurrentDomain.IsTesting Then obj.Dispatcher.Invoke(Sub() CType(obj.DataContext, Clon).NotifySomePropertiesMightHaveChanged())
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function GetAllTextBlocksText(ele As FrameworkElement) As String
        If TypeOf ele Is TextBlock Then
            Return DirectCast(ele, TextBlock).GetText
        ElseIf ele IsNot Nothing Then
            Dim TextBlocks = ele.VisualTreeChilds(Of TextBlock)
            ' Texts are joined with single spaces and trimmed. The result is an empty string
            ' for a null element or when no TextBlock is found.
            If Not TextBlocks.IsNullOrEmpty Then Return String.Join(" ", TextBlocks.Select(Function(tb) tb.GetText)).Trim
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Extension Method for forcing WPF to apply bindings / templates and setters for all supplied controls immediately. 
    ''' </summary>
    Public Sub ForceEvaluateBindings(element As FrameworkElement)

        'ItemsControls controls that are showing collections (i.e. ListBox)

        If TypeOf element Is ItemsControl AndAlso Not DirectCast(element, ItemsControl).ItemsSource Is Nothing Then
            ForceLoadItems(DirectCast(element, ItemsControl))
        Else
            'Controls that aren't showing collections (e.g. button) don't have ItemsSource property, so ForceLoadItems() will not work for them
            element.ApplyTemplate() 'Applying templates generates the visual tree which will force bindings to be evaluated
            If element.DataContext Is Nothing Then element.DataContext = "Dummy" 'Setting DataContext to a dummy value to avoid another binding error

            TriggerUpdateOfInMemoryView() 'Force XAML to flush (evaluating bindings for all items)
        End If
    End Sub

    Private Sub ForceLoadItems(itemsHost As ItemsControl)
        Dim generator As Primitives.IItemContainerGenerator = itemsHost.ItemContainerGenerator
        ' Position -1 with a forward start begins generation at the first item.
        Dim pos = generator.GeneratorPositionFromIndex(-1)
        Using generator.StartAt(pos, Primitives.GeneratorDirection.Forward)
            For i = 0 To itemsHost.Items.Count
                Dim known As Boolean
                Dim container = generator.GenerateNext(known)
                ' Only newly realized containers are prepared and have their templates loaded.
                If known Then
                    generator.PrepareItemContainer(container)
                    If TypeOf container Is ContentControl AndAlso DirectCast(container, ContentControl).ContentTemplate IsNot Nothing Then
                        Dim itemControl = DirectCast(container, ContentControl)
                        ' The item template is loaded as a detached element with the item as
                        ' DataContext, then its bindings are forced recursively.
                        Dim contentElement = DirectCast(itemControl.ContentTemplate.LoadContent, FrameworkElement)
                        contentElement.DataContext = itemControl.Content
                        'Recursion
                        ForceEvaluateBindings(contentElement)
                    End If
                End If
            Next
        End Using
    End Sub

    Private Sub TriggerUpdateOfInMemoryView()
        ' A SystemIdle Invoke blocks until all higher-priority queued work, including pending
        ' binding and layout passes, has run.
        Dispatcher.CurrentDispatcher.Invoke(DispatcherPriority.SystemIdle,
        New DispatcherOperationCallback(Function(arg As Object) As Object
                                            Return Nothing
                                        End Function), Nothing)
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function ObtenerImagen(element As FrameworkElement) As Media.Imaging.RenderTargetBitmap
        ' Layout is updated first so ActualWidth and ActualHeight are current. When they are
        ' still 0, the declared Width and Height are used.
        element.UpdateLayout()

        Dim brush As New Media.VisualBrush(element)
        Dim visual As New Media.DrawingVisual()

        Dim context = visual.RenderOpen()

        Dim elementWidth = If(element.ActualWidth > 0, element.ActualWidth, element.Width)
        Dim elementHeight = If(element.ActualHeight > 0, element.ActualHeight, element.Height)
        ' Automatic sizes are taken from a measure pass when the element has no layout yet.
        If Double.IsNaN(elementWidth) OrElse Double.IsNaN(elementHeight) Then
            element.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            element.Arrange(New Rect(element.DesiredSize))
            If Double.IsNaN(elementWidth) Then elementWidth = element.DesiredSize.Width
            If Double.IsNaN(elementHeight) Then elementHeight = element.DesiredSize.Height
        End If

        ' Draw a white background
        context.DrawRectangle(Media.Brushes.White, Nothing, New Rect(0, 0, elementWidth, elementHeight))

        ' Draw the element
        context.DrawRectangle(brush, Nothing, New Rect(0, 0, elementWidth, elementHeight))

        context.Close()

        ' At 96 DPI one pixel equals one device-independent unit. The size is converted with
        ' CInt, which rounds: 100.5 becomes 100 and 101.5 becomes 102.
        Dim bitmap = New Media.Imaging.RenderTargetBitmap(CInt(elementWidth), CInt(elementHeight), 96, 96, Media.PixelFormats.Pbgra32)

        bitmap.Render(visual)

        Return bitmap
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub ClearBinding(element As FrameworkElement, dp As DependencyProperty)
        BindingOperations.ClearBinding(element, dp)
    End Sub

End Module
