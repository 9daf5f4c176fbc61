Namespace DBUser_Options.Editor
	''' <summary>
	''' Wires each control event to its BusinessLogic handler. Needs Fields and BusinessLogic built
	''' first; Initialise creates one Controller, so each handler is attached once.
	''' </summary>
	Public Class Controller

		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.IsAutoCollapseLeftMenuCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged
				AddHandler .Fields.IsAutoCollapseFilterPanelCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged
				AddHandler .Fields.HasChangeLogCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasChangeLogCheckBox_ToggleStateChanged
			End With
		End Sub

	End Class
End Namespace
