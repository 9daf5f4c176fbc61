' Holds shared module-level cache handles, one for each filter combo box on the product flag
' list's filter panel, and decides whether the filter data they point at can still be used.
' IsValid walks the combos in a fixed order and checks only those whose current permission type is
' Filter. Each checked combo needs a handle whose cache the data layer still reports as existing
' and whose expiry lies after the current time. Because these properties are shared module state,
' a stale handle found by IsValid is reset to Nothing for every user of the module, and it stays
' empty until something assigns a new one.
Imports QUAVIRA.Common.Helpers

Namespace Product_Flag.List

  Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Each handle is Nothing until assigned elsewhere. IsValid treats Nothing as invalid and sets
    ''' a handle back to Nothing when its cache is gone or expired.
    ''' </summary>
    Public Property ProductTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductSubCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProducerID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property SearchRegionID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductTagID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductVarietyID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ColourID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ExciseCodeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns False at the first Filter-permissioned combo whose handle is missing, absent from
    ''' the cache or expired, so later handles are neither examined nor cleared on that call.
    ''' Returns True only when every Filter combo passes, which includes the case where no combo has
    ''' Filter permission.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean
      ' Combos with any other permission type skip the check entirely, so their handle may be
      ' Nothing without affecting the result.
      If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ProductTypeID_CACHEITEM Is Nothing Then
          Return False
        Else
          ' Or is not short-circuited, so ExpiryDateTime is read even when CacheExists returns
          ' False. The <= comparison makes an expiry exactly equal to Date.Now count as expired:
          ' an expiry of 10:00:00 checked at 10:00:00 fails.
          If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ' Clearing the shared handle makes the next IsValid call fail at the Nothing check
            ' without querying the data layer again.
            ProductTypeID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ProductCategoryID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ProductCategoryID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ProductSubCategoryID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ProductSubCategoryID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ProducerID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ProducerID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.SearchRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If SearchRegionID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.Region_SimpleList.CacheExists(SearchRegionID_CACHEITEM.CacheItemID) Or SearchRegionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            SearchRegionID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ProductTagID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) Or ProductTagID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ProductTagID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.ProductVarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ProductVarietyID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.Variety.CacheExists(ProductVarietyID_CACHEITEM.CacheItemID) Or ProductVarietyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ProductVarietyID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ColourID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) Or ColourID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ColourID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      If fields.ExciseCodeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filter Then
        If ExciseCodeID_CACHEITEM Is Nothing Then
          Return False
        Else
          If Not RENNONOR.DataLayer.ExciseCode.CacheExists(ExciseCodeID_CACHEITEM.CacheItemID) Or ExciseCodeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ExciseCodeID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If
      ' Reached only after all nine combos were either skipped or passed.
      Return True
    End Function

  End Module

End Namespace
