' Holds a read-only snapshot of six Boolean flags for the details screen: whether it is adding or
' editing, and which delivery cost types the current selection is not. A default State has all six
' flags False.
Namespace DeliveryMethod.Details
    Public Structure State
        ''' <summary>
        ''' The arguments are positional and the four IsNot flags differ only by name, so callers
        ''' must pass them in this exact order; the constructor does not check Add and Edit against
        ''' each other.
        ''' </summary>
        Sub New(Add As Boolean, DeliveryCostTypeID_IsNotBandCost As Boolean, DeliveryCostTypeID_IsNotBatchCost As Boolean, DeliveryCostTypeID_IsNotFlatCost As Boolean, DeliveryCostTypeID_IsNotItemCost As Boolean, Edit As Boolean)
            Me.Add = Add
            Me.DeliveryCostTypeID_IsNotBandCost = DeliveryCostTypeID_IsNotBandCost
            Me.DeliveryCostTypeID_IsNotBatchCost = DeliveryCostTypeID_IsNotBatchCost
            Me.DeliveryCostTypeID_IsNotFlatCost = DeliveryCostTypeID_IsNotFlatCost
            Me.DeliveryCostTypeID_IsNotItemCost = DeliveryCostTypeID_IsNotItemCost
            Me.Edit = Edit
        End Sub

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property DeliveryCostTypeID_IsNotBandCost As Boolean
        Public ReadOnly Property DeliveryCostTypeID_IsNotBatchCost As Boolean
        Public ReadOnly Property DeliveryCostTypeID_IsNotFlatCost As Boolean
        Public ReadOnly Property DeliveryCostTypeID_IsNotItemCost As Boolean
        Public ReadOnly Property Edit As Boolean
    End Structure
End Namespace
