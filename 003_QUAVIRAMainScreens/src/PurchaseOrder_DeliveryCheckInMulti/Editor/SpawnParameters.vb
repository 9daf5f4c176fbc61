' Carries the depot, supplier, PO number and delivery date range a screen is opened with, which
' DataBinder copies into the fields on a first refresh with no purchase order. Each setter stores
' its value and sets HasSpawnCallValue when the value is not Nothing. Assigning Nothing never
' clears the flag, so it stays True once any value was supplied.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Interfaces

Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

  ''' <summary>
  ''' Browsable(False) hides both flags from designer property grids, leaving only the five values
  ''' visible there.
  ''' </summary>
  <Browsable(False)> Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  <Browsable(False)> Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
  Private _DeliveryFromDate As Date? = Nothing
  Public Property DeliveryFromDate As Date?
        Get
            Return _DeliveryFromDate
        End Get
    Set (value As Date?)
            _DeliveryFromDate = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _DeliveryLocationID As Integer? = Nothing
  Public Property DeliveryLocationID As Integer?
        Get
            Return _DeliveryLocationID
        End Get
    Set (value As Integer?)
            _DeliveryLocationID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _DeliveryToDate As Date? = Nothing
  Public Property DeliveryToDate As Date?
        Get
            Return _DeliveryToDate
        End Get
    Set (value As Date?)
            _DeliveryToDate = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _PurchaseOrderNo As Integer? = Nothing
  Public Property PurchaseOrderNo As Integer?
        Get
            Return _PurchaseOrderNo
        End Get
    Set (value As Integer?)
            _PurchaseOrderNo = value
            ' Example: PurchaseOrderNo = 1234 sets the flag; a later PurchaseOrderNo = Nothing
            ' clears the value, but the flag stays True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Private _SupplierID As Integer? = Nothing
  Public Property SupplierID As Integer?
        Get
            Return _SupplierID
        End Get
        Set(value As Integer?)
            _SupplierID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
End Class
End Namespace
