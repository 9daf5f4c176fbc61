' Carries the voucher number that a caller passes when opening the editor, which DataBinder copies
' on its first refresh.
Imports CloudStreet.WinForms.Interfaces

Namespace VoucherNo.Editor

	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Sub New()

		End Sub

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _VoucherNo As Integer? = Nothing
		Public Property VoucherNo As Integer?
			Get
				Return _VoucherNo
			End Get
			Set(value As Integer?)
				' Assigning a number sets HasSpawnCallValue; assigning Nothing afterwards leaves
				' the flag set.
				_VoucherNo = value
				If value.HasValue Then Me.HasSpawnCallValue = True
			End Set
		End Property

	End Class

End Namespace
