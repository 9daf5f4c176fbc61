Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace BondedStockTransfer.List
  ''' <summary>
  ''' Module-level state, shared by every use of this screen within the namespace, so clearing it in
  ''' ShowScreen affects all of them.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property ProductID_CACHEITEM As CacheItem

    ''' <summary>
    ''' The product cache is checked only while the product combo's permission is Enabled; in any
    ''' other permission state the filters count as valid.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If DirectCast(fields.ProductIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If ProductID_CACHEITEM Is Nothing Then Return False
        ' An entry whose cache is gone, or whose expiry is at or before now, is cleared. Example:
        ' an expiry equal to Date.Now counts as expired, and later calls then return False at the
        ' Nothing check.
        If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) OrElse ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProductID_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module
End Namespace
