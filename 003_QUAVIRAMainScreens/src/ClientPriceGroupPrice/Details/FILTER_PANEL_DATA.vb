' Holds process-wide cache items for the client price group and product type filter lists, and
' checks whether they can still be used. IsValid looks at a list only when its combo box's current
' permission type is VALUE. For such a list, the check fails if the item is missing, if
' CacheExists returns False, or if the item has expired. A failing item is also cleared, so the
' caller gets False and the property is Nothing afterwards.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Layouts
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI.Localization
Imports Telerik.WinControls.RadThreading
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Core.Structs
Imports CloudStreet.WinForms.Base.Screens
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Extensions

Namespace ClientPriceGroupPrice.Details

    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Lives in a module, so one value is shared by every caller; IsValid resets it to Nothing
        ''' once it goes stale.
        ''' </summary>
        Public Property ClientPriceGroupID_CACHEITEM() As CacheItem
        Public Property ProductTypeID_CACHEITEM() As CacheItem

        Public Function IsValid(fields As Fields) As Boolean
            If fields.ClientPriceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.VALUE Then
                If ClientPriceGroupID_CACHEITEM Is Nothing Then Return False
                ' Or evaluates both sides, and an expiry exactly equal to Date.Now already counts
                ' as expired.
                If Not RENNONOR.DataLayer.ClientPriceGroup.CacheExists(ClientPriceGroupID_CACHEITEM.CacheItemID) Or ClientPriceGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientPriceGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            ' A combo box with any other permission type skips this block, so its cache item may
            ' be Nothing without failing the check.
            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.VALUE Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module

End Namespace
