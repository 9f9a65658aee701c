Imports System.Runtime.CompilerServices

Public Module ExtensionesDeDataModel

    ''' <summary>
    ''' The table of the model with this identifier (full names compared without brackets or case),
    ''' or Nothing.
    ''' </summary>
    <Extension>
    Public Function FindTable(model As IDataModel, identifier As IIdentifier) As ITableModel
        If model Is Nothing OrElse identifier Is Nothing Then Return Nothing
        Return model.TableModels.EmptyIfNull.FirstOrDefault(Function(t) t.Identifier IsNot Nothing AndAlso SameName(t.Identifier.FullName, identifier.FullName))
    End Function

    ''' <summary>
    ''' The tables that join to this one: those with a join whose ParentName is its full name.
    ''' </summary>
    <Extension>
    Public Function FindTableChildren(model As IDataModel, table As ITableModel) As IEnumerable(Of ITableModel)
        If model Is Nothing OrElse table?.Identifier Is Nothing Then Return Nothing
        Dim parentName = table.Identifier.FullName
        Return model.TableModels.EmptyIfNull.Where(Function(t) t IsNot table AndAlso t.Joins.EmptyIfNull.Any(Function(j) SameName(j.ParentName, parentName))).ToList
    End Function

    Private Function SameName(a As String, b As String) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return False
        Return String.Equals(a.Replace("[", "").Replace("]", ""), b.Replace("[", "").Replace("]", ""), StringComparison.OrdinalIgnoreCase)
    End Function

End Module
