Module Program
	''' <summary>
	''' Der Haupteinstiegspunkt für die Anwendung.
	''' </summary>
	<STAThread()> _
	Public Sub Main()
		' Both calls must run before the first form is created.
		Application.EnableVisualStyles()
		Application.SetCompatibleTextRenderingDefault(False)
		Application.Run(New Form1())
	End Sub
End Module
