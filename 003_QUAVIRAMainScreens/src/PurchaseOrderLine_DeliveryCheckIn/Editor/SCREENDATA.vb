' Keeps the screen's cached data handles in a shared module, with a check that clears any handle
' whose cache entry is gone or expired, plus a spawn-parameter class whose PurchaseOrderLineID
' setter records that a spawn value was supplied.
Imports QUAVIRA.Main.Screens.PurchaseOrderLine_BestGuide_Common.List
Imports QUAVIRA.Main.Screens.PurchaseOrderLine_DeliveryCheckIn.Editor
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrderLine_DeliveryCheckIn.Editor
''' <summary>
''' The data object types that are meaningful to your screen
''' </summary>
Module SCREENDATA

    ' ***** PUT OBJECTS HERE THAT HOLD SEED VERSIONS OF DATA

#Region "Core Classes. Put here the major object for screen"

    Public Property CacheItem As Framework.CacheItem
    Public Property DeliveryStockLocationIDComboBox_CACHEITEM As Framework.CacheItem

    ''' <summary>
    ''' Check to see if the data for this screen is valid
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' A missing cache entry or an expiry at or before now clears CacheItem, so the next check
        ' returns False at once.
        If RENNONOR.DataLayer.PurchaseOrderLine.CacheExists(CacheItem.CacheItemID) = False _
           Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        ' The combo-box cache is optional: if it is Nothing the data stays valid, but if it is
        ' present and stale it is cleared and the check fails.
        If Not DeliveryStockLocationIDComboBox_CACHEITEM Is Nothing Then
            If RENNONOR.DataLayer.StockLocation.CacheExists(DeliveryStockLocationIDComboBox_CACHEITEM.CacheItemID) = False _
            Or DeliveryStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                DeliveryStockLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

#End Region

End Module

Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Private _PurchaseOrderLineID As Integer?
    Public Property PurchaseOrderLineID As Integer?
        Get
            Return _PurchaseOrderLineID
        End Get
        Set(value As Integer?)
            _PurchaseOrderLineID = value
            ' Assigning Nothing never resets the flag, so HasSpawnCallValue stays True once any
            ' value has been set.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property


    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
