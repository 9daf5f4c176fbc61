' Holds the single cache item behind the stock-total list grid and reports whether it is still
' usable. It clears the item when the data-layer cache no longer has it or its expiry time has
' been reached.
Imports System.Data.SqlClient
Imports CloudStreet.WinForms.Static
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Stock_Total.List
Module Grid_DATA

#Region " Properties "

	Public Property CacheItem As CacheItem

#End Region

#Region " Methods "

	Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False

		If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing

			Return False
		Else
			Return True
		End If
	End Function

#End Region

End Module
End Namespace
