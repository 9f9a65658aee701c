' Maps the audit.Releases table for typed queries through the SqlDatabase base. Each AuditDatabase
' builds one ReleasesTable bound to itself, so Releases is set as soon as construction ends. Each
' ReleasesTable property is a SqlColumn typed by the value its column holds.
Option Explicit On
Option Strict On

Imports DralaZa
Imports Sydadex.Sql
Imports ValmeZo

Namespace Global.ValmeZo.TablesInfo

Public Class AuditDatabase
    Inherits SqlDatabase

    ''' <summary>
    ''' Both constructors must create the table, because Releases is read-only and gets no other
    ''' assignment. This one uses the base's parameterless constructor.
    ''' </summary>
    Public Sub New()
        _Releases = New ReleasesTable(Me)
    End Sub

    ''' <summary>
    ''' The data source goes to the base first, then the table is bound to this database.
    ''' </summary>
    Public Sub New(connection As IDataSource)
        MyBase.New(connection)
        _Releases = New ReleasesTable(Me)
    End Sub

    ''' <summary>
    ''' Its backing field _Releases is written only by the constructors.
    ''' </summary>
    Public ReadOnly Property Releases As ReleasesTable

    ''' <summary>
    ''' The Description gives the schema-qualified table name.
    ''' </summary>
    <Description("audit.Releases")>
    Public Class ReleasesTable
        Inherits SqlTable

        Public Sub New(db As SqlDatabase)
            MyBase.New(db)
        End Sub

        ''' <summary>
        ''' Property initializers create each column once per table instance; the string passed in
        ''' is the column's name in the table.
        ''' </summary>
        Public ReadOnly Property IdRelease As New SqlColumn(Of Integer)("IdRelease")
        Public ReadOnly Property Name As New SqlColumn(Of String)("Name")
        Public ReadOnly Property Version As New SqlColumn(Of String)("Version")
        ''' <summary>
        ''' Nullable types such as Integer? mark columns that may hold no value; IdRelease and
        ''' EmergencyStop are non-nullable.
        ''' </summary>
        Public ReadOnly Property MajorVersion As New SqlColumn(Of Integer?)("MajorVersion")
        Public ReadOnly Property MinorVersion As New SqlColumn(Of Integer?)("MinorVersion")
        Public ReadOnly Property InitialVersion As New SqlColumn(Of String)("InitialVersion")
        Public ReadOnly Property [Date] As New SqlColumn(Of Date?)("Date")
        Public ReadOnly Property StartDate As New SqlColumn(Of Date?)("StartDate")
        Public ReadOnly Property EndDate As New SqlColumn(Of Date?)("EndDate")
        Public ReadOnly Property ExpirationDate As New SqlColumn(Of Date?)("ExpirationDate")
        Public ReadOnly Property ComputerName As New SqlColumn(Of String)("ComputerName")
        Public ReadOnly Property AmazonDirectory As New SqlColumn(Of String)("AmazonDirectory")
        Public ReadOnly Property ReleaseMode As New SqlColumn(Of String)("ReleaseMode")
        Public ReadOnly Property FileName As New SqlColumn(Of String)("FileName")
        Public ReadOnly Property Length As New SqlColumn(Of Integer?)("Length")
        Public ReadOnly Property Uri As New SqlColumn(Of String)("Uri")
        Public ReadOnly Property Hash As New SqlColumn(Of String)("Hash")
        Public ReadOnly Property SetupName As New SqlColumn(Of String)("SetupName")
        Public ReadOnly Property SetupUri As New SqlColumn(Of String)("SetupUri")
        Public ReadOnly Property IsInitialRelease As New SqlColumn(Of Boolean?)("IsInitialRelease")
        Public ReadOnly Property Architecture32 As New SqlColumn(Of Boolean?)("Architecture32")
        Public ReadOnly Property ImmediateUpdate As New SqlColumn(Of Boolean?)("ImmediateUpdate")
        Public ReadOnly Property MachineWideMsi As New SqlColumn(Of Boolean?)("MachineWideMsi")
        Public ReadOnly Property IsTesting As New SqlColumn(Of Boolean?)("IsTesting")
        Public ReadOnly Property EmergencyStop As New SqlColumn(Of Boolean)("EmergencyStop")
    End Class

End Class

End Namespace
