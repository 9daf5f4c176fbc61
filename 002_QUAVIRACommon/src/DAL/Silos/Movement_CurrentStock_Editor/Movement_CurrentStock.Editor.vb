' Loads current-stock editor data for one CurrentStockID through a stored procedure and keeps each
' result in an in-memory cache owned by the API instance. Get first drops expired entries and then
' looks for a cached entry with the same ID. On a miss it reads the procedure's settings, runs the
' query, caps the row count, caches the new entry and reports through Finalise. CacheItem carries
' the requested ID and builds the SQL parameter from it, while Fields holds column-name strings.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_CurrentStock_Editor
	Public Class API

		''' <summary>
		''' Every cached result for this API instance; Get both prunes and appends to it, and
		''' CacheExists reads it by CacheItemID.
		''' </summary>
		Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String

		Public ReadOnly Property CacheExists(id as Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
		End Property

    Public Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
       _appDbCredentials = appDbCredentials
			CacheItemList = New Collections.Concurrent.BlockingCollection(Of CacheItem)
			CacheName = "Movement_CurrentStock_Editor"
    End Sub

		''' <summary>
		''' Returns a cached entry whose CurrentStockID matches, or a new item filled from the
		''' database; a failed load is returned at once and is never in the cache, because the Add
		''' comes after Fill.
		''' </summary>
		Public Function [Get](Optional CurrentStockID As Integer? = Nothing) As CacheItem
			Dim cacheItemToReturn As New CacheItem(CurrentStockID)
				cacheItemToReturn.ProcName = "usp_GetMovement_CurrentStock_Editor"
			cacheItemToReturn.RootName = "Movement_CurrentStock_Editor"
			cacheItemToReturn.RootDisplayName = "Movement_CurrentStock_Editor"
			Dim webUserName As String = Nothing
			' Stamped on every call, cache hits included.
			RENNONOR.LastActivityDateTime = Date.Now
			Try

        Dim queuedItem As CacheItem = Nothing
        ' The bound is read once, so each item present at the start is taken once; with the
        ' collection's default queue ordering a kept item goes back to the end, and expired items
        ' are simply not re-added.
        For i As Integer = 1 To CacheItemList.Count
			  If CacheItemList.TryTake(queuedItem) AndAlso queuedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(queuedItem)
	   Next
      ' Latest expiry first, so when several entries match, the one that lives longest is chosen.
      For Each item In From ci In CacheItemList Order By ci.ExpiryDateTime Descending
         ' Both branches accept only an ExactMatch on CurrentStockID, so a truncated entry is
         ' reused under the same rule as a complete one.
         If item.IsMaxRows = True Then
					If GeneralHelpers.ExactMatch(item.CurrentStockID, CurrentStockID) Then
            cacheItemToReturn = item
            Exit For
          End If
        Else
					If Not GeneralHelpers.ExactMatch(item.CurrentStockID, CurrentStockID) Then
						Continue For
					End If
          cacheItemToReturn = item
          Exit For
        End If
      Next

				' Entries enter the cache only after MasterData is set, so Nothing here means no
				' match was found and the item built at the start is still in use.
				If cacheItemToReturn.MasterData Is Nothing Then
          ' The current tick count becomes the ID that CacheExists looks up.
          cacheItemToReturn.CacheItemID = Date.Now.Ticks
          cacheItemToReturn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock_Editor)
          cacheItemToReturn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock_Editor)
          cacheItemToReturn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_CurrentStock_Editor)

          Dim conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          Dim startTicks As Long = Date.Now.Ticks
          ' Records the request's parameters on the item; the command below reads SQLParameters
          ' again, which builds a separate list.
          cacheItemToReturn.Parameters = cacheItemToReturn.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an exception carrying the connection's error text, so it
            ' reaches Finalise through the general catch.
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

            cmd = New SqlClient.SqlCommand
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = cacheItemToReturn.QueryTimeout
            cmd.CommandText = cacheItemToReturn.ProcName
            cmd.Parameters.AddRange(cacheItemToReturn.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()
            ' With MaxRows 1000 and 1200 rows returned, the first 1000 are kept and the item is
            ' flagged. If MaxRows is 0, an empty table with the same columns is kept.
            If dt.Rows.Count > cacheItemToReturn.MaxRows Then
              cacheItemToReturn.IsMaxRows = True
              dt = If(cacheItemToReturn.MaxRows > 0, dt.AsEnumerable.Take(cacheItemToReturn.MaxRows).CopyToDataTable, dt.Clone())
            End If
            ' Set before the Add so a cached entry always has data, which the miss check above
            ' relies on.
            cacheItemToReturn.MasterData = dt

            CacheItemList.Add(cacheItemToReturn)
            ' Finalise takes a SqlException and any other exception in different argument
            ' positions; on success both are Nothing.
            cacheItemToReturn.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEX As SqlClient.SqlException
            cacheItemToReturn.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEX, False)
          Catch ex As Exception
            cacheItemToReturn.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed load returns here, so the max-rows handler is not called for it.
          If cacheItemToReturn.Success = False Then Return cacheItemToReturn

				End If

				' Raised for truncated items whether they came from the cache or were just loaded.
				If cacheItemToReturn.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemToReturn)
				End If
        
				Return cacheItemToReturn
			Finally
        ' Runs on every exit, including the early return after a failed load.
        RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

    '======================================================================

		Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

	End Class

	Public Class CacheExpiry
	End Class

	Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

		Public Property CurrentStockID As Integer?

		''' <summary>
		''' Builds a new one-element list on each read, with CurrentStockID as an Int input; a
		''' Nothing ID is handed to CreateParameter as is.
		''' </summary>
		Public ReadOnly Property SQLParameters as List(of SqlClient.SqlParameter)
			Get
				Dim parameters AS new List(of SQLClient.SqlParameter)

				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrentStockID", SqlDbType.Int, ParameterDirection.Input, CurrentStockID))

				return parameters
			End Get
		End Property

		''' <summary>
		''' Returns a new list holding the same parameters as SQLParameters.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim parameters As new List(Of SqlClient.SqlParameter)

				parameters.AddRange(SQLParameters)

				return parameters
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New (CurrentStockID As Integer?)
			Me.CurrentStockID = CurrentStockID
		End Sub
	End Class

	''' <summary>
	''' Each string's value equals its own name.
	''' </summary>
	Public Module Fields
    '~~~~~ Alphabetical list of fields.

    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CURRENTSTOCKID As String = "CURRENTSTOCKID"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public NOTES As String = "NOTES"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKQTY As String = "STOCKQTY"
    Public STOCKTYPEID As String = "STOCKTYPEID"

	End Module

End Namespace
