' Provides cached reads and database writes for client receipts through stored procedures. Get
' first purges expired entries from CacheItemList. It then reuses the latest-expiring cached
' result whose criteria cover the request, or else runs usp_GetClientReceipt, caches the result
' (cut to a row limit if needed) and narrows it with ApplyLinq. Save runs usp_SaveClientReceipt,
' returns the receipt ID the procedure outputs, and then calls CacheExpiry.ExpireSaveRelatedCache,
' which empties this and related caches so later reads query the database again. Database errors
' in both methods are captured through Finalise on the returned object instead of being thrown.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientReceipt

''' <summary>
''' Each instance keeps its own cache list, and Get and Save each open and close their own
''' connection with the stored credentials.
''' </summary>
Public Class API

#Region " Declarations "

    ''' <summary>
    ''' Supplies server, database, user name and password to every OpenConn call and is set only by
    ''' the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region


#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#End Region


#Region " Cache Properties "

    ''' <summary>
    ''' Used by Get and CacheExists. A BlockingCollection lets the expiry pass drain it with TryTake
    ''' and refill it. Items added by Get already hold their MasterData.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientReceipt"

#End Region


#Region " Cache Methods "

    ''' <summary>
    ''' Item exists in cache
    ''' </summary>
    ''' <param name="id">CacheItemId</param>
    ''' <returns>bool</returns>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In Me.CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

#End Region


#Region " Methods - Get "

    ''' <summary>
    ''' Get From Cache (Expiring cache items from the API.CacheItemList and presenting a copy of the correct cacheItem to the calling function)
    ''' </summary>
    ''' <remarks>If search is successful API.CacheItemList is updated and a copy of the relevant cached item is presented to the calling function. If unsuccessful the API.CacheItemList remains unchanged and the cacheItem presented back to the calling function contains the error details and success=false </remarks>
    Public Function [Get](Optional ByVal DateFrom As Date? = Nothing, Optional ByVal DateTo As Date? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ClientReceiptID As Integer? = Nothing, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal PaymentMethodID As Integer? = Nothing, Optional ByVal VoucherNo As Integer? = Nothing, Optional ByVal IsNotWWAgency As Boolean = False, Optional ByVal IsWWAgency As Boolean = False) As CacheItem


        ' Carries the request's criteria. It is replaced by a cached item when one covers the
        ' request, and only a new, unreplaced item is queried and cached.
        Dim cacheItem As New CacheItem(DateFrom, DateTo, ClientID, ClientReceiptID, LocationID, PaymentMethodID, VoucherNo, IsNotWWAgency, IsWWAgency)

        cacheItem.ProcName = "usp_GetClientReceipt"
        cacheItem.RootName = "ClientReceipt"
        cacheItem.RootDisplayName = "ClientReceipt"

        ' Stays Nothing here and is passed as it is to every Finalise call.
        Dim webUserName As String = Nothing

        ' Recorded on every call, whether or not the cache answers it.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            '================================================================================================================================================================
            '=    Expire any items that have exceeded expiryDateTime
            '================================================================================================================================================================
            
            Dim cleanUp As CacheItem = Nothing
            
            ' Read once so every item is judged against the same moment. An item survives only if
            ' it expires strictly after it.
            Dim expiryCheck As Date = Date.Now
            Dim keptItems As New List(Of CacheItem)

            ' TryTake removes items until the list is empty, so the kept items must be re-added
            ' below or the whole cache would be lost.
            While Me.CacheItemList.TryTake(cleanUp)
                If cleanUp.ExpiryDateTime > expiryCheck Then keptItems.Add(cleanUp)
            End While

            For Each cleanUp In keptItems
                Me.CacheItemList.Add(cleanUp)
            Next

            '================================================================================================================================================================
            '=    Search cache for any previously saved object that meets the search criteria
            '================================================================================================================================================================
      
            Dim masterDataItem As CacheItem = Nothing
      
            ' Items with the latest expiry are tried first, so when several qualify the most
            ' recently cached one wins. The first match ends the loop.
            For Each masterDataItem In (From item In Me.CacheItemList Order By item.ExpiryDateTime Descending)
      
                ' A truncated result lacks the rows beyond the limit, so it can only answer a
                ' request whose every criterion matches it through ExactMatch.
                If masterDataItem.IsMaxRows Then
      
                    If GeneralHelpers.ExactMatch(masterDataItem.DateFrom, DateFrom) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.DateTo, DateTo) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.ClientID, ClientID) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.ClientReceiptID, ClientReceiptID) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.LocationID, LocationID) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.PaymentMethodID, PaymentMethodID) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.VoucherNo, VoucherNo) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.IsNotWWAgency, IsNotWWAgency) AndAlso _
                        GeneralHelpers.ExactMatch(masterDataItem.IsWWAgency, IsWWAgency) Then

                        cacheItem = masterDataItem
                        Exit For
                    End If
      
                Else
                    ' An untruncated result can serve narrower requests. The date range must match
                    ' exactly, while any other filter rules the item out only if it was cached
                    ' with that filter set and it does not match. Example: an item cached with
                    ' ClientID Nothing and LocationID 3 over the same dates serves a request for
                    ' ClientID 12 and LocationID 3, and ApplyLinq later keeps ClientID 12. A
                    ' request for LocationID 4 skips it.
                    If Not GeneralHelpers.ExactMatch(masterDataItem.DateFrom, DateFrom) Then
                        Continue For
                    End If
      
                    If Not GeneralHelpers.ExactMatch(masterDataItem.DateTo, DateTo) Then
                        Continue For
                    End If
      
                    If masterDataItem.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(masterDataItem.ClientID, ClientID) Then
                        Continue For
                    End If
      
                    If masterDataItem.ClientReceiptID.HasValue AndAlso Not GeneralHelpers.ExactMatch(masterDataItem.ClientReceiptID, ClientReceiptID) Then
                        Continue For
                    End If
      
                    If masterDataItem.LocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(masterDataItem.LocationID, LocationID) Then
                        Continue For
                    End If
      
                    If masterDataItem.PaymentMethodID.HasValue AndAlso Not GeneralHelpers.ExactMatch(masterDataItem.PaymentMethodID, PaymentMethodID) Then
                        Continue For
                    End If
      
                    If masterDataItem.VoucherNo.HasValue AndAlso Not GeneralHelpers.ExactMatch(masterDataItem.VoucherNo, VoucherNo) Then
                        Continue For
                    End If
      
                    ' For the flags only True counts as set. A cached True needs a True request,
                    ' while a cached False accepts either value and leaves the filtering to
                    ' ApplyLinq.
                    If masterDataItem.IsNotWWAgency AndAlso masterDataItem.IsNotWWAgency <> IsNotWWAgency Then
                        Continue For
                    End If
      
                    If masterDataItem.IsWWAgency AndAlso masterDataItem.IsWWAgency <> IsWWAgency Then
                        Continue For
                    End If
      
                    ' cacheItem now refers to the cached object itself, so its MasterData is
                    ' already set and the database step below is skipped.
                    cacheItem = masterDataItem
                    Exit For
      
                End If
      
            Next

            '================================================================================================================================================================
            '=    Save new master data
            '================================================================================================================================================================

            If cacheItem.MasterData Is Nothing Then

                ' The ticks of the current time serve as the item's ID, which CacheExists looks
                ' up.
                cacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row limit all come from the data layer's settings
                ' for usp_GetClientReceipt. MaxRows may be Nothing, in which case nothing is
                ' truncated below.
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientReceipt)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientReceipt)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientReceipt)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter        'dispose before exiting 
                Dim allData As New DataTable

                Dim startTicks As Long = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    ' Shown only when the database is queried. The outer Finally hides it on every
                    ' path, including cache hits.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception carrying the connection error, so it is
                    ' reported through the generic catch.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }

                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    ' BeginLoadData and EndLoadData suspend notifications and constraint checks
                    ' while Fill adds rows, then apply them once loading ends.
                    allData.BeginLoadData()
                    adapter.Fill(allData)
                    allData.EndLoadData()

                    Dim totalRows As Integer = allData.Rows.Count

                    ' Worked example: MaxRows 500 with 730 returned rows sets IsMaxRows and keeps
                    ' the first 500 rows in the order the procedure returned them. Exactly 500
                    ' rows are kept whole.
                    If cacheItem.MaxRows IsNot Nothing AndAlso totalRows > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        allData = (From r In allData Take cacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    cacheItem.MasterData = allData
                    ' Only reached when Fill succeeded, so a failed query is never added to the
                    ' cache.
                    Me.CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors and other errors go to separate Finalise arguments. Success is
                    ' checked after the block to decide whether to return early.
                    cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on every path. The adapter is disposed here as well.
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' On failure the item with its error details is returned without ApplyLinq or the
                ' max-rows handler.
                If Not cacheItem.Success Then Return cacheItem

            End If

            '================================================================================================================================================================
            '=    Return cacheItem with Customised Search to the calling function
            '================================================================================================================================================================

            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            ' ApplyLinq narrows a cached superset to the requested filters. The dates are not
            ' passed because a reused item matched them exactly in both branches.
            Return cacheItem.ApplyLinq(ClientID, ClientReceiptID, LocationID, PaymentMethodID, VoucherNo, IsNotWWAgency, IsWWAgency)

        Finally
            ' Hides the hourglass on every exit, including cache hits and exceptions from the
            ' purge or the search.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region


#Region " Methods - Save "

    ''' <summary>
    ''' Passes each value, Nothing included, to CreateParameter and returns a ProcResult whose
    ''' ReturnValue is the receipt ID the procedure hands back.
    ''' </summary>
    Public Function Save(ByVal ClientID As Integer?, ByVal ClientReceiptID As Integer?, ByVal IsPayment As Boolean, ByVal LocationID As Integer?, ByVal PaymentMethodID As Integer?, ByVal ReceiptAmt As Decimal?, ByVal ReceiptDateTime As Date?, ByVal SalesOrderID As Integer?, ByVal VoucherNo As Integer?, ByVal WooCommerceTransactionID As String) As ProcResult

        Dim parameters As New List(Of SqlClient.SqlParameter)

        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            ' InputOutput: the incoming ID goes to the procedure and the value it holds afterwards
            ' is read back, so a new receipt can receive its ID here.
            parameters.Add(ParameterHelper.CreateParameter("ClientReceiptID", SqlDbType.Int, ParameterDirection.InputOutput, ClientReceiptID))
            parameters.Add(ParameterHelper.CreateParameter("IsPayment", SqlDbType.Bit, ParameterDirection.Input, IsPayment))
            parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            parameters.Add(ParameterHelper.CreateParameter("PaymentMethodID", SqlDbType.Int, ParameterDirection.Input, PaymentMethodID))
            parameters.Add(ParameterHelper.CreateParameter("ReceiptAmt", SqlDbType.Money, ParameterDirection.Input, ReceiptAmt))
            parameters.Add(ParameterHelper.CreateParameter("ReceiptDateTime", SqlDbType.DateTime, ParameterDirection.Input, ReceiptDateTime))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            parameters.Add(ParameterHelper.CreateParameter("VoucherNo", SqlDbType.Int, ParameterDirection.Input, VoucherNo))
            parameters.Add(ParameterHelper.CreateParameter("WooCommerceTransactionID", SqlDbType.VarChar, ParameterDirection.Input, WooCommerceTransactionID))

            Dim result As New ProcResult() With {
                .ProcName = "usp_SaveClientReceipt",
                .RootName = "ClientReceipt",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.SAVE
            }

            ' Hidden again by the outer Finally, whatever happens below.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlClient.SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientReceipt),
                    .CommandText = result.ProcName
                }

                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' The lookup uses the "@" name, relying on CreateParameter naming the parameter
                ' that way. A DBNull output is treated as a failure and reaches the generic catch.
                If cmd.Parameters("@ClientReceiptID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ClientReceiptID")
                Else
                    result.ReturnValue = CType(cmd.Parameters("@ClientReceiptID").Value, Integer?)
                End If

                ' Reached only after the procedure ran and returned an ID.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Related caches are cleared whether the save succeeded or failed, so the next Get
                ' on any of them queries the database again.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            ' Any error is carried inside result rather than thrown.
            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class

''' <summary>
''' Holds the cross-silo invalidation step run after each client receipt save.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

        ' Each Clear empties one data layer entry's cache list, including the ClientReceipt entry.
        ' Callers that already hold a returned CacheItem keep that object, because only the list's
        ' references are removed.
        RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceipt_Unallocated.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
        RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
        RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
        RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()


    End Sub
End Class


End Namespace
