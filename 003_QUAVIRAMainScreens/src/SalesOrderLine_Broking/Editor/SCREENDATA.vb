' Holds module-wide cache handles for the sales order line editor: the main cache item and an
' optional product lookup cache item. IsValid checks each against the data layer and its expiry
' time, clearing a stale handle so that callers must reload it. SpawnParameters carries optional
' order and line IDs and records whether any was supplied.
Imports CloudStreet.WinForms.Bases

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace SalesOrderLine_Broking.Editor

	Friend Module SCREENDATA

		Public Property CacheItem As CacheItem

		Public Property ProductIDComboBox_CACHEITEM As CacheItem

		Public Function IsValid() As Boolean

			' With no main cache item assigned, the screen data counts as invalid.
			If CacheItem Is Nothing Then Return False

			'Main Cache Item
			If Not DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime < Date.Now Then
				' Clearing the handle makes every later call fail at the null check until a fresh
				' item is assigned.
				CacheItem = Nothing
				Return False
			End If

			'Lookup Cache Items
			If ProductIDComboBox_CACHEITEM IsNot Nothing Then
				If Not DataLayer.Product_BySalesOrder.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) Or ProductIDComboBox_CACHEITEM.ExpiryDateTime < Date.Now Then
					ProductIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module

	Public Class SpawnParameters
		Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

		Public Sub New()
			HasSpawnCallValue = False
			HasVisibleFilterSpawnCallValue = False
		End Sub

		Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _SalesOrderID As Integer?
		Private _SalesOrderLineID As Integer?

		Public Property SalesOrderID As Integer?
			Get
				Return _SalesOrderID
			End Get
			Set(value As Integer?)
				_SalesOrderID = value
				' Assigning Nothing never resets the flag, so it stays True once either ID has
				' been given a value.
				If value IsNot Nothing Then Me.HasSpawnCallValue = True
			End Set
		End Property

		Public Property SalesOrderLineID As Integer?
			Get
				Return _SalesOrderLineID
			End Get
			Set(value As Integer?)
				_SalesOrderLineID = value
				If value IsNot Nothing Then Me.HasSpawnCallValue = True
			End Set
		End Property

	End Class

End Namespace
