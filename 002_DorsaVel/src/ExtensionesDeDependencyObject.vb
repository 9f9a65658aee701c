Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Ribbon
Imports System.Windows.Threading
Imports DorsaVel.Paneles

Public Module ExtensionesDeDependencyObject

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetTextWidth(dp As DependencyObject, ByVal text As String) As Double
        If TypeOf dp Is TextBlock Then
            ' TextBlock has its own measuring helper. Other elements read the inherited TextBlock
            ' font properties, so any DependencyObject can be measured.
            Return ExtensionesDeTextBlock.GetTextSize(dp.Cast(Of TextBlock)(), text).Width
        Else
            ' The layout is always left-to-right in the current culture, and PixelsPerDip keeps
            ' the width in device-independent units for the current display scaling.
            Return New FormattedText(text, Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(TextBlock.GetFontFamily(dp), TextBlock.GetFontStyle(dp), TextBlock.GetFontWeight(dp), TextBlock.GetFontStretch(dp)), TextBlock.GetFontSize(dp), TextBlock.GetForeground(dp), CronoApplication.PixelsPerDip).Width
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function FindRibbon(d As DependencyObject) As RibbonControl
        Dim control = d.VisualTreeAncestor(Of RibbonControl)()
        ' Controls shown in a page group popup sit in a separate visual tree with no RibbonControl
        ' above them, so the ribbon is taken from the popup group instead. Returns Nothing if
        ' neither is found.
        Return If(control, DirectCast(d.VisualTreeAncestor(Of RibbonPageGroupInPopupControl)(), RibbonPageGroupControl)?.Ribbon)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function VisualTreeAncestor(Of T)(element As DependencyObject) As T
        ' Because the walk is lazy, it stops at the nearest match and returns the default of T
        ' when there is none.
        Return element.VisualTreeAncestors(Of T)().FirstOrDefault()
    End Function

    ''' <summary>
    ''' Walks up the logical tree until a parent of the given type parameter is found
    ''' </summary>
    ''' <typeparam name="T">The type of parent to look for</typeparam>
    ''' <param name="element">The child element used to start the walk</param>
    ''' <returns>The first parent of the type sought, or Nothing.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function LogicalTreeAncestor(Of T)(element As DependencyObject) As T
        ' A match is the exact type, a subclass, or an implementer when T is an interface. The
        ' starting element itself is never tested.
        Dim type As Type = GetType(T)

        Do
            element = LogicalTreeHelper.GetParent(element)

            If element IsNot Nothing AndAlso (element.[GetType]().IsSubclassOf(type) OrElse element.[GetType]() Is type OrElse (type.IsInterface AndAlso type.IsAssignableFrom(element.[GetType]()))) Then
                Exit Do
            End If
        Loop While element IsNot Nothing

        ' When the root is passed without a match, element is Nothing and the result is the
        ' default of T.
        Return CTypeDynamic(Of T)(element)
    End Function

    ''' <summary>
    ''' Returns an IEnumerable travrse of all the visual ancestors of the given type.
    ''' </summary>
    ''' <typeparam name="T">The type of ancestor to look for</typeparam>
    ''' <param name="element">The element to start the visual tree walk with.</param>
    ''' <returns>An IEnumberable to walk.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function VisualTreeAncestors(Of T)(element As DependencyObject) As IEnumerable(Of T)
        Dim type As Type = GetType(T)
        Dim parent As DependencyObject = element

        Do
            ' Text elements such as a Run are not Visuals, and VisualTreeHelper.GetParent throws
            ' for them, so their logical Parent is followed instead.
            If TypeOf parent Is Documents.TextElement Then
                parent = DirectCast(parent, FrameworkContentElement).Parent
            Else
                parent = System.Windows.Media.VisualTreeHelper.GetParent(parent)

            End If

            ' Every match up to the root is yielded, nearest first.
            If parent IsNot Nothing AndAlso (parent.[GetType]().IsSubclassOf(type) OrElse parent.[GetType]() Is type OrElse (type.IsInterface AndAlso type.IsAssignableFrom(parent.[GetType]()))) Then
                Yield CTypeDynamic(Of T)(parent)
            End If
        Loop While parent IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns an IEnumerable walk of all the visual children in the tree that match the given type parameter.
    ''' </summary>
    ''' <typeparam name="T">The type of child to look for.</typeparam>
    ''' <param name="element">The element to start the walk with</param>
    ''' <returns>An IEnumerable to walk.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function VisualTreeChilds(Of T)(element As DependencyObject) As IEnumerable(Of T)
        Dim type As Type = GetType(T)
        ' Unlike the ancestor walks, interfaces are not matched here.
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(element) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(element, i)
            ' The walk does not descend below a matching child, so matches nested inside a match
            ' are not yielded. VisualTreeDescendants covers those.
            If child.[GetType]().IsSubclassOf(type) OrElse child.[GetType]() Is type Then
                Yield CTypeDynamic(Of T)(child)
            Else
                For Each desc As T In child.VisualTreeChilds(Of T)()
                    Yield desc
                Next
            End If
        Next
    End Function

    '/// <summary>
    '/// Returns an IEnumberable to walk the visual tree for decendents in this tree that match
    '/// the given type parameter.
    '/// </summary>
    '/// <typeparam name="T">The type parameter to look for.</typeparam>
    '/// <param name="element">The element to start the tree walk with.</param>
    '/// <returns>An IEnumerable to walk.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function VisualTreeDescendants(Of T)(element As DependencyObject) As IEnumerable(Of T)
        For Each child As T In element.VisualTreeChilds(Of T)()
            Yield child
            ' Each match is yielded once: VisualTreeChilds stops at it, and the walk restarts
            ' below it.
            For Each decendant As T In CTypeDynamic(Of DependencyObject)(child).VisualTreeDescendants(Of T)()
                Yield decendant
            Next
        Next
    End Function

    '/// <summary>
    '/// Returns an IEnumberable to walk the logical tree of decendents in this tree that match
    '/// the given type parameter.
    '/// </summary>
    '/// <typeparam name="T">The type parameter to look for.</typeparam>
    '/// <param name="element">The element to start the tree walk with.</param>
    '/// <returns>An IEnumerable to walk.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Iterator Function LogicalTreeChildren(Of T)(element As DependencyObject) As IEnumerable(Of T)
        Dim type As Type = GetType(T)

        ' Logical children can be plain objects such as strings. They are yielded only if they
        ' match, and they are never descended into. As with the visual walk, the descent stops at
        ' a match.
        For Each child As Object In LogicalTreeHelper.GetChildren(element)
            If child.[GetType]().IsSubclassOf(type) OrElse child.[GetType]() Is type Then
                Yield CTypeDynamic(Of T)(child)
            ElseIf TypeOf child Is DependencyObject Then
                For Each descendant As T In DirectCast(child, DependencyObject).LogicalTreeChildren(Of T)()
                    Yield descendant
                Next
            End If
        Next
    End Function
End Module
