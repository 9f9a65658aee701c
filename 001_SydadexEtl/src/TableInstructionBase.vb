' Base for table instructions that works out which project catalogs use the table. CreateITable
' builds a table object from the main identifier's schema and name. CatalogsWithReference checks
' each catalog's UsesTable against that object and keeps the result until ForgetCatalogReferences
' clears it.
Imports Sydadex.Sql

Public MustInherit Class TableInstructionBase
    Inherits InstruccionBase

    Public Sub New(file As SydadexFile, i As Sql.IInstruccion)
        MyBase.New(file, i)
    End Sub

    Public Function CreateITable() As Sql.ITable
        Return New Common.CommonTable(Me.MainIdentifier.Schema, Me.MainIdentifier.Name)
    End Function

    Private _CatalogsWithReference As IEnumerable(Of Common.ICommonCatalog)
    Public ReadOnly Property CatalogsWithReference As IEnumerable(Of Common.ICommonCatalog)
        Get
            ' The value is read outside the lock and read again under the lock on SydadexFile, so
            ' two threads do not both scan the catalogs. ToList stores a finished list instead of
            ' a query that would run again.
            Dim result = _CatalogsWithReference
            If result Is Nothing Then
                SyncLock Me.SydadexFile
                    result = _CatalogsWithReference
                    If result Is Nothing Then
                        Dim start = Date.Now
                        Dim t = Me.CreateITable
                        result = Me.Project.Catalogs.Where(Function(cat) cat.UsesTable(t)).ToList
                        _CatalogsWithReference = result
                    End If
                End SyncLock
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' After this call, the next read of CatalogsWithReference or CatalogsWithReferenceCount scans
    ''' the catalogs again.
    ''' </summary>
    Public Sub ForgetCatalogReferences()
        Me._CatalogsWithReference = Nothing
    End Sub

    Public ReadOnly Property CatalogsWithReferenceCount As Integer
        Get
            Return Me.CatalogsWithReference.Count
        End Get
    End Property

    Public Shared OnProperty As Double = 0
    Public Shared Checking As Double = 0

End Class
