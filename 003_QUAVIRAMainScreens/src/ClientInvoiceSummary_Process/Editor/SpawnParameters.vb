' Carries the summary ID passed when the editor is spawned, and flags whether a spawn value was
' supplied.
Namespace ClientInvoiceSummary_Process.Editor

Public Class SpawnParameters
	Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

	Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientInvoiceSummaryID As Integer? = Nothing

	Public Property ClientInvoiceSummaryID As Integer?
		Get
			Return _ClientInvoiceSummaryID
		End Get
		Set
			_ClientInvoiceSummaryID = Value
			' Setting Nothing never resets the flag to False, so once it is True it stays True.
			If Value.HasValue Then
				HasSpawnCallValue = True
			End If
		End Set
	End Property
End Class

End Namespace
