Namespace Global.Sydadex.Sql
    ''' <summary>GRID [options] SELECT ...: the rows shown in a grid.</summary>
    Public Class GridStatement
        Inherits QueryCommandStatement
    End Class
End Namespace
