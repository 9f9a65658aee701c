Imports ValmeZo
Imports Sydadex.Sql

Partial Public Class EtlEnvironment

    Private _IsDefault As Boolean

    ''' <summary>
    ''' The environment the program makes active when the project is opened. Only one environment
    ''' of a project is the default: setting it clears the flag on the others.
    ''' </summary>
    Public Property IsDefault As Boolean Implements IEnvironment.IsDefault
        Get
            Return _IsDefault
        End Get
        Set(value As Boolean)
            _IsDefault = value
            If value AndAlso Entornos IsNot Nothing Then
                For Each other In Entornos
                    If other IsNot Me Then other._IsDefault = False
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' The SQL dialect of the environment's database.
    ''' </summary>
    Public Property Dialect As SqlDialect Implements IEnvironment.Dialect

End Class
