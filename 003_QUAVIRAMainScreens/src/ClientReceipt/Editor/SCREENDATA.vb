' Holds the ClientReceipt editor's shared cached state and the parameters passed when the screen
' is spawned. IsValid checks that the main cache item still exists in the data layer and has not
' expired, then does the same for the optional payment-method combo cache, setting any stale item
' to Nothing before returning False. SpawnParameters stores the IDs passed on spawn and sets
' HasSpawnCallValue once any of them receives a value.
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ClientReceipt.Editor

#Region "SCREEN DATA"

    Friend Module SCREENDATA

        Public Property CacheItem As CacheItem

        Public Property PaymentMethodIDComboBox_CACHEITEM As CacheItem


        Public Function IsValid() As Boolean
            'Check the CacheItem
            If CacheItem Is Nothing Then Return False
            ' Or evaluates both sides, so the expiry is read even when the cache is missing; an
            ' item expiring exactly now counts as stale because of the <= test.
            If Not RENNONOR.DataLayer.ClientReceipt.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            'Check the PaymentMethodIDComboBox_CACHEITEM
            If Not PaymentMethodIDComboBox_CACHEITEM Is Nothing AndAlso
                (Not RENNONOR.DataLayer.PaymentMethod.CacheExists(PaymentMethodIDComboBox_CACHEITEM.CacheItemID) Or
                 PaymentMethodIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' An absent combo cache passes; only one that is set but missing or expired fails.
                PaymentMethodIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set
                _ClientID = Value
                ' Assigning Nothing never clears the flag, so it stays True once any ID has been
                ' given.
                If Value.HasValue Then HasSpawnCallValue = True
            End Set

        End Property

        Private _ClientReceiptID As Integer? = Nothing
        Public Property ClientReceiptID As Integer?
            Get
                Return _ClientReceiptID
            End Get
            Set
                _ClientReceiptID = Value
                If Value.HasValue Then HasSpawnCallValue = True
            End Set

        End Property

        Private _SalesOrderID As Integer? = Nothing
        Public Property SalesOrderID As Integer?
            Get
                Return _SalesOrderID
            End Get
            Set
                _SalesOrderID = Value
                If Value.HasValue Then HasSpawnCallValue = True
            End Set

        End Property

    End Class

#End Region

End Namespace
