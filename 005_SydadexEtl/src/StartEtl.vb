Imports DorsaVel

' Its product gives the ETL program its own user-settings file (Files.CurrentAppConfiguration),
' apart from the common configuration's.
<Assembly: AssemblySydadexProduct(SydadexProducts.TelviZo)>

Module StartEtl
	
	''' <summary>
	''' WPF requires the UI thread to be STA. Command-line params are not used.
	''' </summary>
	<STAThread()>
	Public Sub Main(params() As String)
		Start.Main(Of Application)()
	End Sub
	
End Module
