Imports System.IO

Partial Public Class Files

    ''' <summary>
    ''' The user-settings file of the running product (EntryAssembly.Product): the ETL program's,
    ''' Metadata's, Analysis'... and the common one for a product without its own.
    ''' </summary>
    Public Shared ReadOnly Property CurrentAppConfiguration As FileInfo
        Get
            Select Case EntryAssembly.Product
                Case SydadexProducts.TelviZo
                    Return EtlConfiguration
                Case SydadexProducts.SydadexMetadata
                    Return MetadataConfiguration
                Case SydadexProducts.SydadexAnalysis
                    Return AnalysisConfiguration
                Case SydadexProducts.SydadexReporting
                    Return ReportingConfiguration
                Case SydadexProducts.SydadexJobs
                    Return JobsConfiguration
                Case SydadexProducts.SydadexErp
                    Return ErpConfiguration
                Case Else
                    Return CommonConfiguration
            End Select
        End Get
    End Property

End Class
