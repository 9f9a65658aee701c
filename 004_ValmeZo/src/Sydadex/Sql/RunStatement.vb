Namespace Global.Sydadex.Sql
    ''' <summary>RUN file: runs a script or job file.</summary>
    Public Class RunStatement
        Inherits CommandStatement
    End Class
End Namespace
