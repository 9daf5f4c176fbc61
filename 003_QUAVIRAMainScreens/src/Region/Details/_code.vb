' Keeps shared, module-level cache entries for a region details grid and for four region filter
' combo boxes, and checks whether those entries are still usable. A check fails when an entry is
' missing, when the data layer no longer has its cache ID, or when it has expired. Stale entries
' are cleared as the check runs, so callers can tell when the data must be fetched again.
' SpawnParameters holds up to four optional region IDs and raises two flags once any of them gets
' a value.
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Region.Details

''' <summary>
''' A module holds one shared value for the whole application, so every user of the grid sees the
''' same cache item.
''' </summary>
Module Grid_DATA
    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Returns True only when an item is held, its cache ID still exists in the region cache, and
    ''' it has not expired; a stale item is set to Nothing before False is returned.
    ''' </summary>
    Public Function IsValid() As Boolean
        If (CacheItem Is Nothing) Then
            Return False
        Else
            ' An expiry exactly equal to the current time counts as expired; VB's Or evaluates
            ' both sides, which is harmless here because CacheItem is already known to be
            ' non-null.
            If (DataLayer.Region.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End If
    End Function
End Module

Module FILTER_PANEL_DATA

    Public Property ContinentRegionID_CACHEITEM As CacheItem
    Public Property CountryRegionID_CACHEITEM As CacheItem
    Public Property RegionRegionID_CACHEITEM As CacheItem
    Public Property SubRegionRegionID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Only combos whose permission is Show are checked; a combo with any other permission type is
    ''' skipped, even if its cache item is Nothing.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

        ' Returns at the first failing shown combo. For example, if the continent item has
        ' expired, it is cleared and False is returned before the country, region and subregion
        ' items are looked at, so any stale items among them stay set until a later call.
        If (fields.ContinentRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Show) Then
            If (ContinentRegionID_CACHEITEM Is Nothing) Then
                Return False
            Else
                If (DataLayer.Region_SimpleList.CacheExists(ContinentRegionID_CACHEITEM.CacheItemID) = False Or ContinentRegionID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    ContinentRegionID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        If (fields.CountryRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Show) Then
            If (CountryRegionID_CACHEITEM Is Nothing) Then
                Return False
            Else
                If (DataLayer.Region_SimpleList.CacheExists(CountryRegionID_CACHEITEM.CacheItemID) = False Or CountryRegionID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    CountryRegionID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        If (fields.RegionRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Show) Then
            If (RegionRegionID_CACHEITEM Is Nothing) Then
                Return False
            Else
                If (DataLayer.Region_SimpleList.CacheExists(RegionRegionID_CACHEITEM.CacheItemID) = False Or RegionRegionID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    RegionRegionID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        If (fields.SubRegionRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Show) Then
            If (SubRegionRegionID_CACHEITEM Is Nothing) Then
                Return False
            Else
                If (DataLayer.Region_SimpleList.CacheExists(SubRegionRegionID_CACHEITEM.CacheItemID) = False Or SubRegionRegionID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    SubRegionRegionID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If


        ' Reached when every shown combo has a live cache item, or when no combo is shown at all.
        Return True
    End Function
End Module

''' <summary>
''' Each ID setter stores its value and sets both flags when the value is not Nothing; assigning
''' Nothing never clears a flag.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ContinentRegionID As Integer? = Nothing
    Public Property ContinentRegionID As Integer?
        Get
            Return _ContinentRegionID
        End Get
        Set(value As Integer?)
            _ContinentRegionID = value
            ' The flags stay set: assigning 5 and then Nothing leaves the ID as Nothing but both
            ' flags still True.
            If (value.HasValue) Then
                HasSpawnCallValue = True
            End If
            If (value.HasValue) Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _CountryRegionID As Integer? = Nothing
    Public Property CountryRegionID As Integer?
        Get
            Return _CountryRegionID
        End Get
        Set(value As Integer?)
            _CountryRegionID = value
            If (value.HasValue) Then
                HasSpawnCallValue = True
            End If
            If (value.HasValue) Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _RegionRegionID As Integer? = Nothing
    Public Property RegionRegionID As Integer?
        Get
            Return _RegionRegionID
        End Get
        Set(value As Integer?)
            _RegionRegionID = value
            If (value.HasValue) Then
                HasSpawnCallValue = True
            End If
            If (value.HasValue) Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _SubRegionRegionID As Integer? = Nothing
    ''' <summary>
    ''' Like the other three IDs, this one sets both flags whenever it gets a value, so the two
    ''' flags always end up equal when changed only through these setters.
    ''' </summary>
    Public Property SubRegionRegionID As Integer?
        Get
            Return _SubRegionRegionID
        End Get
        Set(value As Integer?)
            _SubRegionRegionID = value
            If (value.HasValue) Then
                HasSpawnCallValue = True
            End If
            If (value.HasValue) Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
End Class

End Namespace
