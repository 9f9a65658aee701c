Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Access granted by an authorization: D deny, R read, RW read and write. Read and ReadWrite
    ''' are their long names; All grants everything.
    ''' </summary>
    Public Enum AccessType
        D
        R
        RW
        All
    End Enum
End Namespace
