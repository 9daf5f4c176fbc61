' Carries the values a caller hands to this editor when opening it. Setting either ID to a value
' also sets HasSpawnCallValue, while the visible-filter flag changes only when a caller sets it.
Imports CloudStreet.WinForms.Interfaces

Namespace DeliveryOrderLine.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _DeliveryOrderLineID As Integer? = Nothing
        Public Property DeliveryOrderLineID As Integer?
            Set
                _DeliveryOrderLineID = Value
                ' Setting Nothing later leaves the flag True, so it records that an ID was ever
                ' supplied, not that one is set now.
                If Value.HasValue Then Me.HasSpawnCallValue = True
            End Set

            Get
                Return _DeliveryOrderLineID
            End Get
        End Property

        Private _PurchaseOrderID As Integer? = Nothing
        Public Property PurchaseOrderID As Integer?
            Set
                _PurchaseOrderID = Value
                If Value.HasValue Then Me.HasSpawnCallValue = True
            End Set

            Get
                Return _PurchaseOrderID
            End Get
        End Property

    End Class
End Namespace
