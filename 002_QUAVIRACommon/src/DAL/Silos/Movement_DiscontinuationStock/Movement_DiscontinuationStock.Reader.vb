' Loads discontinuation-stock data through a stored procedure, filtered by search text, several
' IDs and product flags, and caches each result in a list owned by the API instance. Get prunes
' expired entries, then reuses the latest-expiring entry whose filters equal the request or, for
' an untruncated entry, are broader than it. Otherwise it queries the database, caps the rows and
' caches the new entry. On success the item is passed to ApplyLinq with the filters that the loose
' match lets differ, so a broader cached result can be narrowed to the request.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_DiscontinuationStock
	Public Class API

		''' <summary>
		''' Cached results for every filter combination seen by this instance; Get prunes and
		''' appends to it, and CacheExists reads it by CacheItemID.
		''' </summary>
		Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String

		Public ReadOnly Property CacheExists(id as Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
		End Property

    Public Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
       _appDbCredentials = appDbCredentials
			CacheItemList = New Collections.Concurrent.BlockingCollection(Of CacheItem)
			CacheName = "Movement_DiscontinuationStock"
    End Sub

		''' <summary>
		''' The Boolean filters default to False, since Nothing converts to False for a Boolean, so
		''' an omitted flag is the same as an explicit False.
		''' </summary>
		Public Function [Get](Optional DBSearchText As String = Nothing, Optional ColourID As Integer? = Nothing, Optional FilterRegionID As Integer? = Nothing, Optional IsBiodynamic As Boolean = Nothing, Optional IsFineWine As Boolean = Nothing, Optional IsOrganic As Boolean = Nothing, Optional IsSparkling As Boolean = Nothing, Optional ProducerID As Integer? = Nothing, Optional ProductCategoryID As Integer? = Nothing, Optional ProductSubCategoryID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing, Optional ProductVarietyID As Integer? = Nothing, Optional SupplierID As Integer? = Nothing, Optional Vintage As Integer? = Nothing, Optional IsVegan As Boolean = Nothing, Optional IsVegetarian As Boolean = Nothing) As CacheItem
			Dim cacheItemToReturn As New CacheItem(DBSearchText, ColourID, FilterRegionID, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, ProducerID, ProductCategoryID, ProductSubCategoryID, ProductTypeID, ProductVarietyID, SupplierID, Vintage, IsVegan, IsVegetarian)
				cacheItemToReturn.ProcName = "usp_GetMovement_DiscontinuationStock"
			cacheItemToReturn.RootName = "Movement_DiscontinuationStock"
			cacheItemToReturn.RootDisplayName = "Movement_DiscontinuationStock"
			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now
			Try

        ' Each item present when the loop starts is taken once and re-added only if its
        ' ExpiryDateTime is still ahead, so expired entries drop out before the search.
        For i As Integer = 1 To CacheItemList.Count
			  Dim takenItem As CacheItem = Nothing
			  If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
		   Next
      ' Latest expiry first; the first acceptable entry is used.
      For Each item In From ci In CacheItemList Order By ci.ExpiryDateTime Descending
         ' A truncated entry lacks the rows beyond MaxRows, so narrowing it cannot rebuild the
         ' request; it is reused only when all sixteen filters match exactly.
         If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(item.ColourID, ColourID) AndAlso GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) AndAlso GeneralHelpers.ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso GeneralHelpers.ExactMatch(item.IsFineWine, IsFineWine) AndAlso GeneralHelpers.ExactMatch(item.IsOrganic, IsOrganic) AndAlso GeneralHelpers.ExactMatch(item.IsSparkling, IsSparkling) AndAlso GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) AndAlso GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso GeneralHelpers.ExactMatch(item.ProductVarietyID, ProductVarietyID) AndAlso GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) AndAlso GeneralHelpers.ExactMatch(item.Vintage, Vintage) AndAlso GeneralHelpers.ExactMatch(item.IsVegan, IsVegan) AndAlso GeneralHelpers.ExactMatch(item.IsVegetarian, IsVegetarian) Then
            cacheItemToReturn = item
            Exit For
          End If
        Else
					' An untruncated entry is reused when it holds a superset of the requested
					' rows. Search text, region, variety and supplier are not among ApplyLinq's
					' arguments, so they must match the request directly.
					If item.DBSearchText <> DBSearchText Then
						Continue For
					End If
					' A cached ColourID of Nothing covers every colour: for a request with
					' ColourID 3, an entry loaded with no colour is accepted and ApplyLinq later
					' receives 3. An entry loaded with a colour is skipped when ExactMatch finds a
					' difference.
					If item.ColourID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ColourID, ColourID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) Then
						Continue For
					End If
					' A flag that was False for the entry's query did not restrict it, so that
					' entry serves either value; an entry loaded with True is skipped for a
					' request with False. The other flags, vegan and vegetarian included, follow
					' the same rule.
					If item.IsBiodynamic = True AndAlso item.IsBiodynamic <> IsBiodynamic Then
						Continue For
					End If
					If item.IsFineWine = True AndAlso item.IsFineWine <> IsFineWine Then
						Continue For
					End If
					If item.IsOrganic = True AndAlso item.IsOrganic <> IsOrganic Then
						Continue For
					End If
					If item.IsSparkling = True AndAlso item.IsSparkling <> IsSparkling Then
						Continue For
					End If
					' ProducerID, category, subcategory, type and Vintage follow the colour rule:
					' Nothing in the entry accepts any requested value.
					If item.ProducerID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then
						Continue For
					End If
					If item.ProductCategoryID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) Then
						Continue For
					End If
					If item.ProductSubCategoryID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then
						Continue For
					End If
					If item.ProductTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.ProductVarietyID, ProductVarietyID) Then
						Continue For
					End If
					If Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
						Continue For
					End If
					If item.Vintage IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.Vintage, Vintage) Then
						Continue For
					End If
					If item.IsVegan = True AndAlso item.IsVegan <> IsVegan Then
						Continue For
					End If
					If item.IsVegetarian = True AndAlso item.IsVegetarian <> IsVegetarian Then
						Continue For
					End If
          cacheItemToReturn = item
          Exit For
        End If
      Next

				' Matched entries always carry MasterData, so Nothing means the item built from
				' the request is still in use and must be loaded.
				If cacheItemToReturn.MasterData Is Nothing Then
          ' The tick value is the ID that CacheExists checks.
          cacheItemToReturn.CacheItemID = Date.Now.Ticks
          cacheItemToReturn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_DiscontinuationStock)
          cacheItemToReturn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_DiscontinuationStock)
          cacheItemToReturn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_DiscontinuationStock)

          Dim conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          Dim startTicks As Long = Date.Now.Ticks
          cacheItemToReturn.Parameters = cacheItemToReturn.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open is raised with the connection's error text so the general catch hands
            ' it to Finalise.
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
            ' Rows beyond MaxRows are dropped and the item is flagged. A MaxRows of 0 keeps
            ' an empty table with the same columns.
            If dt.Rows.Count > cacheItemToReturn.MaxRows Then
              cacheItemToReturn.IsMaxRows = True
              dt = If(cacheItemToReturn.MaxRows > 0, dt.AsEnumerable.Take(cacheItemToReturn.MaxRows).CopyToDataTable, dt.Clone())
            End If
            ' Set before the Add so every cached entry has data for the miss check above.
            cacheItemToReturn.MasterData = dt

            ' An exception while opening or filling skips this Add, so failed loads never enter
            ' the cache.
            CacheItemList.Add(cacheItemToReturn)
            cacheItemToReturn.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEX As SqlClient.SqlException
            ' SqlException and other exceptions go to Finalise in separate argument positions.
            cacheItemToReturn.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEX, False)
          Catch ex As Exception
            cacheItemToReturn.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed item returns here without ApplyLinq or the max-rows handler.
          If cacheItemToReturn.Success = False Then Return cacheItemToReturn

				End If

				' Raised for truncated entries whether reused or just loaded.
				If cacheItemToReturn.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemToReturn)
				End If
        
				' Passes exactly the twelve filters that the loose match lets differ; for an exact
				' match they repeat the entry's own values.
				Return cacheItemToReturn.ApplyLinq(ColourID, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, ProducerID, ProductCategoryID, ProductSubCategoryID, ProductTypeID, Vintage, IsVegan, IsVegetarian)
			Finally
        ' Runs on every exit, including the early return after a failure.
        RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

    '======================================================================

		Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

	End Class

	Public Class CacheExpiry
	End Class

End Namespace
