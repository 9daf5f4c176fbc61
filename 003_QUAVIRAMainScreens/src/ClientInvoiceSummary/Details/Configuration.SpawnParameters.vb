' Holds the parameters the screen was opened with; `Initialise` assigns them and `Refresh` reads
' them.
Imports QUAVIRA.Main.ScreenParameters

Namespace ClientInvoiceSummary.Details

	Partial Public Class Configuration
	Inherits CloudStreet.WinForms.Base.Configuration

		Public Property SpawnParameters() As SpawnParameters

	End Class

End Namespace
