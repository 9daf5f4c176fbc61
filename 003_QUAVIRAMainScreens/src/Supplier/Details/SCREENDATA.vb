Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Supplier.Details


    ''' <summary>
    ''' Contains definitions of screen-wide data caches
    ''' </summary>
    Friend Module SCREENDATA

        ''' <summary>
        ''' Data cache for the screen
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Data cache for CurrencyIDComboBox
        ''' </summary>
        Public Property CurrencyIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Data cache for OperationCountryIDComboBox
        ''' </summary>
        Public Property OperationCountryIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Data cache for SupplierTypeIDComboBox
        ''' </summary>
        Public Property SupplierTypeIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Data cache for VATCountryIDComboBox
        ''' </summary>
        Public Property VATCountryIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Checks SCREENDATA structures validity to decide if new fetch operation should be triggered
        ''' </summary>
        Public Function IsValid() As Boolean

            ' The screen cache is required; without it the screen always needs a fetch.
            If (CacheItem Is Nothing) Then Return False
            ' An expiry equal to the current time counts as expired. Clearing the reference makes
            ' later calls return False at the Nothing check until a new fetch assigns one.
            If (Not DataLayer.Supplier.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If

            ' A lookup cache that is Nothing never makes the screen invalid; only one that is held
            ' but gone from the data layer or expired does.
            If (Not CurrencyIDComboBox_CACHEITEM Is Nothing) Then
                If (Not DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) OrElse CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    CurrencyIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Checks stop at the first failure, so caches after it are neither checked nor cleared
            ' on that call.
            If (Not OperationCountryIDComboBox_CACHEITEM Is Nothing) Then
                ' Both country lists are checked against Region_SimpleList, each with its own
                ' cache ID.
                If (Not DataLayer.Region_SimpleList.CacheExists(OperationCountryIDComboBox_CACHEITEM.CacheItemID) OrElse OperationCountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    OperationCountryIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (Not SupplierTypeIDComboBox_CACHEITEM Is Nothing) Then
                If (Not DataLayer.SupplierType.CacheExists(SupplierTypeIDComboBox_CACHEITEM.CacheItemID) OrElse SupplierTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    SupplierTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (Not VATCountryIDComboBox_CACHEITEM Is Nothing) Then
                If (Not DataLayer.Region_SimpleList.CacheExists(VATCountryIDComboBox_CACHEITEM.CacheItemID) OrElse VATCountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    VATCountryIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

    ''' <summary>
    ''' Contains definitions of data caches for data grid instance
    ''' </summary>
    Friend Module ContactGrid_DATA

        ''' <summary>
        ''' Data cache for gridview of table Contact
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Is some data loaded? (if no, fetch data)
        ''' </summary>
        ''' <returns>True if data is loaded</returns>
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False
            ' Same rule as the screen cache: a missing or expired entry clears the reference so
            ' the grid fetches again.
            If (Not DataLayer.Contact.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    ''' <summary>
    ''' Contains definitions of data caches for data grid instance
    ''' </summary>
    Friend Module ContactLogGrid_DATA

        ''' <summary>
        ''' Data cache for gridview of table ContactLog
        ''' </summary>
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Is some data loaded? (if no, fetch data)
        ''' </summary>
        ''' <returns>True if data is loaded</returns>
        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then Return False
            ' Same rule for the contact log grid.
            If (Not DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
