' Holds the sales order editor's cached data handles and the parameters for opening the editor.
' SCREENDATA keeps one main cache item and three combo box cache items, and IsValid checks each
' one against its data layer and its expiry time. SpawnParameters stores a sales order ID and sets
' a flag once a value is given.
Imports CloudStreet.WinForms.Interfaces
Imports System.Windows.Forms
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace SalesOrder_Process.Editor

#Region "Relation SCREENDATA"
	Friend Module SCREENDATA
		Public Property CacheItem As DAL.Framework.CacheItem
		Public Property CommTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
		Public Property PaymentMethodComboBox_CACHEITEM As DAL.Framework.CacheItem
		Public Property TastingNotesContactIDComboBox_CACHEITEM As DAL.Framework.CacheItem

		''' <summary>
		''' Returns False as soon as any held item is missing from its cache or has expired by the
		''' current time, and clears that property. The main item is required, while combo items
		''' left as Nothing are skipped.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			End If

			If Not DataLayer.SalesOrder_Editor.CacheExists(CacheItem.CacheItemID) _
			 Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			' A combo item cleared here is skipped on later calls, so it fails validation only
			' once.
			If CommTypeIDComboBox_CACHEITEM IsNot Nothing Then
				If Not DataLayer.CommType.CacheExists(CommTypeIDComboBox_CACHEITEM.CacheItemID) _
				 Or CommTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					CommTypeIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If PaymentMethodComboBox_CACHEITEM IsNot Nothing Then
				If Not DataLayer.PaymentMethod.CacheExists(PaymentMethodComboBox_CACHEITEM.CacheItemID) _
				 Or PaymentMethodComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					PaymentMethodComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If
			If TastingNotesContactIDComboBox_CACHEITEM IsNot Nothing Then
				If Not DataLayer.Contact_SimpleList.CacheExists(TastingNotesContactIDComboBox_CACHEITEM.CacheItemID) _
				 Or TastingNotesContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
					TastingNotesContactIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True
		End Function

	End Module
#End Region

#Region "Relation SPAWN_PARAMETERS"
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _SalesOrderID As Integer?
		Public Property SalesOrderID As Integer?
			Get
				Return _SalesOrderID
			End Get
			Set(value As Integer?)
				_SalesOrderID = value
				If value.HasValue Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

	End Class
#End Region

End Namespace
