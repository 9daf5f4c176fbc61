Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

''' <summary>
''' Jobs and screens read the same lists again and again (Config on every job run); a Get within
''' the expiry must not go to the server, and an expired item must be dropped. The data layer
''' here has no server name, so any call that reaches for the server fails. Tests that set the
''' shared RENNONOR.DataLayer run one at a time in the "RENNONOR.DataLayer" collection.
''' </summary>
<Collection("RENNONOR.DataLayer")>
Public Class CacheTests

    ''' <summary>
    ''' Builds a data layer that has no server name and makes it the shared RENNONOR.DataLayer, so
    ''' any silo call that misses the cache fails instead of reaching a database. The Config cache
    ''' is seeded with one row, IsLiveDatabase = True, under item ID 1, and the instance is returned
    ''' so tests can seed other silos' caches on it.
    ''' </summary>
    Private Shared Function DataLayerWithCachedConfig(expiryMins As Integer) As AppDBService
        Dim dataLayer As New AppDBService(New AppDBCredentials With {.Database = "QUAVIRA", .UserName = "QUAVIRA_test", .Password = "-"})
        RENNONOR.DataLayer = dataLayer

        Dim table As New DataTable
        table.Columns.Add(Common.DAL.Silos.Config.Fields.ISLIVEDATABASE, GetType(Boolean))
        table.Rows.Add(True)
        ' CacheExpiryMins sets the expiry to now plus that many minutes.
        Dim cached As New Common.DAL.Silos.Config.CacheItem With {.MasterData = table, .CacheItemID = 1, .CacheExpiryMins = expiryMins}
        ' The item goes straight into the silo's CacheItemList, so the first Get finds it without
        ' any server call having filled it.
        dataLayer.Config.CacheItemList.Add(cached)
        Return dataLayer
    End Function

    <Fact>
    Public Sub AGetWithinTheExpiryIsServedFromTheCache()
        Dim dataLayer = DataLayerWithCachedConfig(600)

        ' Success and item ID 1 together show the row came from the seeded item, because a trip to
        ' the server would fail on the missing server name.
        Dim result = dataLayer.Config.Get(Nothing)

        Assert.True(result.Success)
        Assert.Equal(1L, result.CacheItemID)
        Assert.Equal(True, result.Data.Rows(0)(Common.DAL.Silos.Config.Fields.ISLIVEDATABASE))
    End Sub

    <Fact>
    Public Sub AnExpiredItemIsPurgedAndTheServerAskedAgain()
        ' An expiry of zero minutes puts the item out of date at once, so Get must drop it and ask
        ' the server. The missing server name gives the error checked below, and the empty list
        ' shows the item was purged.
        Dim dataLayer = DataLayerWithCachedConfig(0)

        Dim result = dataLayer.Config.Get(Nothing)

        Assert.False(result.Success)
        Assert.Contains("Database Server cannot be NULL", result.ExtendedErrorMessage)
        Assert.Empty(dataLayer.Config.CacheItemList)
    End Sub

    <Fact>
    Public Sub AnExpiredItemBehindALiveOneIsPurgedAndTheLiveOneServed()
        Dim dataLayer = DataLayerWithCachedConfig(600)
        Dim table As New DataTable
        ' Both Address items share one empty table and differ only in key and expiry. Item 2
        ' expires at once and sits after the live item 1 in the list, so Get(1) must purge an item
        ' it does not serve and still return item 1.
        dataLayer.Address.CacheItemList.Add(New Common.DAL.Silos.Address.CacheItem(1) With {.MasterData = table, .CacheItemID = 1, .CacheExpiryMins = 600})
        dataLayer.Address.CacheItemList.Add(New Common.DAL.Silos.Address.CacheItem(2) With {.MasterData = table, .CacheItemID = 2, .CacheExpiryMins = 0})

        Dim result = dataLayer.Address.Get(1)

        Assert.True(result.Success)
        Assert.Equal(1L, result.CacheItemID)
        Assert.Equal(1L, Assert.Single(dataLayer.Address.CacheItemList).CacheItemID)
    End Sub

    <Fact>
    Public Sub AGetAfterMoreThanOneSecondOfAOneMinuteExpiryIsServedFromTheCache()
        Dim dataLayer = DataLayerWithCachedConfig(1)
        ' A one-minute expiry still has about 58.5 seconds left after this 1.5 second wait, so the
        ' item must still be served with no server call.
        Threading.Thread.Sleep(1500)

        Dim result = dataLayer.Config.Get(Nothing)

        Assert.True(result.Success, result.ExtendedErrorMessage)
        Assert.Equal(1L, result.CacheItemID)
    End Sub

    <Fact>
    Public Sub AnItemServedFromTheCacheStillExistsWhenAnotherItemHasItsID()
        ' Two fetches in the same clock tick get the same ID, so both items are cached under it.
        Dim dataLayer = DataLayerWithCachedConfig(600)
        Dim silo = dataLayer.PurchaseOrder_StockReturnList
        ' Both items carry ID 7 and differ only in the fifth constructor argument. CacheExists is
        ' then asked by the returned ID, which must still find an item even though another item
        ' shares that ID.
        silo.CacheItemList.Add(New Common.DAL.Silos.PurchaseOrder_StockReturnList.CacheItem(Nothing, Nothing, Nothing, Nothing, 1) With {.MasterData = New DataTable, .CacheItemID = 7, .CacheExpiryMins = 600})
        silo.CacheItemList.Add(New Common.DAL.Silos.PurchaseOrder_StockReturnList.CacheItem(Nothing, Nothing, Nothing, Nothing, 2) With {.MasterData = New DataTable, .CacheItemID = 7, .CacheExpiryMins = 600})

        Dim result = silo.Get(SupplierID:=2)

        Assert.True(result.Success, result.ExtendedErrorMessage)
        Assert.True(silo.CacheExists(result.CacheItemID))
    End Sub

    <Fact>
    Public Sub AReportWhoseListFailsThrowsWithTheFailedItem()
        DataLayerWithCachedConfig(600)

        ' The report is built against the shared data layer from the helper. Its Supplier_List
        ' read misses the cache and fails, and the thrown CacheItemException must carry that
        ' failed item, with its root name and the server error.
        Dim ex = Assert.Throws(Of Common.Structures.CacheItemException)(Function() New Common.Reports.Supplier.Excel.Report(Nothing, Nothing, Nothing, True))

        Assert.Equal("Supplier_List", ex.CacheItem.RootName)
        Assert.Contains("Database Server cannot be NULL", ex.CacheItem.ExtendedErrorMessage)
    End Sub

    <Fact>
    Public Sub ASavedUserIsNotServedFromTheByUserNameCache()
        Dim dataLayer = DataLayerWithCachedConfig(600)
        dataLayer.DBUser_ByUserName.CacheItemList.Add(New Common.DAL.Silos.DBUser_ByUserName.CacheItem("checker") With {.MasterData = New DataTable, .CacheItemID = 1, .CacheExpiryMins = 600})

        ' Expiring DBUser's save-related cache must also empty the by-user-name list, so a user
        ' read after a save is not an old cached row.
        Common.DAL.Silos.DBUser.CacheExpiry.ExpireSaveRelatedCache()

        Assert.Empty(dataLayer.DBUser_ByUserName.CacheItemList)
    End Sub

    <Fact>
    Public Sub CurrentStockIsNotServedFromTheCacheAfterItsRecalculation()
        Dim dataLayer = DataLayerWithCachedConfig(600)
        dataLayer.Movement_CurrentStock.CacheItemList.Add(New Common.DAL.Silos.Movement_CurrentStock.CacheItem With {.MasterData = New DataTable, .CacheItemID = 1, .CacheExpiryMins = 600})

        ' Expiring the stock recalculation's process-related cache must empty the current stock
        ' list seeded above.
        Common.DAL.Silos.Movement_CalcIsCurrent.CacheExpiry.ExpireProcessRelatedCache()

        Assert.Empty(dataLayer.Movement_CurrentStock.CacheItemList)
    End Sub

End Class
