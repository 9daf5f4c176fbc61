' Carries optional location and product IDs supplied when the list screen is spawned. Giving
' either one a value sets both ISpawnParameters flags, which report that spawn values and visible
' filter values are present.
Imports CloudStreet.WinForms.Interfaces

Namespace StockTarget.List

Public Class SpawnParameters
	Implements ISpawnParameters

#Region "Properties"

#Region "ISpawnParameters"
	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

	Private _LocationID As System.Nullable(Of Integer) = Nothing
	Public Property LocationID As System.Nullable(Of Integer)
		Get
			Return _LocationID
		End Get
		Set(value As System.Nullable(Of Integer))
			_LocationID = value
			' Flags are only ever turned on: assigning Nothing stores null but leaves both flags
			' as they were, so a cleared ID still reports spawn values.
			If value.HasValue Then
				HasSpawnCallValue = True
			End If
			If value.HasValue Then
				HasVisibleFilterSpawnCallValue = True
			End If
		End Set
	End Property

	Private _ProductID As System.Nullable(Of Integer) = Nothing
	Public Property ProductID As System.Nullable(Of Integer)
		Get
			Return _ProductID
		End Get
		Set(value As System.Nullable(Of Integer))
			_ProductID = value
			' Works the same as LocationID, so setting only ProductID to 5 still sets both flags
			' to True.
			If value.HasValue Then
				HasSpawnCallValue = True
			End If
			If value.HasValue Then
				HasVisibleFilterSpawnCallValue = True
			End If
		End Set
	End Property
#End Region

End Class

End Namespace
