' Immutable value holding a single flag, `IsNotReportActive`, which only its constructor sets.
Namespace ClientInvoiceSummary.Details

	Public Structure State
		Public ReadOnly Property IsNotReportActive As Boolean

		Sub New(IsNotReportActive As Boolean)
			Me.IsNotReportActive = IsNotReportActive
		End Sub

	End Structure

End Namespace
