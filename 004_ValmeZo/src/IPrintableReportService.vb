''' <summary>
''' Declares hooks that build a DataSet for a PrintableReport, with or without loading data, and
''' that update its page settings through a service provider.
''' </summary>
Public Interface IPrintableReportService
    Sub OnCreateDataset(report As PrintableReport, ByVal loadData As Boolean, ByVal ds As System.Data.DataSet)
    Sub UpdatePageConfiguration(xtraReport As IServiceProvider, printableReport As PrintableReport)
End Interface
