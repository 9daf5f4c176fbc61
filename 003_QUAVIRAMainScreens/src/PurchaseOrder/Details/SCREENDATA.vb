' Holds the cached data handles and grid column references for the purchase order details screen.
' The structures inside Fields expose Shared GridColumn properties for the delivery, credit line
' and supplier invoice reconciliation grids, so code can reach a column by name. Each module keeps
' one CacheItem, either for the screen or for one of its grids. Its IsValid confirms that the
' handle is set, that the matching RENNONOR.DataLayer cache still knows it, and that it has not
' reached its expiry. A failed check clears the handle, so a caller should treat False as a cue to
' fetch the data again and store a new CacheItem.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports RENNONOR = QUAVIRA.Common.Helpers.RENNONOR
Imports CacheDataLayer = QUAVIRA.Common.DAL.CacheDataLayer
Imports Utils = QUAVIRA.Common.Helpers.RENNONOR.Utils

Namespace PurchaseOrder.Details

Partial Public Class Fields : Implements CloudStreet.WinForms.Interfaces.IFields
  Friend Partial Structure PurchaseOrderLine_DeliveryGrid_Columns

    ''' <summary>
    ''' These properties are Shared, so one column reference per name serves every instance of the
    ''' form. Each stays Nothing until something assigns it.
    ''' </summary>
    Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property DeliveryStatusID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PurchaseOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PurchaseOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PurchaseOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProductCode As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property DeliveryQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property FaultyQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property RejectQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property NonDeliveryQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ReturnQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property OutstandingQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property DeliveryStatusName As CloudStreet.WinForms.Controls.Grids.GridColumn

  End Structure

  Friend Partial Structure PurchaseOrderCreditLineGrid_Columns

    ''' <summary>
    ''' Unlike the delivery grid set, this set also has COLUMN_ISVALID and COLUMN_HASCHANGED, so the
    ''' credit line grid carries validity and change-state columns as well as the deletion and error
    ''' ones.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PurchaseOrderCreditLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PurchaseOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property CreditTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PurchaseOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property OrderLineSummary As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property CreditItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property CurrencyCode As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property CreditLinePrice As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property ShortNotes As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property EditPurchaseOrderCreditLineButton As CloudStreet.WinForms.Controls.Grids.GridColumn

  End Structure

  Friend Partial Structure SupplierInvoiceReconciliationGrid_Columns

    ''' <summary>
    ''' This set has the same six COLUMN_ state entries as the credit line grid, placed ahead of the
    ''' invoice fields.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property InvoiceID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property PurchaseOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property InvoiceDate As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property InvoiceNo As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property CurrencyCode As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property TotalExcVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property TotalVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property TotalIncVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
    Public Shared Property AllocatedAmt As CloudStreet.WinForms.Controls.Grids.GridColumn

  End Structure

End Class

''' <summary>
''' A VB module's members are Shared, so this CacheItem is a single value for the whole process, not
''' one per open screen.
''' </summary>
Module SCREENDATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Function IsValid() As Boolean

    ' A handle that was never set, or that an earlier failed check cleared, is rejected here
    ' without asking the data layer.
    If CacheItem Is Nothing Then
      Return False
    Else
      ' Or, unlike OrElse, evaluates both sides, so CacheExists is queried even when the item has
      ' already expired, and either failure makes the handle invalid. The test uses <=, so an item
      ' that expires at 10:00:00 and is checked at exactly 10:00:00 counts as expired.
      If Not RENNONOR.DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        ' Clearing the handle makes later calls stop at the Nothing test and return False until a
        ' caller assigns a fresh CacheItem.
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function

End Module


''' <summary>
''' This is the same validity pattern, applied to the purchase order line grid's handle.
''' </summary>
Module PurchaseOrderLineGrid_DATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    Else
      ' Existence is checked against the PurchaseOrderLine_List cache, so an ID from another data
      ' layer cache would fail here even if it has not expired.
      If Not RENNONOR.DataLayer.PurchaseOrderLine_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function

End Module

''' <summary>
''' This module guards the delivery order line grid's handle in the same way, with its own
''' independent Shared CacheItem.
''' </summary>
Module DeliveryOrderLineGrid_DATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    Else
      ' Validity depends on the DeliveryOrderLine_List cache. Expiry is compared with the local
      ' DateTime.Now, so the stored ExpiryDateTime must be in local time for the check to behave
      ' as intended.
      If Not RENNONOR.DataLayer.DeliveryOrderLine_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function

End Module

''' <summary>
''' This module holds the handle for the grid described by the
''' PurchaseOrderLine_DeliveryGrid_Columns structure above.
''' </summary>
Module PurchaseOrderLine_DeliveryGrid_DATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    Else
      ' The handle is checked against the PurchaseOrderLine_DeliveryList cache. A False result
      ' here leaves the other modules' handles untouched.
      If Not RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function

End Module

''' <summary>
''' This module guards the credit line grid's handle, whose columns come from
''' PurchaseOrderCreditLineGrid_Columns.
''' </summary>
Module PurchaseOrderCreditLineGrid_DATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    Else
      ' Existence is checked against the PurchaseOrderCreditLine cache, so the handle must have
      ' come from that data layer class.
      If Not RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function

End Module

''' <summary>
''' This module guards the supplier invoice reconciliation grid's handle, whose columns come from
''' SupplierInvoiceReconciliationGrid_Columns.
''' </summary>
Module SupplierInvoiceReconciliationGrid_DATA

  Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

  Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    Else
      ' The SupplierInvoiceReconciliation cache decides existence. As in the other modules, a
      ' handle whose expiry equals the current moment is discarded and cleared.
      If Not RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function

End Module

End Namespace
