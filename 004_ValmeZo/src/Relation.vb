' Describes a link from one entity to another through a reflected property. It exposes the target
' type, its cached EntityType and its foreign key columns, builds filter strings for loading
' related entities, and assigns loaded entities back onto the owner.
Imports System.Reflection
Imports Sydadex.Sql

Public Class Relation

    Public Sub New(prop As PropertyInfo)
        PropertyInfo = prop

        ' ForeignKeyColumns stays Nothing for properties whose type is not an entity type.
        If prop.IsEntityType Then
            ForeignKeyColumns = prop.ForeignKeyColumns.ToList
        End If
    End Sub

    Private ReadOnly PropertyInfo As PropertyInfo

    Public ReadOnly ForeignKeyColumns As IEnumerable(Of String)

    Public ReadOnly Property PropertyType As Type
        Get
            Return Me.PropertyInfo.PropertyType
        End Get
    End Property

    Public ReadOnly Property PropertyEntityType As EntityType
        Get
            ' The implicit conversion from Type returns the cached EntityType for the property's
            ' type.
            Return PropertyType
        End Get
    End Property

    Public ReadOnly Property DeclaringType As Type
        Get
            Return PropertyInfo.DeclaringType
        End Get
    End Property

    Public Function ForeignKeyFilter(entities As IEnumerable(Of Entity), Optional additionalFilter As String = Nothing) As String
        Dim keyFilterProperty = PropertyInfo.ForeignKeyFilter(entities)
        ' SkipNulls drops a missing filter, so the result is the key filter alone or the key
        ' filter ANDed with the extra filter.
        Return {keyFilterProperty, additionalFilter}.SkipNulls.JoinAND
    End Function

    Public Function ForeignKeyFilter(entity As Entity, Optional additionalFilter As String = Nothing) As String
        Return ForeignKeyFilter({entity}, additionalFilter)
    End Function

    Public Sub SetValue(obj As Entity, value As Entity)
        PropertyInfo.SetValue(obj, value)
    End Sub

    Public Shared Widening Operator CType(prop As PropertyInfo) As Relation
        ' Unlike EntityType, each conversion builds a new Relation and reads the foreign key
        ' columns again.
        Return New Relation(prop)
    End Operator

    Public ReadOnly Property AddForeignKeySentence As String
        Get
            ' The statement is regenerated from the property on every read.
            Return DB.AddForeignKey(Me.PropertyInfo)
        End Get
    End Property
End Class
