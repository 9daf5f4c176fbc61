' Holds cache entries for the grid's data and for two filter drop-down lists, and decides whether
' each entry can still be reused. An entry is usable only if it is set, the data layer still has
' its cache, and its expiry time is later than now. A stale entry is set to Nothing, so it must be
' loaded again. A filter entry is checked only when its combo has full access. Spawn parameters
' start with both flags False.
Option Strict Off
Option Explicit On
Option Infer On


Imports System.Reflection
Imports CloudStreet.WinForms.Interfaces


Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.BusinessEntities
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Enumerations
Imports QUAVIRA.Common.Common


Namespace CombinedBrokingReport.List

#Region " Grid Data "
  Module Grid_DATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Once a stale entry is cleared here, later calls stop at the Nothing check and do not query
    ''' the data layer again.
    ''' </summary>
    Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      ElseIf DataLayer.BrokingStock_CombinedList.CacheExists(CacheItem.CacheItemID) = False _
        OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function


  End Module
#End Region

#Region " Filter Panel Data "
  Module FILTER_PANEL_DATA

    Public Property LocationID_CACHEITEM As CacheItem

    Public Property FilterRegionID_CACHEITEM As CacheItem


    ''' <summary>
    ''' Any permission other than FullAccess skips that combo, so it passes even with no entry.
    ''' Location is checked first and returns on failure, so a stale region entry is not cleared in
    ''' that call.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

      'LOCATION NOT OK ?
      If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess Then
        If LocationID_CACHEITEM Is Nothing Then
          Return False
        ElseIf DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) = False _
          OrElse LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          LocationID_CACHEITEM = Nothing
          Return False
        End If
      End If

      'REGION NOT OK ?
      If fields.FilterRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullAccess Then
        If FilterRegionID_CACHEITEM Is Nothing Then
          Return False
        ElseIf DataLayer.Region_SimpleList.CacheExists(FilterRegionID_CACHEITEM.CacheItemID) = False _
          OrElse FilterRegionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
          FilterRegionID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function

  End Module
#End Region


#Region " Spawn Parameters "
  Public Class SpawnParameters : Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  End Class
#End Region

End Namespace
