' Empties the cached results of a fixed set of data-layer silos and sets
' RENNONOR.IsRefreshMenuCount, after the password-status procedure has run. It is Shared and holds
' no state of its own; it acts only on the CacheItemList collections reached through
' RENNONOR.DataLayer.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.DBUserPassword_IsCurrent
Public Class CacheExpiry

#Region "Methods"

    ''' <summary>
    ''' Called from the Finally block of this silo's API.Execute, so it runs whether the procedure
    ''' succeeded or failed; clearing a list that is already empty has no effect.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Unlike the other lines, this sets a flag rather than clearing a collection.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
    End Sub
#End Region

End Class
End Namespace
