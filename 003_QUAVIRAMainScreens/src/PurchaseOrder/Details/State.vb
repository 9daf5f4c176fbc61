' Holds a snapshot of boolean flags describing the purchase order's mode and status. All flags are
' passed in at once through the constructor and exposed as read-only properties. Being a
' structure, it is copied on assignment, and its default value has every flag False.
Namespace PurchaseOrder.Details

    Public Structure State
        ''' <summary>
        ''' All thirteen parameters are Boolean and positional, so swapping two arguments still
        ''' compiles. Named arguments keep each value on its matching flag.
        ''' </summary>
        Public Sub New(
                Add As Boolean,
                Edit As Boolean,
                HasNoDutyOnlyPurchaseOrderID As Boolean,
                HasNoLineItems As Boolean,
                HasNoRelatedBondedPickList As Boolean,
                HasNoRelatedSalesOrderID As Boolean,
                IsCancelled As Boolean,
                IsConfirmed As Boolean,
                IsDelivered As Boolean,
                IsNotConfirmed As Boolean,
                IsNotPendingAndIsNotConfirmed As Boolean,
                IsPending As Boolean,
                OrderStatusID_Invoiced As Boolean
            )
            ' Assigns the backing fields of the read-only auto properties, which can be set only
            ' inside the constructor.
            _Add = Add
            _Edit = Edit
            _HasNoDutyOnlyPurchaseOrderID = HasNoDutyOnlyPurchaseOrderID
            _HasNoLineItems = HasNoLineItems
            _HasNoRelatedBondedPickList = HasNoRelatedBondedPickList
            _HasNoRelatedSalesOrderID = HasNoRelatedSalesOrderID
            _IsCancelled = IsCancelled
            _IsConfirmed = IsConfirmed
            _IsDelivered = IsDelivered
            ' Opposite pairs such as IsConfirmed and IsNotConfirmed are stored separately, and
            ' nothing here checks that they differ. A caller can therefore pass True for both.
            _IsNotConfirmed = IsNotConfirmed
            _IsNotPendingAndIsNotConfirmed = IsNotPendingAndIsNotConfirmed
            _IsPending = IsPending
            _OrderStatusID_Invoiced = OrderStatusID_Invoiced
        End Sub
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoDutyOnlyPurchaseOrderID As Boolean
        Public ReadOnly Property HasNoLineItems As Boolean
        Public ReadOnly Property HasNoRelatedBondedPickList As Boolean
        Public ReadOnly Property HasNoRelatedSalesOrderID As Boolean
        Public ReadOnly Property IsCancelled As Boolean
        Public ReadOnly Property IsConfirmed As Boolean
        Public ReadOnly Property IsDelivered As Boolean
        Public ReadOnly Property IsNotConfirmed As Boolean
        Public ReadOnly Property IsNotPendingAndIsNotConfirmed As Boolean
        Public ReadOnly Property IsPending As Boolean
        Public ReadOnly Property OrderStatusID_Invoiced As Boolean
    End Structure

End Namespace
