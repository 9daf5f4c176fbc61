' Carries optional values handed to the list screen when it is spawned. Giving ProductID or
' PurchaseOrderNo a value raises both flags, and the setters never lower them, so assigning
' Nothing later leaves both flags True.
Namespace PurchaseOrderLine_Analysis.List
Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    Public Property ProductID As Integer?

        Get
            Return Me._ProductID
        End Get
        Set(value As Integer?)
            Me._ProductID = value
            ' Example: setting ProductID = 5 stores 5 and sets both flags to True. Setting Nothing
            ' afterwards stores Nothing, but the flags keep their earlier values.
            If value.HasValue Then Me.HasSpawnCallValue = True
            If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
        End Set

    End Property
    Dim _ProductID As Integer?

    Public Property PurchaseOrderNo As Integer?

        Get
            Return Me._PurchaseOrderNo
        End Get
        Set(value As Integer?)
            Me._PurchaseOrderNo = value
            If value.HasValue Then Me.HasSpawnCallValue = True
            If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
        End Set

    End Property
    Dim _PurchaseOrderNo As Integer?


End Class
End Namespace
