Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Part of a query over a catalog that one central table serves on its own: the dimensions of
    ''' the query with the measures that table reaches. A cube loads each one into a table of its
    ''' own.
    ''' </summary>
    Public Class AtomicQuery
        Implements IAtomicQuery

        Public Sub New()
        End Sub

        Public Sub New(name As String, sydadexSql As String, centralTable As ITable)
            Me.Name = name
            Me.SydadexSql = sydadexSql
            Me.CentralTable = centralTable
        End Sub

        Public Property Name As String Implements IAtomicQuery.Name
        Public Property SydadexSql As String Implements IAtomicQuery.SydadexSql

        ''' <summary>
        ''' Table the query starts from; Nothing when the query was not split over a catalog.
        ''' </summary>
        <NoSerialize>
        Public Property CentralTable As ITable

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
