' Validates the cached stock-type data behind the filter panel only when its stock type combo box
' has Manage permission; every other permission passes.
Imports CloudStreet.WinForms.Security

Namespace SupplierQuote.List

    Module FILTER_PANEL_DATA

        Public Property StockTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Manage Then

                If StockTypeID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) = False OrElse Date.Compare(StockTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

                    ' Expired or missing entries are cleared, so later calls fail at the Nothing
                    ' check.
                    StockTypeID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            Return True

        End Function

    End Module

End Namespace
