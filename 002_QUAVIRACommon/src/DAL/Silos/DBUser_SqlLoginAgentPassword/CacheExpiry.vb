' Empties the cache lists of many data-layer silos and flags menu counts for refresh, so reads
' after the password process query the database again. The process API calls it from its Finally
' block, so it runs after every Execute attempt, successful or not. Clearing here doesn't stop a
' fetch already in progress from adding its item afterwards.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_SqlLoginAgentPassword
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Sets a flag rather than clearing a list; whatever reads IsRefreshMenuCount decides when
        ' the counts reload.
        QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
    End Sub

End Class
End Namespace
