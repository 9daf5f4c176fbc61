' Keeps the column objects for the sales-analysis email-address grid, plus two modules that each
' hold one cached result reference for this screen. Both modules follow the same pattern: a shared
' CacheItem and an IsValid check. IsValid keeps the item only while the matching data-layer cache
' still reports its ID and its expiry time has not passed. Otherwise it discards the item.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Grids

Namespace SalesOrderLine_SalesAnalysis.Details

    Partial Public Class Fields

        Partial Friend Structure SalesAnalysis_EmailAddressGrid_Columns

#Region " Columns "

            ''' <summary>
            ''' These are Shared members of a structure, so every instance and every caller in the
            ''' process reads and writes the same column objects. Each one is Nothing until it is
            ''' assigned.
            ''' </summary>
            Public Shared Property ClientPriceGroupID As GridColumn
            Public Shared Property ClientTypeID As GridColumn
            Public Shared Property ColourID As GridColumn
            Public Shared Property DeliveryMethodID As GridColumn
            Public Shared Property DispatchLocationID As GridColumn
            Public Shared Property FilterOrderStatusID As GridColumn
            Public Shared Property FilterSaleLocationID As GridColumn
            Public Shared Property IsAgency As GridColumn
            Public Shared Property IsAgencyOrVindies As GridColumn
            Public Shared Property IsBiodynamic As GridColumn
            Public Shared Property IsCredit As GridColumn
            Public Shared Property IsDelivery As GridColumn
            Public Shared Property IsFineWine As GridColumn
            Public Shared Property IsNotAgencyAndNotVindies As GridColumn
            Public Shared Property IsNotDelivery As GridColumn
            Public Shared Property IsOrganic As GridColumn
            Public Shared Property IsSparkling As GridColumn
            Public Shared Property IsTilburyDispatch As GridColumn
            Public Shared Property IsVegan As GridColumn
            Public Shared Property IsVegetarian As GridColumn
            Public Shared Property IsVindies As GridColumn
            Public Shared Property MaxProductStrength As GridColumn
            Public Shared Property MinProductStrength As GridColumn
            Public Shared Property OrderContactID As GridColumn
            Public Shared Property PaymentMethodID As GridColumn
            Public Shared Property ProducerID As GridColumn
            Public Shared Property ProductCategoryID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductSubCategoryID As GridColumn
            Public Shared Property ProductTagID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property RegionID As GridColumn
            Public Shared Property SaleByUID As GridColumn
            Public Shared Property StockTypeID As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property VarietyID As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property OrderContactFirstName As GridColumn
            Public Shared Property OrderContactLastName As GridColumn
            Public Shared Property OrderContactEmail As GridColumn
            Public Shared Property InvoicePostcode As GridColumn
#End Region

        End Structure

    End Class

    ''' <summary>
    ''' Module members are process-wide, so this module holds at most one cached item for the main
    ''' grid at a time.
    ''' </summary>
    Friend Module Grid_DATA

        ''' <summary>
        ''' Nothing means no usable cache. IsValid resets it to Nothing when the cache is found
        ''' stale.
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Returns True only when an item is held, the data layer still knows its CacheItemID, and
        ''' ExpiryDateTime is later than the current time. An item expiring exactly now counts as
        ''' expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If

            ' Or does not short-circuit, so CacheExists is called even when the expiry test alone
            ' would fail. Clearing the item lets later calls return early at the Nothing check.
            If Not RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

    ''' <summary>
    ''' Mirrors Grid_DATA, but validates against the email-address data-layer cache instead.
    ''' </summary>
    Friend Module SalesAnalysis_EmailAddressGrid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If

            ' Same rule as Grid_DATA.IsValid: both operands are evaluated, and a failed check
            ' drops the item.
            If Not RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

End Namespace
