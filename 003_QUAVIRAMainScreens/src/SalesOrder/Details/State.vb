' Holds a fixed snapshot of yes/no conditions about a sales order's details, built once through a
' single constructor and then only read. Each flag is a read-only Boolean set from the matching
' constructor argument. Nothing inside the structure computes, combines or checks the flags, so
' the code that builds the snapshot decides every value, including the negated and combined ones.
' Because it is a Structure, each assignment or by-value pass copies all the flags, and no copy
' can change afterwards.
Namespace SalesOrder.Details

    ''' <summary>
    ''' Being a Structure, it also has an implicit parameterless constructor. New State(), or an
    ''' uninitialised variable of this type, has every flag False, so each pair of opposites (for
    ''' example HasLineItem and HasNoLineItem) is then both False.
    ''' </summary>
    Public Structure State

        ''' <summary>
        ''' The properties are auto-implemented and ReadOnly, so their backing fields can be
        ''' assigned only inside the constructor; other code can read them but never set them.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property AnonymousUnPaid As Boolean
        Public ReadOnly Property ClientID_Anonymous As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasGiftVoucher As Boolean
        Public ReadOnly Property HasLineItem As Boolean
        ''' <summary>
        ''' Flags named HasNo... or IsNot... are separate stored values, not negations of their
        ''' positive counterparts. HasNoGiftVoucher is not derived from HasGiftVoucher, so the
        ''' caller must pass matching values for both.
        ''' </summary>
        Public ReadOnly Property HasNoClientID As Boolean
        Public ReadOnly Property HasNoClientInvoiceSummaryID As Boolean
        Public ReadOnly Property HasNoDeliveryAddressID As Boolean
        Public ReadOnly Property HasNoDeliveryContactID As Boolean
        Public ReadOnly Property HasNoDispatchNote As Boolean
        Public ReadOnly Property HasNoGiftVoucher As Boolean
        Public ReadOnly Property HasNoInvoiceAddressID As Boolean
        Public ReadOnly Property HasNoLineItem As Boolean
        ''' <summary>
        ''' Combined conditions such as this one are stored as supplied rather than recomputed from
        ''' HasNoLineItem or any other flag, so they keep whatever value the builder passed.
        ''' </summary>
        Public ReadOnly Property HasNoLineItemAndNoDeliveryPrice As Boolean
        Public ReadOnly Property HasNonGiftVoucher As Boolean
        Public ReadOnly Property HasNoOrderContactID As Boolean
        Public ReadOnly Property HasNoRelatedBondedPickList As Boolean
        Public ReadOnly Property HasNoWooCommerceErrorMessage As Boolean
        Public ReadOnly Property HasNoWooCommerceID As Boolean
        Public ReadOnly Property HasStockReturnCreditLineItem As Boolean
        Public ReadOnly Property HasWooCommerceID As Boolean
        Public ReadOnly Property IsAllDispatched As Boolean
        Public ReadOnly Property IsCancelled As Boolean
        Public ReadOnly Property IsConfirmed As Boolean
        Public ReadOnly Property IsDispatched As Boolean
        Public ReadOnly Property IsDispatchTilburyDutyPaid As Boolean
        Public ReadOnly Property IsDutyOnly As Boolean
        Public ReadOnly Property IsDutyOnlyAndConfirmed As Boolean
        Public ReadOnly Property IsDutyOnlyOrBrokingDutyPaid As Boolean
        Public ReadOnly Property IsDutyPaidDispatchFromBond As Boolean
        Public ReadOnly Property IsIncomplete As Boolean
        Public ReadOnly Property IsNotConfirmedDutyOnly As Boolean
        Public ReadOnly Property IsNotDispatchTilburyDutyPaidAndNotDutyPaidDispatchFromBond As Boolean
        Public ReadOnly Property IsNotTilburyDispatch As Boolean
        ''' <summary>
        ''' Flags with suffixes such as _NotOpen, _NotRetail and _Anonymous are likewise plain
        ''' stored Booleans. The IDs they refer to are not held in this structure.
        ''' </summary>
        Public ReadOnly Property OrderStatusID_NotOpen As Boolean
        Public ReadOnly Property ParentClientTypeID_NotRetail As Boolean
        Public ReadOnly Property SellingClientID_Anonymous As Boolean
        Public ReadOnly Property StockTypeID_Broking As Boolean
        Public ReadOnly Property StockTypeID_NotBroking As Boolean
        Public ReadOnly Property StockTypeID_NotDutyPaid As Boolean
        Public ReadOnly Property ZeroClientBalance As Boolean

        ''' <summary>
        ''' Takes all 42 flags positionally, in the same order in which the properties are declared.
        ''' Every parameter is Boolean, so swapping two arguments still compiles and silently sets
        ''' the wrong flags. Calling with named arguments (Add:=True, Edit:=False, ...) ties each
        ''' value to its property by name.
        ''' </summary>
        Public Sub New(Add As Boolean,
                       AnonymousUnPaid As Boolean,
                       ClientID_Anonymous As Boolean,
                       Edit As Boolean,
                       HasGiftVoucher As Boolean,
                       HasLineItem As Boolean,
                       HasNoClientID As Boolean,
                       HasNoClientInvoiceSummaryID As Boolean,
                       HasNoDeliveryAddressID As Boolean,
                       HasNoDeliveryContactID As Boolean,
                       HasNoDispatchNote As Boolean,
                       HasNoGiftVoucher As Boolean,
                       HasNoInvoiceAddressID As Boolean,
                       HasNoLineItem As Boolean,
                       HasNoLineItemAndNoDeliveryPrice As Boolean,
                       HasNonGiftVoucher As Boolean,
                       HasNoOrderContactID As Boolean,
                       HasNoRelatedBondedPickList As Boolean,
                       HasNoWooCommerceErrorMessage As Boolean,
                       HasNoWooCommerceID As Boolean,
                       HasStockReturnCreditLineItem As Boolean,
                       HasWooCommerceID As Boolean,
                       IsAllDispatched As Boolean,
                       IsCancelled As Boolean,
                       IsConfirmed As Boolean,
                       IsDispatched As Boolean,
                       IsDispatchTilburyDutyPaid As Boolean,
                       IsDutyOnly As Boolean,
                       IsDutyOnlyAndConfirmed As Boolean,
                       IsDutyOnlyOrBrokingDutyPaid As Boolean,
                       IsDutyPaidDispatchFromBond As Boolean,
                       IsIncomplete As Boolean,
                       IsNotConfirmedDutyOnly As Boolean,
                       IsNotDispatchTilburyDutyPaidAndNotDutyPaidDispatchFromBond As Boolean,
                       IsNotTilburyDispatch As Boolean,
                       OrderStatusID_NotOpen As Boolean,
                       ParentClientTypeID_NotRetail As Boolean,
                       SellingClientID_Anonymous As Boolean,
                       StockTypeID_Broking As Boolean,
                       StockTypeID_NotBroking As Boolean,
                       StockTypeID_NotDutyPaid As Boolean,
                       ZeroClientBalance As Boolean)
            ' Me. is required because each parameter has the same name as its property. A bare Add
            ' = Add would assign the parameter to itself and leave the property at its default of
            ' False.
            Me.Add = Add
            Me.AnonymousUnPaid = AnonymousUnPaid
            Me.ClientID_Anonymous = ClientID_Anonymous
            Me.Edit = Edit
            Me.HasGiftVoucher = HasGiftVoucher
            Me.HasLineItem = HasLineItem
            Me.HasNoClientID = HasNoClientID
            Me.HasNoClientInvoiceSummaryID = HasNoClientInvoiceSummaryID
            Me.HasNoDeliveryAddressID = HasNoDeliveryAddressID
            Me.HasNoDeliveryContactID = HasNoDeliveryContactID
            Me.HasNoDispatchNote = HasNoDispatchNote
            Me.HasNoGiftVoucher = HasNoGiftVoucher
            Me.HasNoInvoiceAddressID = HasNoInvoiceAddressID
            Me.HasNoLineItem = HasNoLineItem
            Me.HasNoLineItemAndNoDeliveryPrice = HasNoLineItemAndNoDeliveryPrice
            Me.HasNonGiftVoucher = HasNonGiftVoucher
            Me.HasNoOrderContactID = HasNoOrderContactID
            Me.HasNoRelatedBondedPickList = HasNoRelatedBondedPickList
            Me.HasNoWooCommerceErrorMessage = HasNoWooCommerceErrorMessage
            Me.HasNoWooCommerceID = HasNoWooCommerceID
            Me.HasStockReturnCreditLineItem = HasStockReturnCreditLineItem
            Me.HasWooCommerceID = HasWooCommerceID
            Me.IsAllDispatched = IsAllDispatched
            Me.IsCancelled = IsCancelled
            Me.IsConfirmed = IsConfirmed
            Me.IsDispatched = IsDispatched
            Me.IsDispatchTilburyDutyPaid = IsDispatchTilburyDutyPaid
            Me.IsDutyOnly = IsDutyOnly
            Me.IsDutyOnlyAndConfirmed = IsDutyOnlyAndConfirmed
            Me.IsDutyOnlyOrBrokingDutyPaid = IsDutyOnlyOrBrokingDutyPaid
            Me.IsDutyPaidDispatchFromBond = IsDutyPaidDispatchFromBond
            Me.IsIncomplete = IsIncomplete
            Me.IsNotConfirmedDutyOnly = IsNotConfirmedDutyOnly
            Me.IsNotDispatchTilburyDutyPaidAndNotDutyPaidDispatchFromBond = IsNotDispatchTilburyDutyPaidAndNotDutyPaidDispatchFromBond
            Me.IsNotTilburyDispatch = IsNotTilburyDispatch
            Me.OrderStatusID_NotOpen = OrderStatusID_NotOpen
            Me.ParentClientTypeID_NotRetail = ParentClientTypeID_NotRetail
            Me.SellingClientID_Anonymous = SellingClientID_Anonymous
            Me.StockTypeID_Broking = StockTypeID_Broking
            Me.StockTypeID_NotBroking = StockTypeID_NotBroking
            Me.StockTypeID_NotDutyPaid = StockTypeID_NotDutyPaid
            ' All 42 properties are assigned here. A property added to the structure needs both a
            ' new parameter and a matching assignment; without the assignment it would stay False
            ' in every instance.
            Me.ZeroClientBalance = ZeroClientBalance
        End Sub

    End Structure

End Namespace
