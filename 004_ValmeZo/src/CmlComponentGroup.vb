''' <summary>
''' Holds a named tree whose items are either CmlComponent leaves or nested groups, together with
''' the locations it references. AllComponents flattens the tree depth-first, keeping item order.
''' </summary>
<Sydadex.Sql.SDL("COMPONENTS")>
Public Class CmlComponentGroup
    Implements ICmlComponent

    Public Property References As IEnumerable(Of ComponentsLocation)

    Public Property Name As String Implements ICmlComponent.Name

    <Sydadex.Sql.Content>
    Public Property Items As IEnumerable(Of ICmlComponent)

    Public ReadOnly Property ItemsOrdered As IEnumerable(Of ICmlComponent)
        Get
            ' Sorting descending on the Boolean puts True, the components, before groups; ties
            ' within each kind are ordered by name.
            Return Me.Items.OrderByDescending(Function(cml) TypeOf cml Is CmlComponent).ThenBy(Function(cml) cml.Name)
        End Get
    End Property

    Public Iterator Function AllComponents() As IEnumerable(Of CmlComponent)
        For Each cml In Me.Items.EmptyIfNull
            If TypeOf cml Is CmlComponent Then
                Yield DirectCast(cml, CmlComponent)
            Else
                ' Any item that is not a CmlComponent is treated as a nested group and flattened
                ' recursively.
                For Each sub_cml In cml.Cast(Of CmlComponentGroup).AllComponents
                    Yield sub_cml
                Next
            End If
        Next
    End Function
End Class
