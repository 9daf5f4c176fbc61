' Keeps the editor's cached data in module-wide state and carries the IDs passed when the screen
' is spawned. IsValid checks the main cache item and, if one is set, the credit type combo box
' cache, dropping whichever is gone or expired. SpawnParameters raises HasSpawnCallValue once
' either ID gets a value.
Namespace PurchaseOrderCreditLine.Editor
    Friend Module SCREENDATA

#Region " Cached Items "

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Property CreditTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False when the main item is missing, when the data layer no longer reports it,
        ''' or when its expiry is now or earlier; a failed item is set to Nothing so the next check
        ''' also fails until it is reloaded.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If Not Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' The combo box cache is optional: Nothing passes, but a stale one fails the whole
            ' check.
            If CreditTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not Common.Helpers.RENNONOR.DataLayer.CreditType_PurchaseOrderAction.CacheExists(CreditTypeIDComboBox_CACHEITEM.CacheItemID) OrElse CreditTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    CreditTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

#End Region

    End Module

    Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _PurchaseOrderCreditLineID As Integer? = Nothing
        Public Property PurchaseOrderCreditLineID As Integer?
            Get
                Return Me._PurchaseOrderCreditLineID
            End Get
            Set(value As Integer?)
                Me._PurchaseOrderCreditLineID = value
                ' Setting Nothing later leaves the flag True, so it records that some ID was ever
                ' supplied.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

        Private _PurchaseOrderID As Integer? = Nothing
        Public Property PurchaseOrderID As Integer?
            Get
                Return Me._PurchaseOrderID
            End Get
            Set(value As Integer?)
                Me._PurchaseOrderID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
