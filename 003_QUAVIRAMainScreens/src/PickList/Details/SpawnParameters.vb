' Carries optional values supplied when the pick list details form is spawned. Setting these
' values raises the ISpawnParameters flags, so the receiver can tell whether anything was passed.
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common

Namespace PickList.Details
	Public Class SpawnParameters
		Implements ISpawnParameters


		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
		Private _HasStock As Boolean? = False
		Public Property HasStock As Boolean?
			Set(value As Boolean?)
				_HasStock = value
				' In VB, an If on a Nothing nullable Boolean is False, so only True raises the
				' flags. Setting False or Nothing afterwards never lowers a flag that is already
				' set.
				If value Then HasSpawnCallValue = True
				If value Then HasVisibleFilterSpawnCallValue = True
			End Set
			Get
				Return _HasStock
			End Get
		End Property
		Private _IsNotZero As Boolean? = False
		Public Property IsNotZero As Boolean?
			Set(value As Boolean?)
				_IsNotZero = value
				If value Then HasSpawnCallValue = True
				If value Then HasVisibleFilterSpawnCallValue = True
			End Set
			Get
				Return _IsNotZero
			End Get
		End Property

		Private _PickListID As Integer? = Nothing
		Public Property PickListID As Integer?
			Set(value As Integer?)
				_PickListID = value
				' Any non-Nothing ID, including 0, sets only HasSpawnCallValue and leaves the
				' visible filter flag unchanged.
				If value IsNot Nothing Then HasSpawnCallValue = True
			End Set
			Get
				Return _PickListID
			End Get
		End Property

	End Class
End Namespace
