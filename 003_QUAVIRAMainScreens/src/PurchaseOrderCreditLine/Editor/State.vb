' Holds an unchangeable snapshot of six flags describing the editor's current mode and record
' condition. The values can only be set through the constructor.
Namespace PurchaseOrderCreditLine.Editor

    Public Structure State

        ''' <summary>
        ''' Each read-only auto-property is assigned once, in the constructor; a default State
        ''' leaves all six False.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property CreditTypeID_IsStockRelated As Boolean
        Public ReadOnly Property CreditTypeID_NotStockRelated As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasPurchaseOrderCreditLineID As Boolean
        Public ReadOnly Property IsNotPendingAndIsNotConfirmed As Boolean

        ''' <summary>
        ''' The two credit-type flags are stored separately, and nothing here ties one to the other.
        ''' </summary>
        Public Sub New(Add As Boolean, CreditTypeID_IsStockRelated As Boolean, CreditTypeID_NotStockRelated As Boolean, Edit As Boolean, HasPurchaseOrderCreditLineID As Boolean, IsNotPendingAndIsNotConfirmed As Boolean)

            Me.Add = Add
            Me.CreditTypeID_IsStockRelated = CreditTypeID_IsStockRelated
            Me.CreditTypeID_NotStockRelated = CreditTypeID_NotStockRelated
            Me.Edit = Edit
            Me.HasPurchaseOrderCreditLineID = HasPurchaseOrderCreditLineID
            Me.IsNotPendingAndIsNotConfirmed = IsNotPendingAndIsNotConfirmed

        End Sub

    End Structure

End Namespace
