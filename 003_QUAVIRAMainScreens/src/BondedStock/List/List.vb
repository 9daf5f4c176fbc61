' Holds shared cache references for the bonded stock list screen and checks whether they can still
' be reused. One reference is for the grid data, and one is kept per lookup combo box in the
' filter panel. Each IsValid asks the data layer whether the cache still exists and compares its
' expiry with the current time. A stale reference is set to Nothing, so it fails fast at the null
' check afterwards. SpawnParameters carries optional values supplied when the screen is opened,
' and marks when any of them has been set.
Imports CloudStreet.CORE.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Screens.Base
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls
Imports System.Windows.Forms
Imports QUAVIRA.Common.Data
Imports QUAVIRA.Common.Definitions
Imports QUAVIRA.Common.Helpers

Namespace BondedStock.List

''' <summary>
''' Module members are shared, so this cache reference is common to every instance of the screen in
''' the process.
''' </summary>
Friend Module Grid_DATA

    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when a reference is held, the data layer still reports that cache ID as
    ''' existing, and its expiry lies strictly in the future.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Or is not short-circuiting, so CacheExists is queried even when the expiry has already
        ' passed. Because the test is <=, an expiry exactly equal to Date.Now already counts as
        ' expired.
        If RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheExists(CacheItem.CacheItemID) = False _
          Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the stale reference makes later calls return False at the null check
            ' without querying the data layer again.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

''' <summary>
''' One shared cache reference per filter combo box, each checked against its own data layer cache.
''' </summary>
Friend Module FILTER_PANEL_DATA

    Public Property LocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductSubCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProducerID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property FilterRegionID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ColourID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property FilterVarietyID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Checks the combo boxes in a fixed order and returns at the first failure. For example, if
    ''' the location cache is valid but the product type cache has expired, only the product type
    ''' reference is cleared and False is returned. The producer, region, colour and variety caches
    ''' are not examined on that call.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        ' Combo boxes without Browse permission are skipped entirely, so their cache reference may
        ' be Nothing while the function still returns True.
        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            ' A missing reference fails without any data layer call, and there is nothing to
            ' clear.
            If LocationID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) = False _
              Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            If ProductTypeID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False _
              Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            If ProductCategoryID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False _
              Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            If ProductSubCategoryID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False _
              Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductSubCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            If ProducerID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False _
                    Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProducerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            If FilterRegionID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Region_SimpleList.CacheExists(FilterRegionID_CACHEITEM.CacheItemID) = False _
              Or FilterRegionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterRegionID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            If ColourID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) = False _
                                  Or ColourID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ColourID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterVarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Browse _
          Then
            If FilterVarietyID_CACHEITEM Is Nothing Then
                Return False
            ElseIf RENNONOR.DataLayer.Variety.CacheExists(FilterVarietyID_CACHEITEM.CacheItemID) = False _
              Or FilterVarietyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterVarietyID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module

''' <summary>
''' The setters record both that a spawn value was supplied and that it should appear as a visible
''' filter.
''' </summary>
Public Class SpawnParameters : Implements ISpawnParameters

    ''' <summary>
    ''' These flags are only ever set to True here. Setting a property back to Nothing does not
    ''' reset them.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Defaults to False rather than Nothing, so an unset instance already holds a definite value.
    ''' </summary>
    Private _IsNonZeroStock As Boolean? = False
    Public Property IsNonZeroStock As Boolean?
        Get
            Return _IsNonZeroStock
        End Get

        Set(ByVal value As Boolean?)

            _IsNonZeroStock = value
            ' Comparing a Boolean? with True yields Nothing when the value is Nothing, and If
            ' treats that as False. Only an explicit True therefore sets the flags; False and
            ' Nothing leave them unchanged.
            If value = True Then HasSpawnCallValue = True
            If value = True Then HasVisibleFilterSpawnCallValue = True

        End Set
    End Property

    Private _LocationID As Integer? = Nothing
    Public Property LocationID As Integer?
        Get
            Return _LocationID
        End Get

        Set(ByVal value As Integer?)

            _LocationID = value
            ' Any non-null ID sets the flags, including 0.
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True

        End Set
    End Property

    Private _ProductID As Integer? = Nothing
    Public Property ProductID As Integer?
        Get
            Return _ProductID
        End Get

        Set(ByVal value As Integer?)

            _ProductID = value
            ' As with LocationID, any non-null product ID marks the parameters as supplied.
            ' Assigning Nothing later leaves the earlier True flags in place.
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True

        End Set
    End Property

End Class

End Namespace
