' Holds optional arguments passed when the delivery method details are spawned, and flags when a
' bound value was given. Setting DeliveryMethodID to a value turns HasSpawnCallValue on.
Imports CloudStreet.WinForms.Interfaces

Namespace DeliveryMethod.Details

	Public Class SpawnParameters : Implements _
		ISpawnParameters

		Public Property HasSpawnCallValue() _
		As _
			Boolean = False Implements ISpawnParameters.HasSpawnCallValue

		Public Property _
			HasVisibleFilterSpawnCallValue() _
			As _
				Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region " Bound SpawnCall Params "

		Private _DeliveryMethodID _
			As System.Nullable(Of _
				Integer) = Nothing

		Public Property _
			DeliveryMethodID() _
			As _
				System.Nullable(Of _
					Integer)
			Get
				Return _
					_DeliveryMethodID
			End Get
			Set _
				(ByVal value _
					As System _
						.Nullable(Of _
						Integer))
				_DeliveryMethodID = _
					value
				' Assigning Nothing leaves the flag as it was, so once it is True it stays True
				' even if the ID is cleared later.
				If value.HasValue _
					Then _
					HasSpawnCallValue _
						= True
			End Set
		End Property

#End Region

	End Class

End Namespace
