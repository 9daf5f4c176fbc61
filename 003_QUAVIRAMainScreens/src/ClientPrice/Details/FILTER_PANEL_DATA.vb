' Holds module-wide cache-item references for six filter combo boxes and checks whether each is
' still usable. It also defines spawn parameters that carry an optional product ID. IsValid looks
' only at combos whose permission is Editable. For each one, the cached item must be set, its
' cache must still exist in the matching data-layer list, and its expiry must lie in the future. A
' stale item is reset to Nothing, so the caller has to supply a fresh one before validation can
' pass.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ClientPrice.Details
    Module FILTER_PANEL_DATA
        ''' <summary>
        ''' Module properties are shared by all code that uses this module. IsValid may set any of
        ''' these six properties to Nothing.
        ''' </summary>
        Public Property ClientPriceGroupID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductCategoryID_CACHEITEM As CacheItem
        Public Property ProductSubCategoryID_CACHEITEM As CacheItem
        Public Property ProducerID_CACHEITEM As CacheItem
        Public Property AccountManagerUID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Check to see if the vital values (relating to certain controls) are valid (based on the permissions set on each control).
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            ' A combo that is not Editable is skipped entirely, so a missing or expired cache item
            ' for it never fails validation.
            If fields.ClientPriceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                If ClientPriceGroupID_CACHEITEM Is Nothing Then Return False
                ' Or evaluates both sides, so the data layer is queried even when the item has
                ' already expired. An expiry equal to the current time counts as expired: expiry
                ' 10:00 checked at 10:00 gives False.
                If (Not DataLayer.ClientPriceGroup.CacheExists(ClientPriceGroupID_CACHEITEM.CacheItemID)) Or ClientPriceGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' Clearing the reference makes the Nothing check above fail on later calls
                    ' until a new cache item is assigned.
                    ClientPriceGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            ' The checks return on the first failure, so items checked later are not cleared in
            ' that call even if they are also stale.
            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If (Not DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID)) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                If ProductCategoryID_CACHEITEM Is Nothing Then Return False
                If (Not DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID)) Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False
                If (Not DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID)) Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductSubCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                If ProducerID_CACHEITEM Is Nothing Then Return False
                If (Not DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID)) Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProducerID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If fields.AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable Then
                If AccountManagerUID_CACHEITEM Is Nothing Then Return False
                If (Not DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID)) Or AccountManagerUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    AccountManagerUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            ' This result is also reached when no combo is Editable, since nothing is then
            ' checked.
            Return True

        End Function

    End Module

    ''' <summary>
    ''' Flags and values that the interface exposes to the code that spawns the form.
    ''' </summary>
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Public Property ProductID As Integer?
            Get
                Return _ProductID
            End Get
            Set(value As Integer?)
                _ProductID = value
                ' Assigning a value sets both flags to True, but assigning Nothing leaves them as
                ' they were, so the flags never return to False once set.
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        ''' <summary>
        ''' Backing field that starts as Nothing, so both flags stay False until a product ID with a
        ''' value is assigned.
        ''' </summary>
        Private _ProductID As Integer? = Nothing

    End Class

End Namespace
