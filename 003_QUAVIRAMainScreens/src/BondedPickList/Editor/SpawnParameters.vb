' Carries optional values passed to the editor when it is spawned: pick list type, client, from
' and to locations, and a related pick list. Setting any of them to a non-Nothing value raises
' HasSpawnCallValue, which lets the caller tell whether any value was supplied.
Imports CloudStreet.WinForms.Interfaces

Namespace BondedPickList.Editor
	Public Class SpawnParameters
		Implements ISpawnParameters

		''' <summary>
		''' Both flags start False, so a fresh instance reports that no spawn values were given.
		''' </summary>
		Public Sub New()
			_HasSpawnCallValue = False
			_HasVisibleFilterSpawnCallValue = False
		End Sub

		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
		''' <summary>
		''' No setter in this class raises this flag; it changes only when assigned directly.
		''' </summary>
		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _BondedPickListTypeID As Integer? = Nothing
		Public Property BondedPickListTypeID As Integer?
			Get
				Return _BondedPickListTypeID
			End Get
			Set(value As Integer?)
				_BondedPickListTypeID = value
				' The flag only latches to True: setting the value back to Nothing later leaves
				' HasSpawnCallValue True.
				If value Is Nothing = False Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _ClientID As Integer? = Nothing
		Public Property ClientID As Integer?
			Get
				Return _ClientID
			End Get
			Set(value As Integer?)
				_ClientID = value
				If value Is Nothing = False Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _FromLocationID As Integer? = Nothing
		Public Property FromLocationID As Integer?
			Get
				Return _FromLocationID
			End Get
			Set(value As Integer?)
				_FromLocationID = value
				If value Is Nothing = False Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _RelatedBondedPickListID As Integer? = Nothing
		Public Property RelatedBondedPickListID As Integer?
			Get
				Return _RelatedBondedPickListID
			End Get
			Set(value As Integer?)
				_RelatedBondedPickListID = value
				If value Is Nothing = False Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _ToLocationID As Integer? = Nothing
		Public Property ToLocationID As Integer?
			Get
				Return _ToLocationID
			End Get
			Set(value As Integer?)
				_ToLocationID = value
				If value Is Nothing = False Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property
	End Class
End Namespace
