' Gives a DevExpress BarItem an attached Width that is applied through its RibbonControl's
' resources. A change finds the ancestor ribbon and maps the item type to its link-control type.
' It then gets or creates the implicit style keyed by that type. A DataTrigger is added that fires
' when a control's LinkInfo.Item equals this bar item, and it binds the control's Width to the
' attached value.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Ribbon
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Behaviors
Public NotInheritable Class BarItemAttachedProperties

    Public Shared ReadOnly WidthProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("Width",
                                            GetType(Double),
                                            GetType(BarItemAttachedProperties),
                                            New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnWidthChanged)))

    Public Shared Function GetWidth(bi As BarItem) As Double
        Return CDbl(bi.GetValue(WidthProperty))
    End Function

    Public Shared Sub SetWidth(bi As BarItem, value As Double)
        bi.SetValue(WidthProperty, value)
    End Sub

    Private Shared Sub OnWidthChanged(bi As BarItem, e As DependencyPropertyChangedEventArgs)
        ' If the item is not yet under a RibbonControl in the logical tree, the change is ignored
        ' and later changes are needed to apply it.
        If bi Is Nothing OrElse e.NewValue Is Nothing Then Exit Sub
        Dim ribbon = bi.LogicalTreeAncestor(Of RibbonControl)
        If ribbon Is Nothing Then Exit Sub

        Dim tipoControl As Type = BarItemLinkCreator.Default.GetItemType(bi.GetType)
        Dim tipoControlStyle As Type = BarItemLinkControlCreator.Default.GetItemType(tipoControl)
        Dim style = TryCast(ribbon.Resources(tipoControlStyle), Style)

        If style Is Nothing Then
            style = New Style(tipoControlStyle)
        Else
            ' ResourceDictionary.Add throws on an existing key, so the old entry is removed before
            ' the same style is added back at the end.
            ribbon.Resources.Remove(tipoControlStyle)
        End If

        ' A trigger is identified by its ConverterParameter being this exact bar item instance, so
        ' each item gets at most one trigger per style.
        Dim dt = CType(style.Triggers.Where(Function(t As TriggerBase) TypeOf (t) Is DataTrigger AndAlso
                                                                       CType(CType(t, DataTrigger).Binding, Binding).ConverterParameter Is bi).FirstOrDefault, DataTrigger)

        If dt Is Nothing Then
            dt = New DataTrigger With
                {
                    .Binding = New Binding(String.Format("{0}.{1}", "LinkInfo", "Item")) With
                        {
                            .RelativeSource = RelativeSource.Self,
                            .Converter = DorsaVel.Converters.AreEqualConverter.Singleton,
                            .ConverterParameter = bi
                        },
                    .Value = True
               }

            ' The setter binds to the attached Width instead of copying the number, so later width
            ' changes flow through the existing trigger without adding another.
            dt.Setters.Add(New Setter(FrameworkElement.WidthProperty,
                                      New Binding With
                                          {
                                              .Path = New PropertyPath(WidthProperty),
                                              .Source = bi
                                          }))

            style.Triggers.Add(dt)
        End If

        ribbon.Resources.Add(tipoControlStyle, style)
    End Sub

End Class
End Namespace
