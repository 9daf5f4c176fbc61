' Holds one cached delivery list result: the two filter values sent as stored-procedure parameters
' and, in MasterData, the rows returned. API.Get caches these items. Callers get the copy made by
' ApplyLinq, which keeps this item's PurchaseOrderID and metadata but only the rows for the
' requested delivery status.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.PurchaseOrderLine_DeliveryList
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "

	''' <summary>
	''' An untruncated item whose DeliveryStatusID is Nothing is reused by API.Get for any requested
	''' status.
	''' </summary>
	Public Property DeliveryStatusID As Integer?
	Public Property PurchaseOrderID As Integer?
#End Region

	''' <summary>
	''' SQL Parameters
	''' </summary> 
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim parameters = New List(Of SqlParameter)
			parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryStatusID", SqlDbType.Int, ParameterDirection.Input, DeliveryStatusID))
			parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

			Return parameters
		End Get
	End Property

	''' <summary>
	''' Linq Parameters for use in Filtereing
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters = New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

	Public Sub New()
		' Do not remove;  Needed for creation from class that requires new()
	End Sub

	Public Sub New(
	ByVal DeliveryStatusID As Integer?,
	ByVal PurchaseOrderID As Integer?
		)
		Me.DeliveryStatusID = DeliveryStatusID
		Me.PurchaseOrderID = PurchaseOrderID

	End Sub


	''' <summary>
	''' The argument replaces this item's DeliveryStatusID on the copy. Nothing keeps every row,
	''' while a value keeps only rows whose DELIVERYSTATUSID equals it; for example, 3 keeps the
	''' status-3 rows from a table loaded for all statuses.
	''' </summary>
	Public Function ApplyLinq(
	ByVal DeliveryStatusID As Integer?
		) As CacheItem

		Dim linqCacheItem = New CacheItem(
			Me.DeliveryStatusID,
			Me.PurchaseOrderID
			)


		linqCacheItem.DeliveryStatusID = DeliveryStatusID


		' Copy standard cache attributes
		linqCacheItem.CacheItemID = CacheItemID
		linqCacheItem.CacheExpiryMins = CacheExpiryMins
		linqCacheItem.ExpiryDateTime = ExpiryDateTime
		linqCacheItem.ProcName = ProcName
		linqCacheItem.RootName = RootName
		linqCacheItem.RootDisplayName = RootDisplayName
		linqCacheItem.IsMaxRows = IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim rows As IEnumerable(Of DataRow)

			Try
				rows = From row In MasterData
				Where (DeliveryStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.DELIVERYSTATUSID) = DeliveryStatusID)
				Select row
				' Forcing evaluation inside the Try wraps column errors with the list's name.
				rows = rows.ToList()

			Catch ex As Exception
				Throw New Exception("Linq filtering exception for PurchaseOrderLine_DeliveryList", ex)
			End Try

			' An empty match gives an empty table with the same columns, since CopyToDataTable
			' throws when given no rows.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				linqCacheItem.MasterData = rows.CopyToDataTable
			Else
				linqCacheItem.MasterData = MasterData.Clone
			End If
		Else
			linqCacheItem.MasterData = MasterData.Copy
		End If

		Return linqCacheItem

	End Function

End Class
End Namespace
