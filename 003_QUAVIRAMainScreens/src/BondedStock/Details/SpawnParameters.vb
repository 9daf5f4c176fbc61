Imports CloudStreet.WinForms.Interfaces

Namespace BondedStock.Details
  ''' <summary>
  ''' Carries the PurchaseOrderLineID a caller passes when opening the bonded stock details screen;
  ''' setting a non-null ID turns HasSpawnCallValue on, and later setting Nothing does not turn it
  ''' off.
  ''' </summary>
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _PurchaseOrderLineID As Integer? = Nothing
    Public Property PurchaseOrderLineID As Integer?
      Get
        Return _PurchaseOrderLineID
      End Get
      Set(value As Integer?)
        _PurchaseOrderLineID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property


  End Class
End Namespace
