' Carries up to three optional preset values the product price list screen can be opened with,
' exposed through the ISpawnParameters interface. Assigning a non-null value to any of them raises
' both flags together.
Namespace ProductPrice.List
Public Class SpawnParameters
	Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

	Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
	Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientTypeID As Integer? = Nothing
	Property ClientTypeID As Integer?
		Get
			Return _ClientTypeID
		End Get
		Set(value As Integer?)
			_ClientTypeID = value
			' Flags only ever go from False to True here; assigning Nothing stores the null but
			' leaves a flag raised by an earlier value.
			If (value.HasValue) Then Me.HasSpawnCallValue = True
			If (value.HasValue) Then Me.HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _ProductID As Integer? = Nothing
	Property ProductID As Integer?
		Get
			Return _ProductID
		End Get
		Set(value As Integer?)
			_ProductID = value
			If (value.HasValue) Then Me.HasSpawnCallValue = True
			If (value.HasValue) Then Me.HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _StockTypeID As Integer? = Nothing
	Property StockTypeID As Integer?
		Get
			Return _StockTypeID
		End Get
		Set(value As Integer?)
			_StockTypeID = value
			If (value.HasValue) Then Me.HasSpawnCallValue = True
			If (value.HasValue) Then Me.HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

End Class
End Namespace
