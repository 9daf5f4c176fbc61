' Keeps the cached lookup data behind a product subcategory list screen and decides whether that
' cache can still be used. The filter-panel module checks the product category cache only while
' the category combo box's permission is Read. Grid_DATA requires the subcategory cache and checks
' the category cache only when one is set. A missing or expired entry is cleared to Nothing and
' reported as invalid, so the next check fails until a caller stores a fresh item. SpawnParameters
' carries an optional category ID and raises its flags once one is supplied.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Generic
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Interfaces.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports CloudStreet.WinForms.Security

Namespace ProductSubCategory.List

Module FILTER_PANEL_DATA

  Private _ProductCategoryID_CACHEITEM As CacheItem

  Public Property ProductCategoryID_CACHEITEM As CacheItem
    Get
      Return _ProductCategoryID_CACHEITEM
    End Get

    Set(value As CacheItem)
      _ProductCategoryID_CACHEITEM = value
    End Set
  End Property

  Public Function IsValid(ByVal fields As Fields) As Boolean

    ' At any other permission type no cached category list is needed, so the check falls through
    ' to True.
    If (fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read) Then
      If (ProductCategoryID_CACHEITEM Is Nothing) Then
        Return False
      Else
        ' An entry is stale if the data layer no longer holds its ID or its expiry is at or before
        ' now.
        If (Not DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
          ProductCategoryID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If
    Return True
  End Function

End Module


Module Grid_DATA

  Private _CacheItem As CacheItem
  Private _ProductCategoryID_CACHEITEM As CacheItem


  Public Property CacheItem As CacheItem
    Get
      Return _CacheItem
    End Get

    Set(value As CacheItem)
      _CacheItem = value
    End Set
  End Property

  Public Property ProductCategoryID_CACHEITEM As CacheItem
    Get
      Return _ProductCategoryID_CACHEITEM
    End Get

    Set(value As CacheItem)
      _ProductCategoryID_CACHEITEM = value
    End Set
  End Property

  Public Function IsValid() As Boolean
    ' The subcategory cache is mandatory for the grid; the category cache below is optional.
    If (CacheItem Is Nothing) Then Return False
    If (Not DataLayer.ProductSubCategory.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now) Then
      CacheItem = Nothing
      Return False
    End If
    If (Not ProductCategoryID_CACHEITEM Is Nothing) Then
      If (Not DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
        ProductCategoryID_CACHEITEM = Nothing
        Return False
      End If
    End If
    Return True
  End Function

End Module


Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _ProductCategoryID As Int32? = Nothing

  Public Property ProductCategoryID As Int32?
    Get
      Return _ProductCategoryID
    End Get
    Set(ByVal value As Int32?)
      _ProductCategoryID = value
      ' Both flags only ever become True here; assigning Nothing later leaves them set.
      If (value.HasValue) Then HasSpawnCallValue = True
      If (value.HasValue) Then HasVisibleFilterSpawnCallValue = True
    End Set
  End Property

End Class


End Namespace
