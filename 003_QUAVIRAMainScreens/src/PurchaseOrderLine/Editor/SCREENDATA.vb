' Holds the arguments for opening the purchase order line editor and the module-level cache
' references that the screen reuses. SpawnParameters stores an optional purchase order ID and line
' ID, and sets HasSpawnCallValue once either is given a value. SCREENDATA keeps one main cache
' item and two combo box cache items. IsValid checks these items and clears and rejects any that
' no longer exist in the data layer or have expired.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Imports QUAVIRA.Common.My.Resources

Namespace PurchaseOrderLine.Editor

Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Sub New()
    End Sub

    Public Property PurchaseOrderID As Nullable(Of Integer)
        Get
            Return m_PurchaseOrderID
        End Get
        Set(value As Nullable(Of Integer))
            m_PurchaseOrderID = value
            ' Assigning Nothing never sets the flag back to False, so it stays True once either ID
            ' has held a value.
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private m_PurchaseOrderID As Nullable(Of Integer) = Nothing

    Public Property PurchaseOrderLineID As Nullable(Of Integer)
        Get
            Return m_PurchaseOrderLineID
        End Get
        Set(value As Nullable(Of Integer))
            m_PurchaseOrderLineID = value
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private m_PurchaseOrderLineID As Nullable(Of Integer) = Nothing

End Class

Module SCREENDATA

    ''' <summary>
    ''' This item is required, because IsValid returns False when it is Nothing, while the two combo
    ''' box items are optional.
    ''' </summary>
    Public Property CacheItem As CacheItem = Nothing
    Public Property ProductIDComboBox_CACHEITEM As CacheItem = Nothing
    Public Property SupplierQuoteIDComboBox_CACHEITEM As CacheItem = Nothing

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' An item whose expiry equals the current time counts as expired. Clearing it makes later
        ' calls fail at the Nothing check.
        If ((Not RENNONOR.DataLayer.PurchaseOrderLine.CacheExists(CacheItem.CacheItemID))) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Checking stops at the first stale item, so a later combo item is neither checked nor
        ' cleared in that call.
        If ProductIDComboBox_CACHEITEM IsNot Nothing Then
            If ((Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID))) OrElse ProductIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ProductIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If SupplierQuoteIDComboBox_CACHEITEM IsNot Nothing Then
            If ((Not RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheExists(SupplierQuoteIDComboBox_CACHEITEM.CacheItemID))) OrElse SupplierQuoteIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                SupplierQuoteIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If


        ' Reached only when the main item and every non-Nothing combo item exist and are
        ' unexpired.
        Return True

    End Function

End Module

End Namespace
