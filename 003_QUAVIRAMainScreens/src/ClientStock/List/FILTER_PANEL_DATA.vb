Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Security

Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace ClientStock.List
  ''' <summary>
  ''' Keeps one cache item per filter dropdown of the client stock list panel in shared module-level
  ''' properties, and tells a caller whether those items can still be used. IsValid reads each
  ''' dropdown's current permission type from the Fields object passed in. For Optional dropdowns
  ''' only, it checks the matching item against its list type's CacheExists and against its expiry
  ''' time. Every caller reads and changes the same items, and IsValid sets a stale item back to
  ''' Nothing. Nothing in this module ever stores a fresh item, so the properties must be assigned
  ''' from outside before an Optional dropdown can pass.
  ''' </summary>
  Friend Module FILTER_PANEL_DATA

#Region "Properties"

    ''' <summary>
    ''' Starts as Nothing, so an Optional location dropdown fails IsValid until an item is assigned
    ''' here. IsValid reads only its CacheItemID and ExpiryDateTime.
    ''' </summary>
    Public Property LocationID_CACHEITEM As CacheItem = Nothing
    ''' <summary>
    ''' The properties below follow the same pattern, each paired with one dropdown of Fields and
    ''' with the list type named in its IsValid block.
    ''' </summary>
    Public Property ProductTypeID_CACHEITEM As CacheItem = Nothing
    Public Property ProductCategoryID_CACHEITEM As CacheItem = Nothing
    Public Property ProductSubCategoryID_CACHEITEM As CacheItem = Nothing
    Public Property ProducerID_CACHEITEM As CacheItem = Nothing
    Public Property FilterRegionID_CACHEITEM As CacheItem = Nothing
    Public Property FilterVarietyID_CACHEITEM As CacheItem = Nothing
    Public Property ColourID_CACHEITEM As CacheItem = Nothing

#End Region

#Region "Public Funcs"

    ''' <summary>
    ''' Returns False at the first dropdown with Optional permission whose cache item is missing,
    ''' gone from its cache or expired. Dropdowns with any other permission type are skipped, so if
    ''' none is Optional the result is True.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

      ' Each block checks CacheExists on the list type that fills that dropdown, so a new dropdown
      ' needs its own property, block and matching list type.
      If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        ' A missing item fails the check without clearing anything. With only the location
        ' dropdown Optional and this property Nothing, the result is False before any other
        ' dropdown is read.
        If LocationID_CACHEITEM Is Nothing Then Return False

        ' An expiry time equal to Date.Now already counts as expired.
        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) = False _
        OrElse LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ' Clearing the stale item stops any later call from passing until a fresh item is
          ' stored.
          LocationID_CACHEITEM = Nothing
          ' Returning here leaves the later dropdowns unchecked, so their stale items stay set
          ' until a call gets past this block.
          Return False
        End If
      End If

      ' This block is reached only when the location dropdown is not Optional or its item is still
      ' current. The block order therefore decides which stale item is cleared first.
      If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        If ProductTypeID_CACHEITEM Is Nothing Then Return False

        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False _
        OrElse ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProductTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        If ProductCategoryID_CACHEITEM Is Nothing Then Return False

        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False _
        OrElse ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProductCategoryID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False

        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False _
        OrElse ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProductSubCategoryID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        If ProducerID_CACHEITEM Is Nothing Then Return False

        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False _
        OrElse ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProducerID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.FilterRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        If FilterRegionID_CACHEITEM Is Nothing Then Return False

        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.CacheExists(FilterRegionID_CACHEITEM.CacheItemID) = False _
        OrElse FilterRegionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          FilterRegionID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.FilterVarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        If FilterVarietyID_CACHEITEM Is Nothing Then Return False

        ' An item expiring at 10:00 passes at 09:59 and fails from 10:00 on, even while
        ' CacheExists still finds it.
        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.CacheExists(FilterVarietyID_CACHEITEM.CacheItemID) = False _
        OrElse FilterVarietyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          FilterVarietyID_CACHEITEM = Nothing
          Return False
        End If
      End If

      If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.[Optional] Then
        If ColourID_CACHEITEM Is Nothing Then Return False

        If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) = False _
        OrElse ColourID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ColourID_CACHEITEM = Nothing
          Return False
        End If
      End If

      ' Reached when every Optional dropdown has a current item, or when no dropdown is Optional,
      ' even if every property is Nothing.
      Return True
    End Function

#End Region

  End Module

End Namespace
