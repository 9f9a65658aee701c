Imports Sydadex.Sql

Public MustInherit Class ItemInfo(Of T)

    ''' <summary>
    ''' This fills each property whose name matches both a value of T and a column of the row. Null
    ''' cells and names with no matching column leave the property at its default.
    ''' </summary>
    ''' <summary>
    ''' An item described in code rather than read from a metadata row.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Sub New(row As DataRow)

        For Each item As T In GetEnumValues(Of T)()

            Dim n As String = item.ToString

            If row.ContainsColumn(n) Then

                Dim propiedad As Reflection.PropertyInfo = Me.GetType.GetPropertyByName(n)
                If row.IsNull(n) = False And propiedad IsNot Nothing Then
                    Dim valor = CreateFrom(propiedad.PropertyType, row.Item(n), Nothing)
                    propiedad.SetValue(Me, valor)
                End If

            End If

        Next


    End Sub
End Class
