' Attaches the grid's button click event to the business logic handler when constructed.
Namespace BondedStock_DutyOnly.Details
	Public Class Controller

		Public Sub New(ByVal config As Configuration)

			With config

				' Grid Buttons
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

			End With

		End Sub

	End Class
End Namespace
