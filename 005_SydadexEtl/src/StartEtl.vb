Imports DorsaVel

Module StartEtl
	
	''' <summary>
	''' WPF requires the UI thread to be STA. Command-line params are not used.
	''' </summary>
	<STAThread()>
	Public Sub Main(params() As String)
		Start.Main(Of Application)()
	End Sub
	
End Module
