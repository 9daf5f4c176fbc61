' Holds an immutable set of flags describing the line being edited: add or edit mode, whether a
' client price, a list price and a product are present, whether it is confirmed or cancelled, and
' two dispatch conditions. Values are fixed once through the constructor.
Namespace SalesOrderLine_DutyPaid.Editor
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasClientPriceID As Boolean
    Public ReadOnly Property HasNoItemListPrice As Boolean
    Public ReadOnly Property HasNoProductID As Boolean
    Public ReadOnly Property IsConfirmedOrCancelled As Boolean
    Public ReadOnly Property IsNotDispatchTilburyDutyPaid As Boolean
    Public ReadOnly Property IsNotDutyPaidDispatchFromBond As Boolean

    ''' <summary>
    ''' Arguments are positional and all Boolean, so two swapped arguments still compile but set the
    ''' wrong flags. A default New State() leaves every flag False.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasClientPriceID As Boolean, ByVal HasNoItemListPrice As Boolean, ByVal HasNoProductID As Boolean, ByVal IsConfirmedOrCancelled As Boolean, ByVal IsNotDispatchTilburyDutyPaid As Boolean, ByVal IsNotDutyPaidDispatchFromBond As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasClientPriceID = HasClientPriceID
        Me.HasNoItemListPrice = HasNoItemListPrice
        Me.HasNoProductID = HasNoProductID
        Me.IsConfirmedOrCancelled = IsConfirmedOrCancelled
        Me.IsNotDispatchTilburyDutyPaid = IsNotDispatchTilburyDutyPaid
        Me.IsNotDutyPaidDispatchFromBond = IsNotDutyPaidDispatchFromBond
    End Sub
End Structure
End Namespace
