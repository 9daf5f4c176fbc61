' Carries the values passed in when the supplier selector is opened. Setting SupplierID to a
' value, or setting Main_IsActive to True, turns on HasSpawnCallValue. The setters never turn it
' off, so setting either one back to Nothing or False leaves the flag True.
' HasVisibleFilterSpawnCallValue is not set anywhere in this class.
Option Explicit On
Option Strict On
Option Compare Binary

Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace Supplier.Selector

''' <summary>
''' Spawn (load) parameters for the Selector layer of Supplier Search.
''' </summary>
Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	'Main Grid Filters

	Private _Main_IsActive? As Boolean = False


	Public Property Main_IsActive As Boolean?
		Get
			Return Me._Main_IsActive
		End Get
		Set(value? As Boolean)
			Me._Main_IsActive = value
			' GetValueOrDefault treats Nothing as False, so only an explicit True sets the flag.
			If value.GetValueOrDefault Then HasSpawnCallValue = True
		End Set
	End Property


	Private _SupplierID? As Integer = Nothing
	Public Property SupplierID As Integer?
		Get
			Return Me._SupplierID
		End Get
		Set(value? As Integer)
			Me._SupplierID = value
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property


End Class

End Namespace
