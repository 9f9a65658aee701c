' Turns a SQL text into a diagram. Setting Sql parses the text as a single SELECT statement and
' assigns the resulting diagram to SqlDiagram, replacing it on every change. SqlDialect is stored
' as a plain dependency property with no change callback.
Imports System.Windows
Imports Crono.Sql

Namespace Controls
    Public Class SqlDiagram
        Inherits DiagramView

        Public Shared ReadOnly SqlProperty As DependencyProperty = DependencyProperty.Register(NameOf(Sql), GetType(String), GetType(SqlDiagram), New FrameworkPropertyMetadata(AddressOf OnSqlChanged))

        Public Property Sql As String
            Get
                Return GetValue(SqlProperty)
            End Get
            Set(qd As String)
                SetValue(SqlProperty, qd)
            End Set
        End Property

        Private Shared Sub OnSqlChanged(qd As SqlDiagram, e As DependencyPropertyChangedEventArgs)
            ' The null-conditional call skips Diagram() when parsing returns Nothing. The whole
            ' expression is wrapped in CoreModule.Try with Nothing as its second argument.
            qd.SqlDiagram = CoreModule.Try(Of IDiagram)(Function() ExtensionesParaParser.ParseSingleSelect(qd.Sql, Nothing)?.Diagram(), Nothing)
        End Sub

        Public Shared SqlDialectProperty As DependencyProperty = DependencyProperty.Register(NameOf(SqlDialect), GetType(Sydadex.Sql.SqlDialect), GetType(SqlDiagram))

        Public Property SqlDialect As Sydadex.Sql.SqlDialect
            Get
                Return GetValue(SqlDialectProperty)
            End Get
            Set(value As Sydadex.Sql.SqlDialect)
                SetValue(SqlDialectProperty, value)
            End Set
        End Property

    End Class

End Namespace
