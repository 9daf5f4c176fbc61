Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace EventLog.List
''' <summary>
''' Module members are shared, so the app holds one set of these filter lookup items, whichever
''' screen instance reads or writes them.
''' </summary>
Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Cached lookup data for the event status combo; IsValid checks it against the EventStatus
    ''' cache and its expiry.
    ''' </summary>
    Public Property FilterEventStatusID_CACHEITEM As CacheItem

    Public Property SchedulerID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Schedules and jobs of the chosen scheduler, reloaded when the scheduler changes.
    ''' </summary>
    Public Property ScheduleID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Neither this item nor ScheduleID_CACHEITEM is examined by IsValid.
    ''' </summary>
    Public Property JobID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only if each Enabled combo has a cache item that still exists and has not
    ''' expired. A combo with any other permission type is skipped, so if neither is Enabled the
    ''' result is True even with Nothing items.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        If DirectCast(fields.FilterEventStatusIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If FilterEventStatusID_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both sides, so ExpiryDateTime is read even when the cache is gone. An
            ' expiry equal to Date.Now counts as expired. The stale item is set to Nothing, so the
            ' next call fails at the Nothing check.
            If Not DataLayer.EventStatus.CacheExists(FilterEventStatusID_CACHEITEM.CacheItemID) Or FilterEventStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterEventStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DirectCast(fields.SchedulerIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If SchedulerID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.DBScheduler_List.CacheExists(SchedulerID_CACHEITEM.CacheItemID) Or SchedulerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SchedulerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
