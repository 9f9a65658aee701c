Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' How a LOAD writes its target table; it decides which audit columns the table gets.
    ''' </summary>
    Public Enum EtlType As Integer
        Insert = 0
        Update = 1
        Upsert = 2
        Merge = 3
        ''' <summary>Deletes the target rows found in the source.</summary>
        Remove = 4
        ''' <summary>Deletes the target rows found in the source, then inserts the source.</summary>
        EraseInsert = 5
        ''' <summary>Empties the target, then inserts the source.</summary>
        EraseAllInsert = 6
        ''' <summary>Keeps the old versions of changed rows, closed by the end date.</summary>
        History = 7
        HistoricoMaestro = 8
    End Enum
End Namespace
