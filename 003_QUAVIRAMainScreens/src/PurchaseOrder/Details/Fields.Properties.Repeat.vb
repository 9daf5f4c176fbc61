' Declares the tab strip and tabs, buttons, a report, a filter combo box, nullable record values,
' and the label-and-editor pairs of a purchase order details screen, all as auto-implemented
' properties of one part of the partial Fields class. None of these properties has logic: each is
' a plain get/set slot that starts as Nothing and holds whatever is assigned to it. Other code
' therefore has to create the controls and assign them before anything reads them back through
' these names. The value properties are nullable, so an unloaded state can be told apart from a
' stored zero or False.
Option Strict On
Option Explicit On

Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces

Namespace PurchaseOrder.Details
    Partial Public Class Fields
        Implements IFields

#Region "Fields"
        ' Fields for tabs
        Public Overloads Property Tabs As Layout.Tabs.TabStrip
        ''' <summary>
        ''' Setting a tab property only stores the reference. Nothing in these declarations ties a
        ''' Tab to the Tabs strip, so the strip and its tab slots must be assigned consistently.
        ''' </summary>
        Public Overloads Property MainTab As Layout.Tabs.Tab
        Public Overloads Property PurchaseOrderLineTab As Layout.Tabs.Tab
        Public Overloads Property DeliveryOrderLineTab As Layout.Tabs.Tab
        Public Overloads Property PurchaseOrderLine_DeliveryTab As Layout.Tabs.Tab
        Public Overloads Property PurchaseOrderCreditLineTab As Layout.Tabs.Tab
        Public Overloads Property SupplierInvoiceReconciliationTab As Layout.Tabs.Tab
        Public Overloads Property PurchaseOrderReportTab As Layout.Tabs.Tab

        ' Fields for buttons
        Public Overloads Property MainSaveButton As Controls.Buttons.Button
        ''' <summary>
        ''' Overloads hides any inherited member with the same name and signature rather than
        ''' overriding it. Code that holds a base-type reference reaches the base member, not these
        ''' slots.
        ''' </summary>
        Public Overloads Property MainCancelButton As Controls.Buttons.Button
        Public Overloads Property PurchaseOrderLineSaveButton As Controls.Buttons.Button
        Public Overloads Property PurchaseOrderLineCancelButton As Controls.Buttons.Button
        ''' <summary>
        ''' Unlike its neighbours, this slot holds a report object rather than a button. Like them,
        ''' it stays Nothing until assigned.
        ''' </summary>
        Public Overloads Property PurchaseOrderReport_TabReport As Common.Reports.PurchaseOrder.Custom.Report

        ''' <summary>
        ''' These properties are not declared WithEvents, so Handles clauses cannot bind to them.
        ''' Any click handling has to be attached with AddHandler to the control that each property
        ''' holds.
        ''' </summary>
        Public Overloads Property AddPurchaseOrderButton As Controls.Buttons.Button
        Public Overloads Property CancelPurchaseOrderButton As Controls.Buttons.Button
        Public Overloads Property PendingPurchaseOrderButton As Controls.Buttons.Button
        Public Overloads Property EditPurchaseOrder_ProcessButton As Controls.Buttons.Button
        Public Overloads Property EditPurchaseOrder_DeliveryCheckInButton As Controls.Buttons.Button
        Public Overloads Property Main_EditSalesOrderButton As Controls.Buttons.Button
        Public Overloads Property Main_EditPurchaseOrderButton As Controls.Buttons.Button
        Public Overloads Property Main_EditBondedPickListButton As Controls.Buttons.Button

        ''' <summary>
        ''' Each add button is held only by reference. Assigning a new control replaces the
        ''' reference, but it does not move any handlers that were attached to the earlier control.
        ''' </summary>
        Public Overloads Property PurchaseOrderLine_AddPurchaseOrderLineButton As Controls.Buttons.Button
        Public Overloads Property DeliveryOrderLine_AddDeliveryOrderLineButton As Controls.Buttons.Button
        Public Overloads Property PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton As Controls.Buttons.Button

        ' Fields for combo boxes
        Public Overloads Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Labels follow the pattern of the editor's name plus _Label, and each label is a separate
        ''' property. Replacing one of the pair does not replace the other.
        ''' </summary>
        Public Overloads Property PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox_Label As Controls.Labels.Label

        ' Fields for values
        Public Overloads Property CurrencyID As Integer?
        ''' <summary>
        ''' Nothing here means no value, which is different from 0. For example, a
        ''' DeliveryLocationID of Nothing has HasValue False, while 0 has HasValue True, so callers
        ''' should test HasValue rather than compare with zero.
        ''' </summary>
        Public Overloads Property DeliveryLocationID As Integer?
        Public Overloads Property DutyOnlyPurchaseOrderID As Integer?
        ''' <summary>
        ''' Each Boolean? has three states: True, False and Nothing. An If on the .Value of a
        ''' Nothing flag throws, so an unset flag must be checked or defaulted first.
        ''' </summary>
        Public Overloads Property HasLineItems As Boolean?
        Public Overloads Property HasRelatedBondedPickList As Boolean?
        Public Overloads Property InBondDelivery As Boolean?
        Public Overloads Property IsCancelled As Boolean?
        Public Overloads Property IsConfirmed As Boolean?
        Public Overloads Property IsDelivered As Boolean?
        ''' <summary>
        ''' IsNotPending and IsPending are stored independently, and nothing in these declarations
        ''' keeps them opposite. Each one has to be set on its own.
        ''' </summary>
        Public Overloads Property IsNotPending As Boolean?
        Public Overloads Property IsPending As Boolean?
        Public Overloads Property OrderStatusID As Integer?
        Public Overloads Property PurchaseByUID As Integer?
        Public Overloads Property PurchaseOrderID As Integer?
        Public Overloads Property RelatedPickListID As Integer?
        Public Overloads Property RelatedSalesOrderID As Integer?
        Public Overloads Property StockTypeID As Integer?
        ''' <summary>
        ''' SubtitleText is a String, so it needs no nullable wrapper. It holds Nothing, not an
        ''' empty string, until assigned.
        ''' </summary>
        Public Overloads Property SubtitleText As String
        Public Overloads Property SupplierID As Integer?
        Public Overloads Property TrafficLightID As Integer?

        ' Fields for text boxes and date pickers
        Public Overloads Property AdminNoteTextBox_Label As Controls.Labels.Label
        Public Overloads Property AdminNoteTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property ConfirmedDateTimeTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Date text boxes are typed with Date?, so they can hold an empty date. The numeric boxes
        ''' are typed with plain Decimal or Integer and have no empty state in their type parameter.
        ''' </summary>
        Public Overloads Property ConfirmedDateTimeTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Overloads Property CreditExcVATTextBox_Label As Controls.Labels.Label
        Public Overloads Property CreditExcVATTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Overloads Property CurrencyCodeTextBox_Label As Controls.Labels.Label
        Public Overloads Property CurrencyCodeTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property DeliveryExcVATTextBox_Label As Controls.Labels.Label
        Public Overloads Property DeliveryExcVATTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Overloads Property DeliveryLocationNameTextBox_Label As Controls.Labels.Label
        Public Overloads Property DeliveryLocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property DutyOnlyPurchaseOrderNoTextBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' Order numbers use Integer while money and case totals use Decimal. An integer box cannot
        ''' carry a fractional value.
        ''' </summary>
        Public Overloads Property DutyOnlyPurchaseOrderNoTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Overloads Property ExchangeRateTextBox_Label As Controls.Labels.Label
        Public Overloads Property ExchangeRateTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Overloads Property GoodsExcVATTextBox_Label As Controls.Labels.Label
        Public Overloads Property GoodsExcVATTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Overloads Property LastDeliveryDateTimeTextBox_Label As Controls.Labels.Label
        Public Overloads Property LastDeliveryDateTimeTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Overloads Property OrderDateTimeTextBox_Label As Controls.Labels.Label
        Public Overloads Property OrderDateTimeTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Overloads Property OrderStatusNameTextBox_Label As Controls.Labels.Label
        Public Overloads Property OrderStatusNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property PurchaseByUserInitialsTextBox_Label As Controls.Labels.Label
        Public Overloads Property PurchaseByUserInitialsTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property PurchaseOrderNoTextTextBox_Label As Controls.Labels.Label
        Public Overloads Property PurchaseOrderNoTextTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property RedsExcVATTextBox_Label As Controls.Labels.Label
        Public Overloads Property RedsExcVATTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Overloads Property RelatedBondedPickListRefTextBox_Label As Controls.Labels.Label
        Public Overloads Property RelatedBondedPickListRefTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property RelatedSalesOrderNoTextBox_Label As Controls.Labels.Label
        Public Overloads Property RelatedSalesOrderNoTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Overloads Property ScheduledDeliveryDateDatePicker_Label As Controls.Labels.Label
        ''' <summary>
        ''' The scheduled delivery date uses a DatePicker instead of a masked text box, so it is
        ''' read and set through a different control type from the other dates.
        ''' </summary>
        Public Overloads Property ScheduledDeliveryDateDatePicker As Controls.DateTimePickers.DatePicker
        Public Overloads Property StockTypeNameTextBox_Label As Controls.Labels.Label
        Public Overloads Property StockTypeNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property SupplierNameTextBox_Label As Controls.Labels.Label
        Public Overloads Property SupplierNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property SupplierNoteTextBox_Label As Controls.Labels.Label
        Public Overloads Property SupplierNoteTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Overloads Property TotalCaseEquivalentsTextBox_Label As Controls.Labels.Label
        Public Overloads Property TotalCaseEquivalentsTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Overloads Property TotalCasesTextBox_Label As Controls.Labels.Label
        Public Overloads Property TotalCasesTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Overloads Property TotalExcVATTextBox_Label As Controls.Labels.Label
        Public Overloads Property TotalExcVATTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' This label comes last in the region and, like every label here, is Nothing until
        ''' assigned.
        ''' </summary>
        Public Overloads Property TotalIncCreditExcVATTextBox_Label As Controls.Labels.Label

#End Region

    End Class
End Namespace
