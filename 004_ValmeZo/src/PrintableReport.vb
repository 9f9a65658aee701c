' Represents a saveable printable report that is opened and saved through Sydadex serialization
' and carries page, export, layout, linked query and parameter settings. Its catalog is read
' lazily from CatalogLocation and cached together with the location it was read from, so it is
' re-read only when that location changes. Loading a catalog prunes unauthorized business items,
' passes the catalog to the linked queries and merges its parameters into Parameters. Initialize
' links the linked queries back to this report. UsedParameters then reports which parameters the
' linked queries' SQL refers to.
Option Strict On

Imports System.Xml.Linq
Imports Sydadex.Sql

Public Class PrintableReport
    Implements IParameterDependent
    Implements IPrintableReport
    Implements IInitialize
    Implements ISaveableAs


    Public Event LocationChanged As EventHandler Implements IPrintableReport.LocationChanged, ISaveableAs.LocationChanged

    ''' <summary>
    ''' Every assignment raises LocationChanged, even when the same location is assigned again.
    ''' </summary>
    Public Property SaveLocation As IFileLocation Implements IPrintableReport.SaveLocation, ISaveableAs.SaveLocation, ISaveable.SaveLocation
        Get
            Return _Location
        End Get
        Set(value As IFileLocation)
            _Location = value
            RaiseEvent LocationChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Private _Location As IFileLocation

    Public Property PageConfiguration As IPageConfiguration Implements IPrintableReport.PageConfiguration

    Public Property ExportOptions As IReportExportOptions Implements IPrintableReport.ExportOptions

    Public Property CatalogLocation As IReadableFileLocation Implements IPrintableReport.CatalogLocation

    Public Property LinkedQueries As ILinkedQueries Implements IPrintableReport.LinkedQueries

    Public Property Layout As XDocument Implements IPrintableReport.Layout

    Public Property Parameters As IEnumerable(Of Parameter) Implements IPrintableReport.Parameters

    ''' <summary>
    ''' The location the cached _Catalog came from; the Catalog getter compares it with
    ''' CatalogLocation to decide whether the cache is still valid.
    ''' </summary>
    Private _ReadedCatalogLocation As IReadableFileLocation

    Private _Catalog As ICommonCatalog

    Public ReadOnly Property Catalog As ICommonCatalog Implements IPrintableReport.Catalog
        Get
            ' A cached catalog is reused only if it exists and was read from the current
            ' CatalogLocation. If the location changed, or the last read produced Nothing, the
            ' file is read again.
            If _Catalog IsNot Nothing AndAlso _ReadedCatalogLocation.IsSameLocation(CatalogLocation) Then
                Return _Catalog
            ElseIf Not CatalogLocation.IsNullOrEmpty Then
                _ReadedCatalogLocation = CatalogLocation
                ' A Nothing result leaves the cache empty, so the next access retries the read
                ' instead of returning a stale value.
                _Catalog = [Try](Function() CatalogLocation.SydadexDeserialize(Of ICommonCatalog), Nothing)
                If _Catalog IsNot Nothing Then _Catalog.RemoveUnauthorizedBusinessItems
                If LinkedQueries IsNot Nothing Then LinkedQueries.Cast(Of LinkedQueries).Catalog = _Catalog
                ' Runs after the catalog has been stored in _Catalog, because the merge reads that
                ' field.
                UpdateParamentersFromCatalog()
                Return _Catalog
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property HasLinkedQueries As Boolean
        Get
            Return LinkedQueries IsNot Nothing AndAlso Not LinkedQueries.Items.IsNullOrEmpty
        End Get
    End Property

    Private Sub UpdateParamentersFromCatalog()
        If _Catalog IsNot Nothing Then
            ' Replaces Parameters with the result of ConcatOnlyNews applied to the catalog's
            ' parameters.
            Parameters = Parameters.ConcatOnlyNews(_Catalog.Parameters)
        End If
    End Sub

    ''' <summary>
    ''' Setting all three fields makes the next Catalog access a cache hit, so the file is not read.
    ''' This path does not call RemoveUnauthorizedBusinessItems and does not hand the catalog to
    ''' LinkedQueries.
    ''' </summary>
    Public Sub SetCatalog(cat As ICommonCatalog, newCatalogLocation As IReadableFileLocation) Implements IPrintableReport.SetCatalog
        CatalogLocation = newCatalogLocation
        _Catalog = cat
        _ReadedCatalogLocation = newCatalogLocation
        UpdateParamentersFromCatalog()
    End Sub

    Public Shared Function Open(location As IFileLocation) As PrintableReport
        Dim p = location.SydadexDeserialize(Of PrintableReport)
        ' Assigned after deserializing, so the opened report knows the file it came from.
        p.SaveLocation = location
        Return p
    End Function

    Public Sub Initialize() Implements IInitialize.Initialize
        ' Does nothing when LinkedQueries is Nothing or of another type, since TypeOf fails in
        ' both cases.
        If TypeOf LinkedQueries Is LinkedQueries Then LinkedQueries.Cast(Of LinkedQueries).ParameterDependent = Me
    End Sub

    Public Sub OnParametersUpdated(updatedParameters As IEnumerable(Of Parameter)) Implements IParameterDependent.OnParametersUpdated

    End Sub

    Public Function FileContent() As String Implements ISaveable.FileContent
        Return Me.SydadexSerialize()
    End Function

    Public Sub OnBeforeSave() Implements ISaveable.OnBeforeSave

    End Sub

    Public ReadOnly Property FileExtension As FileExtensions Implements IReportDocument.FileExtension, ISaveableAs.FileExtension
        Get
            Return FileExtensions.prn
        End Get
    End Property

    Public ReadOnly Property DefaultFileName As String Implements ISaveableAs.DefaultFileName
        Get
            ' With no ActualLocation the name is the NewDocument literal. Otherwise it is the file
            ' name without extension passed through QuitarNomenclaturaDeOrden.
            Return If(Me.ActualLocation IsNot Nothing, Me.ActualLocation.FileNameWithoutExtension.QuitarNomenclaturaDeOrden, Language.Literals.NewDocument)
        End Get
    End Property

    ''' <summary>
    ''' The report's name: its file name without extension (the default name while unsaved).
    ''' </summary>
    Public ReadOnly Property FileName As String
        Get
            Return DefaultFileName
        End Get
    End Property

    Public Sub OnAfterSave() Implements ISaveable.OnAfterSave

    End Sub

    Public Sub OnBeforeSaveAs() Implements ISaveableAs.OnBeforeSaveAs

    End Sub

    Public Iterator Function UsedParameters() As IEnumerable(Of Parameter)
        ' Return in an iterator ends the sequence, so a report without linked queries yields no
        ' parameters.
        If Not HasLinkedQueries Then Return

        ' Reading Catalog here may trigger the lazy catalog load. For example, queries using Year,
        ' YEAR and Month give two names. Each name yields the first parameter whose key
        ' EsEquivalente matches, and a name without a matching parameter is skipped.
        Dim letNames = LinkedQueries.AllDescendants.Cast(Of LinkedQuery).SelectMany(Function(q) Catalog.SqlVariablesEn(q.SydadexSql)).DistinctCaseInsensitive
        For Each pKey In letNames
            Dim found = Parameters.FirstOrDefault(Function(p) p.Key.EsEquivalente(pKey))
            If found IsNot Nothing Then Yield found
        Next
    End Function
End Class
