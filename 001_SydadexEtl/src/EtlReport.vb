' Describes ETL reports, each a named SQL query plus a visualization mode and mode-specific
' options, such as a graph's dimension and indicator or a Gantt chart's columns. The two built-in
' reports select everything from a size view and an in-process transaction view. The graph and
' Gantt option classes share a Title through a common base class.
Imports ValmeZo
Imports Sydadex.Sql

<SDL("ETL REPORT")>
Public Class EtlReport

    Public Shared ReadOnly Property DefaultReports As IEnumerable(Of EtlReport)
        Get
            ' Each read builds a new array of new report objects, so a caller can change the
            ' returned reports without affecting later reads.
            Return {
                New EtlReport With {.Name = Language.Literals.TablesSizes, .SydadexSql = SydadexViewName.dbo_migration_subsystem_size.SelectAllSql},
                New EtlReport With {.Name = Language.Literals.ActiveTransactions, .SydadexSql = SydadexViewName.dbo_migration_transactions_inproc.SelectAllSql}
            }
        End Get
    End Property

    Property Name As String
    Property SydadexSql As String
    ''' <summary>
    ''' When not set, this is OnlyTable, the enum's first member (value 0).
    ''' </summary>
    Property VisualizationMode As EtlReportVisualizationMode
    Property VisualizationOptions As IEtlReportVisualizationOptions

End Class

Public Interface IEtlReportVisualizationOptions
    Property Title As String
End Interface

Public Class EtlReportVisualizationOptionsBase
    Implements IEtlReportVisualizationOptions

    <DontSerializeEmpty>
    Property Title As String Implements IEtlReportVisualizationOptions.Title
End Class

<SDL("GRAPH ETL REPORT OPTIONS")>
Public Class GraphEtlOptions
    Inherits EtlReportVisualizationOptionsBase

    Property Dimension As String
    Property Indicator As String

End Class

<SDL("GANTT ETL REPORT OPTIONS")>
Public Class GanttEtlOptions
    Inherits EtlReportVisualizationOptionsBase

    Property NameColumn As String
    Property StartDateColumn As String
    Property EndDateColumn As String
    Property IdColumn As String
    Property ParentIdColumn As String
    Property ErrorColumn As String
End Class

Public Enum EtlReportVisualizationMode
    <Description(GetType(Language.Literals), NameOf(Language.Literals.OnlyTable))> OnlyTable
    <Description(GetType(Language.Literals), NameOf(Language.Literals.Bars))> Bars
    <Description(GetType(Language.Literals), NameOf(Language.Literals.Areas))> Areas
    <Description(GetType(Language.Literals), NameOf(Language.Literals.Lines))> Lines
    <Description(GetType(Language.Literals), NameOf(Language.Literals.Gantt))> Gantt
    <Description(GetType(Language.Literals), NameOf(Language.Literals.Map))> Map
    ''' <summary>
    ''' Unlike the other members, Gauge carries no Description attribute.
    ''' </summary>
    Gauge
End Enum
