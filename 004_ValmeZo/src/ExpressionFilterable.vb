Option Explicit On
Option Strict On

Imports System.Linq
Imports Sydadex.Sql

''' <summary>
''' Always built with a new MultiPredicate passed to the base.
''' </summary>
Public Class ExpressionFilterable

    Inherits SydadexExpression

    Public Sub New()
        MyBase.New(New MultiPredicate)
    End Sub

    Sub New(o As Object)
        MyBase.New(o, New MultiPredicate)
        If TypeOf o Is IExpression Then
            ' Set only for IExpression input, and only if a catalog exists at construction.
            RecalculateCatalogOnParentChanged = Me.Catalog IsNot Nothing
        End If
    End Sub

    ''' <summary>
    ''' The expression in Sydadex SQL with a guid only where the name of the business item alone
    ''' does not tell which item it is (as PredicateBase gives it for a predicate).
    ''' </summary>
    Public Function SydadexSqlWithoutUnnecessaryGuids() As String
        Return Catalog.RemoveUnnecessaryGuids(CType(Me, IExpression).SydadexSqlWithGuids)
    End Function

    Public Overrides Property Catalog() As ICommonCatalog
        Get
            ' Hidden for a query's final filter or a calculated column's expression. The setter
            ' still stores it, so it returns once neither holds.
            If Me.IsFinalFilter OrElse Me.IsExpressionInCalculateColumn Then
                Return Nothing
            Else
                Return MyBase.Catalog
            End If
        End Get
        Set(value As ICommonCatalog)
            MyBase.Catalog = value
        End Set
    End Property

    Public ReadOnly Property IsExpressionInCalculateColumn() As Boolean
        Get
            If TypeOf ParentExpression Is Query Then
                Dim q = DirectCast(ParentExpression, Query)
                Return q.Columns IsNot Nothing AndAlso q.Columns.Any(Function(c) c.SydadexExpression Is Me AndAlso c.IsCalculated)
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property IsFinalFilter() As Boolean
        Get
            Return TypeOf ParentExpression Is IQuery AndAlso ParentExpression.Cast(Of IQuery).FinalFilter Is Me
        End Get
    End Property

End Class
