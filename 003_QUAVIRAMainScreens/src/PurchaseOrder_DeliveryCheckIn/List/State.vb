' Immutable pair of flags, set only through the constructor: whether the grid is invalid and
' whether the report is inactive.
Imports CloudStreet.WinForms.Base

Namespace PurchaseOrder_DeliveryCheckIn.List
    Public Structure State
		Public Sub New(HasInvalidGrid As Boolean, IsNotReportActive As Boolean)
			Me.HasInvalidGrid = HasInvalidGrid
			Me.IsNotReportActive = IsNotReportActive
		End Sub

		Public ReadOnly Property HasInvalidGrid As Boolean
		Public ReadOnly Property IsNotReportActive As Boolean
	End Structure
End Namespace
