' Connects the save and cancel buttons' Click events to BusinessLogic handlers; needs Fields and
' BusinessLogic built first.
Option Strict On
Namespace SalesOrder_Dispatch.Editor
	Public Class Controller
		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			End With
		End Sub
	End Class
End Namespace
