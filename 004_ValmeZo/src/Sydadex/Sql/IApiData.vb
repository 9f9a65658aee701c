Imports ValmeZo

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' The shape of the data an API resource returns: a named value (an expression) or a
    ''' directory of further items, optionally referencing a named entity.
    ''' </summary>
    Public Interface IApiData
        Inherits IContainer(Of IApiData)

        Property DirectoryKind As ApiDirectoryKind
        ReadOnly Property IsDirectory As Boolean
        Property Expression As IExpression
        Property Visible As Boolean
        Property Name As String
        Property TopFilter As TopFilter
        Property IsNullable As Boolean?
        Property EntityName As String
        Property ReferencedEntityName As String
        ''' <summary>
        ''' The items of the referenced entity when there is one, otherwise the own items.
        ''' </summary>
        ReadOnly Property ActualItems As IEnumerable(Of IApiData)

    End Interface

End Namespace
