' Carries the purchase order that the editor is opened with, and flags that a spawn value was
' supplied.
Namespace PurchaseOrder_DeliveryCheckIn.Editor
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    Private _PurchaseOrderID As Integer? = Nothing
    Public Property PurchaseOrderID As Integer?
        Get
            Return _PurchaseOrderID
        End Get
        Set(ByVal value As Integer?)
            _PurchaseOrderID = value
            ' Setting a value turns HasSpawnCallValue on, but a later Nothing leaves it True; this
            ' class never changes HasVisibleFilterSpawnCallValue.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
