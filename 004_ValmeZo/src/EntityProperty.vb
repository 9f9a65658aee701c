' Binds one reflected property to a specific entity instance, so callers can read and write its
' value and check its attributes without handling reflection directly. Entity.Properties builds
' these wrappers, and ParentRelation uses IsParent to find the property that points to the parent
' entity.
Imports System.Reflection
Imports Sydadex.Sql

Public Class EntityProperty
    Friend ReadOnly PropertyInfo As PropertyInfo
    Private ReadOnly Instance As Entity

    Sub New(ByVal prop As PropertyInfo, entity As Entity)
        Me.PropertyInfo = prop
        Me.Instance = entity
    End Sub

    ''' <summary>
    ''' Reads and writes go through the stored instance, so a change here changes the entity itself
    ''' and can turn its state to Modified.
    ''' </summary>
    Public Property Value As Object
        Get
            Return PropertyInfo.Get(Instance)
        End Get
        Set(ByVal value As Object)
            PropertyInfo.Set(Instance, value)
        End Set
    End Property

    Public ReadOnly Property IsPrimaryKey As Boolean
        Get
            Return PropertyInfo.HasAttribute(Of PrimaryKeyAttribute)()
        End Get
    End Property

    Public ReadOnly Property IsParent As Boolean
        Get
            Return PropertyInfo.HasAttribute(Of ParentAttribute)()
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return PropertyInfo.Name
        End Get
    End Property

    Public ReadOnly Property PropertyType As Type
        Get
            Return PropertyInfo.PropertyType
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' A property with no set accessor counts as read-only.
            Return PropertyInfo.SetMethod Is Nothing
        End Get
    End Property

End Class
