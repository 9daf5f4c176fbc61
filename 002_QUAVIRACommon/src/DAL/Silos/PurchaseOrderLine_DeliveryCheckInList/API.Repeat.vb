Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_DeliveryCheckInList
''' <summary>
''' Per-instance cache of check-in results, keyed by CacheItemID; nothing in this class adds or
''' removes entries.
''' </summary>
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Return cacheExpires for specific ID
	''' </summary>
	Public ReadOnly Property CacheExpires(ByVal id As Long) As Date
		Get
			Return GetCache(id).ExpiryDateTime
		End Get
	End Property

	''' <summary>
	''' Does cache exist for specific ID?
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Any(Function(item) item.CacheItemID = id)
		End Get
	End Property

	''' <summary>
	''' Return cacheAge for specific ID
	''' </summary>
	Public ReadOnly Property CacheAge(ByVal id As Long) As TimeSpan
		Get
			' Measured from when the item was cached, so an item cached at 10:00 and read at 10:07
			' gives 7 minutes.
			Return Now - GetCache(id).CacheDateTime
		End Get
	End Property

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "PurchaseOrderLine_DeliveryCheckInList"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Return cacheItem for specific ID
	''' </summary>
	Private Function GetCache(ByVal id As Long) As CacheItem
		' Single throws when no entry or more than one entry has the ID, so CacheExpires and
		' CacheAge throw in those cases too.
		Return CacheItemList.Where(Function(item) item.CacheItemID = id).Single
	End Function
End Class

End Namespace
