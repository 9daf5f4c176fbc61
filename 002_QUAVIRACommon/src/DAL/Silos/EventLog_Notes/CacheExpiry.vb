' Empties the cached result lists of five event-log silos, so the Sage and full-sync Get methods
' find no cached item and reload from the database on their next call.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos.EventLog_Sage
Imports QUAVIRA.Common.DAL.Silos.EventLog_WooCommerce
Imports QUAVIRA.Common.DAL.Silos.EventLog_WooCommerceFullSync
Imports QUAVIRA.Common.DAL.Silos.DBScheduleJob
Imports QUAVIRA.Common.DAL.Silos.EventLog_DeploymentList

Namespace DAL.Silos.EventLog_Notes

Public Class CacheExpiry

    ''' <summary>
    ''' Each Clear runs separately, so the lists are emptied one after another rather than all at
    ''' once.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
    End Sub

End Class

End Namespace
