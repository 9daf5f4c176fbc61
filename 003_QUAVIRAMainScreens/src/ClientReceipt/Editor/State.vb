' Holds a fixed snapshot of seven flags covering the editor's mode, whether keys are present and
' the payment method kind. The values can be set only through the constructor.
Namespace ClientReceipt.Editor
#Region "State"

Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasClientID As Boolean
  Public ReadOnly Property HasClientReceiptID As Boolean
  Public ReadOnly Property NotCash As Boolean
  Public ReadOnly Property NotGiftVoucher As Boolean
  Public ReadOnly Property PaymentMethodID_Cash As Boolean

  Public Sub New(
        Add As Boolean,
        Edit As Boolean,
        HasClientID As Boolean,
        HasClientReceiptID As Boolean,
        NotCash As Boolean,
        NotGiftVoucher As Boolean,
        PaymentMethodID_Cash As Boolean)

    ' The parameters share the properties' names, so the values are written through the implicit
    ' underscore-prefixed backing fields.
    _Add = Add
    _Edit = Edit
    _HasClientID = HasClientID
    _HasClientReceiptID = HasClientReceiptID
    _NotCash = NotCash
    _NotGiftVoucher = NotGiftVoucher
    _PaymentMethodID_Cash = PaymentMethodID_Cash


  End Sub
End Structure

#End Region
End Namespace
