' Holds references to the purchase order details screen's tabs, buttons, labels, input boxes,
' grids and report, plus the loaded record's IDs and status flags, all as auto-implemented
' properties with no logic of their own. Other code assigns and reads these properties, and
' because the class is Partial, other declarations of Fields merge into this same type. Every
' property starts as Nothing until assigned, so reading a control's members before it is set
' throws a NullReferenceException.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports QUAVIRA.Common.Reports.PurchaseOrder.Custom
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Main.BusinessLogic


Namespace PurchaseOrder.Details
Partial Public Class Fields
    Implements Interfaces.IFields

    ''' <summary>
    ''' ReadOnly means the reference can only be assigned where it is declared or in a constructor
    ''' of Fields; after that it cannot be replaced, though the object it refers to can still
    ''' change.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    #Region "Screen Header"

    #Region "IFields Interface"

    ''' <summary>
    ''' These three labels are the IFields members, so code that only holds the interface can still
    ''' reach the header title, subtitle and user info labels. Renaming a property here must keep
    ''' its Implements clause matched to the interface.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements Interfaces.IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Unlike the header labels, this is not part of IFields, so it is only reachable through the
    ''' Fields type itself.
    ''' </summary>
    Public Property AppScreenID As Integer?

    #End Region

    #End Region

    #Region "Main Fields (mapped to a class property)"

    ''' <summary>
    ''' Tabs is the strip, and each Tab property below refers to one page; nothing in this class
    ''' ties a Tab to the strip or to the grid with the matching name.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property MainTab As Tab
    Public Property PurchaseOrderLineTab As Tab
    Public Property DeliveryOrderLineTab As Tab
    Public Property PurchaseOrderLine_DeliveryTab As Tab
    Public Property PurchaseOrderCreditLineTab As Tab
    Public Property SupplierInvoiceReconciliationTab As Tab

    Public Property PurchaseOrderReportTab As Tab

    ''' <summary>
    ''' The save and cancel pairs are split by tab name, one pair for the main tab and one for the
    ''' purchase order line tab.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    Public Property PurchaseOrderLineSaveButton As Button
    Public Property PurchaseOrderLineCancelButton As Button

    Public Property PurchaseOrderReport_TabReport As Report

    Public Property AddPurchaseOrderButton As Button
    Public Property CancelPurchaseOrderButton As Button
    Public Property PendingPurchaseOrderButton As Button
    Public Property EditPurchaseOrder_ProcessButton As Button
    Public Property EditPurchaseOrder_DeliveryCheckInButton As Button
    Public Property Main_EditSalesOrderButton As Button
    Public Property Main_EditPurchaseOrderButton As Button
    Public Property Main_EditBondedPickListButton As Button

    ''' <summary>
    ''' Each add button's prefix names the tab whose lines it adds, following the same Tab_Control
    ''' naming as the grids and filter below.
    ''' </summary>
    Public Property PurchaseOrderLine_AddPurchaseOrderLineButton As Button
    Public Property DeliveryOrderLine_AddDeliveryOrderLineButton As Button
    Public Property PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton As Button

    ''' <summary>
    ''' The filter combo and its caption label are kept as a pair, matching the X and X_Label
    ''' pattern used for the record fields.
    ''' </summary>
    Public Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox As ComboBox
    Public Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label As Label

    ''' <summary>
    ''' These scalars are Nullable, so HasValue being False marks a value that was never set, which
    ''' is distinct from 0 or False. IsPending and IsNotPending are separate properties, and nothing
    ''' in this class keeps them opposite to each other.
    ''' </summary>
    Public Property CurrencyID As Integer?
    Public Property DeliveryLocationID As Integer?
    Public Property DutyOnlyPurchaseOrderID As Integer?
    Public Property HasLineItems As Boolean?
    Public Property HasRelatedBondedPickList As Boolean?
    Public Property InBondDelivery As Boolean?
    Public Property IsCancelled As Boolean?
    Public Property IsConfirmed As Boolean?
    Public Property IsDelivered As Boolean?
    Public Property IsNotPending As Boolean?
    Public Property IsPending As Boolean?
    Public Property OrderStatusID As Integer?
    Public Property PurchaseByUID As Integer?
    Public Property PurchaseOrderID As Integer?
    Public Property RelatedPickListID As Integer?
    Public Property RelatedSalesOrderID As Integer?
    Public Property StockTypeID As Integer?
    ''' <summary>
    ''' SubtitleText is a plain String and may be Nothing rather than empty.
    ''' </summary>
    Public Property SubtitleText As String
    Public Property SupplierID As Integer?
    Public Property TrafficLightID As Integer?

    ''' <summary>
    ''' Each input box has a matching _Label property. Money, case, volume and weight totals use
    ''' MaskedNumericTextBox(Of Decimal), while the related order numbers use the Integer form.
    ''' </summary>
    Public Property AdminNoteTextBox_Label As Label
    Public Property AdminNoteTextBox As NonMaskedTextBox
    Public Property ConfirmedDateTimeTextBox_Label As Label
    ''' <summary>
    ''' The DateTime? type argument lets these date boxes hold Nothing when a date such as confirmed
    ''' or last delivery is absent.
    ''' </summary>
    Public Property ConfirmedDateTimeTextBox As MaskedDateTimeTextBox(Of DateTime?)
    Public Property CreditExcVATTextBox_Label As Label
    Public Property CreditExcVATTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property CurrencyCodeTextBox_Label As Label
    Public Property CurrencyCodeTextBox As NonMaskedTextBox
    Public Property DeliveryExcVATTextBox_Label As Label
    Public Property DeliveryExcVATTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property DeliveryLocationNameTextBox_Label As Label
    Public Property DeliveryLocationNameTextBox As NonMaskedTextBox
    Public Property DutyOnlyPurchaseOrderNoTextBox_Label As Label
    Public Property DutyOnlyPurchaseOrderNoTextBox As MaskedNumericTextBox(Of Integer)
    Public Property ExchangeRateTextBox_Label As Label
    Public Property ExchangeRateTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property GoodsExcVATTextBox_Label As Label
    Public Property GoodsExcVATTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property LastDeliveryDateTimeTextBox_Label As Label
    Public Property LastDeliveryDateTimeTextBox As MaskedDateTimeTextBox(Of DateTime?)
    Public Property OrderDateTimeTextBox_Label As Label
    Public Property OrderDateTimeTextBox As MaskedDateTimeTextBox(Of DateTime?)
    Public Property OrderStatusNameTextBox_Label As Label
    Public Property OrderStatusNameTextBox As NonMaskedTextBox
    Public Property PurchaseByUserInitialsTextBox_Label As Label
    Public Property PurchaseByUserInitialsTextBox As NonMaskedTextBox
    Public Property PurchaseOrderNoTextTextBox_Label As Label
    Public Property PurchaseOrderNoTextTextBox As NonMaskedTextBox
    Public Property RedsExcVATTextBox_Label As Label
    Public Property RedsExcVATTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property RelatedBondedPickListRefTextBox_Label As Label
    Public Property RelatedBondedPickListRefTextBox As NonMaskedTextBox
    Public Property RelatedSalesOrderNoTextBox_Label As Label
    Public Property RelatedSalesOrderNoTextBox As MaskedNumericTextBox(Of Integer)
    Public Property ScheduledDeliveryDateDatePicker_Label As Label
    ''' <summary>
    ''' Scheduled delivery date is the only field held as a DatePicker; every other date here is a
    ''' masked text box.
    ''' </summary>
    Public Property ScheduledDeliveryDateDatePicker As DatePicker
    Public Property StockTypeNameTextBox_Label As Label
    Public Property StockTypeNameTextBox As NonMaskedTextBox
    Public Property SupplierNameTextBox_Label As Label
    Public Property SupplierNameTextBox As NonMaskedTextBox
    Public Property SupplierNoteTextBox_Label As Label
    Public Property SupplierNoteTextBox As NonMaskedTextBox
    Public Property TotalCaseEquivalentsTextBox_Label As Label
    Public Property TotalCaseEquivalentsTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TotalCasesTextBox_Label As Label
    Public Property TotalCasesTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TotalExcVATTextBox_Label As Label
    Public Property TotalExcVATTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TotalIncCreditExcVATTextBox_Label As Label
    Public Property TotalIncCreditExcVATTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TotalVolumeTextBox_Label As Label
    Public Property TotalVolumeTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TotalWeightTextBox_Label As Label
    Public Property TotalWeightTextBox As MaskedNumericTextBox(Of Decimal)

    ''' <summary>
    ''' The five grids' names match the line, delivery, credit and reconciliation tabs; any link
    ''' between a grid and its tab is made outside this class.
    ''' </summary>
    Public Property PurchaseOrderLineGrid As Grid

    Public Property DeliveryOrderLineGrid As Grid
    Public Property PurchaseOrderLine_DeliveryGrid As Grid
    Public Property PurchaseOrderCreditLineGrid As Grid
    Public Property SupplierInvoiceReconciliationGrid As Grid


    #End Region

End Class
End Namespace
