' Bundles twelve Boolean flags about the editor's mode and the current line into one immutable
' value. Each flag is set once through the constructor and then only read, and a Structure is
' copied by value.
Namespace SalesOrderCreditLine.Editor
  Public Structure State

    ''' <summary>
    ''' All twelve arguments are Boolean and positional, so swapping two still compiles; keep calls
    ''' in this parameter order.
    ''' </summary>
    Public Sub New(Add As Boolean, CreditTypeID_IsDelivery As Boolean, CreditTypeID_IsNotNotStockRelated As Boolean, CreditTypeID_IsNotStockRelated As Boolean, CreditTypeID_IsPriceCorrection As Boolean, Edit As Boolean, HasNoCreditTypeID As Boolean, HasNoSalesOrderLineID As Boolean, IsCancelled As Boolean, IsConfirmed As Boolean, IsRelatedOrderLineReq As Boolean, StockTypeID_NotBonded As Boolean)
      Me.Add = Add
      Me.CreditTypeID_IsDelivery = CreditTypeID_IsDelivery
      Me.CreditTypeID_IsNotNotStockRelated = CreditTypeID_IsNotNotStockRelated
      Me.CreditTypeID_IsNotStockRelated = CreditTypeID_IsNotStockRelated
      Me.CreditTypeID_IsPriceCorrection = CreditTypeID_IsPriceCorrection
      Me.Edit = Edit
      Me.HasNoCreditTypeID = HasNoCreditTypeID
      Me.HasNoSalesOrderLineID = HasNoSalesOrderLineID
      Me.IsCancelled = IsCancelled
      Me.IsConfirmed = IsConfirmed
      Me.IsRelatedOrderLineReq = IsRelatedOrderLineReq
      Me.StockTypeID_NotBonded = StockTypeID_NotBonded
    End Sub

    ''' <summary>
    ''' A default State has every flag False, and Add and Edit are independent.
    ''' </summary>
    ReadOnly Property Add As Boolean
    ReadOnly Property CreditTypeID_IsDelivery As Boolean
    ReadOnly Property CreditTypeID_IsNotNotStockRelated As Boolean
    ''' <summary>
    ''' Held separately from the similarly named flag above; neither is derived from the other here.
    ''' </summary>
    ReadOnly Property CreditTypeID_IsNotStockRelated As Boolean
    ReadOnly Property CreditTypeID_IsPriceCorrection As Boolean
    ReadOnly Property Edit As Boolean
    ReadOnly Property HasNoCreditTypeID As Boolean
    ReadOnly Property HasNoSalesOrderLineID As Boolean
    ReadOnly Property IsCancelled As Boolean
    ReadOnly Property IsConfirmed As Boolean
    ReadOnly Property IsRelatedOrderLineReq As Boolean
    ReadOnly Property StockTypeID_NotBonded As Boolean

  End Structure
End Namespace
