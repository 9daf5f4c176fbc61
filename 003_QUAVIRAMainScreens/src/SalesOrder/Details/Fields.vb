' Holds the sales order details screen's controls and state in one object: header labels, a tab
' strip and its tabs, save, cancel and action buttons, embedded report instances, labelled input
' controls, grids, and a set of nullable flags, IDs and amounts describing the loaded order. It
' contains no logic. Apart from the private configuration field, every member is an
' auto-implemented, publicly settable property whose value starts as Nothing, so the controls must
' be assigned before anything reads them. The flags and IDs are stored values, not computed from
' the controls, so they change only when something assigns them. None of the properties carries an
' Implements clause, so none of them is bound to an IFields member by this declaration.
Imports CloudStreet.WinForms.Interfaces

Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Layout.Tabs

Namespace SalesOrder.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' ReadOnly means _cfg can be assigned only in its declaration or in a constructor of this
        ''' class. After that the reference cannot be replaced, though this does not make the
        ''' Configuration object it points to immutable.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The header labels are plain auto-properties, so assigning a different Label only swaps
        ''' the reference held here. No setter logic adds it to, or removes it from, any container.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' AppScreenID has no access modifier, and a Property declared in a class this way defaults
        ''' to Public. As Integer? it starts as Nothing, which is distinct from 0. Reading .Value
        ''' while HasValue is False throws InvalidOperationException.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' Tabs holds the strip, while each Tab property below holds one tab on its own. Nothing in
        ''' this class ties a Tab property to membership in Tabs, so replacing a tab has to be done
        ''' in both places by the assigning code.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property WooCommerceErrorTab As Tab
        Public Property SalesOrderLineTab As Tab
        Public Property SalesOrderCreditLineTab As Tab
        Public Property DeliveryDetailsTab As Tab
        Public Property SalesOrderLine_VCISTab As Tab
        Public Property ClientReceiptReconciliationTab As Tab
        Public Property SalesOrderLine_DispatchTab As Tab
        Public Property SalesOrder_DispatchReportTab As Tab
        Public Property SalesOrder_PickListReportTab As Tab
        Public Property SalesOrder_VCISOrderReportTab As Tab
        Public Property SalesOrder_TastingNotesGiftReportTab As Tab
        Public Property SalesOrder_TastingNotesReportTab As Tab
        Public Property SalesOrderReportTab As Tab
        Public Property SalesOrder_BrokingReportTab As Tab

        Public Property HistoryTab As Tab

        ''' <summary>
        ''' Save and Cancel buttons come in separate pairs for Main, SalesOrderLine and
        ''' DeliveryDetails. Each button is an independent reference, so changing one button's state
        ''' does not touch its partner or the buttons of another pair.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property SalesOrderLineSaveButton As Button
        Public Property SalesOrderLineCancelButton As Button
        Public Property DeliveryDetailsSaveButton As Button
        Public Property DeliveryDetailsCancelButton As Button

        ''' <summary>
        ''' Global makes lookup of these report types start from the root namespace, not from the
        ''' enclosing SalesOrder.Details namespace and its parents.
        ''' </summary>
        Public Property SalesOrderReport_TabReport As Global.QUAVIRA.Common.Reports.SalesOrder.Custom.Report
        Public Property SalesOrder_BrokingReport_TabReport As Global.QUAVIRA.Common.Reports.SalesOrder_Broking.Custom.Report
        Public Property SalesOrder_DispatchReport_TabReport As Global.QUAVIRA.Common.Reports.SalesOrder_Dispatch.Custom.Report
        Public Property SalesOrder_PickListReport_TabReport As Global.QUAVIRA.Common.Reports.SalesOrder_PickList.Custom.Report
        Public Property SalesOrder_TastingNotesReport_TabReport As Global.QUAVIRA.Common.Reports.SalesOrder_TastingNotes.Custom.Report
        ''' <summary>
        ''' The gift report property is declared with the same TastingNotes report type as the
        ''' property above it, so both hold instances of one class. Any difference between them
        ''' comes from how each instance is set up, not from its type.
        ''' </summary>
        Public Property SalesOrder_TastingNotesGiftReport_TabReport As Global.QUAVIRA.Common.Reports.SalesOrder_TastingNotes.Custom.Report
        Public Property SalesOrder_VCISOrderReport_TabReport As Global.QUAVIRA.Common.Reports.SalesOrder_VCISOrder.Custom.Report

        ''' <summary>
        ''' The action buttons are separate from the save and cancel pairs. Nothing here links a
        ''' button's enabled state to flags such as IsConfirmed or IsCancelled; that depends
        ''' entirely on the code that reads both.
        ''' </summary>
        Public Property AddSalesOrderButton As Button
        Public Property CancelSalesOrderButton As Button
        Public Property ConfirmSalesOrderButton As Button
        Public Property EditSalesOrder_ProcessButton As Button
        Public Property AddBondedPickListButton As Button
        Public Property Main_ViewClientInvoiceSummaryButton As Button
        Public Property Main_EditSellingClientButton As Button
        Public Property Main_EditClientButton As Button
        Public Property Main_EditContactButton As Button
        Public Property Main_EditAddressButton As Button
        Public Property Main_EditClientReceipt_BalanceButton As Button
        Public Property Main_EditBondedPickListButton As Button
        Public Property Main_AddAddressButton As Button


        Public Property SalesOrderLine_AddSalesOrderLine_DutyPaidButton As Button
        Public Property SalesOrderLine_AddSalesOrderLine_GiftVoucherButton As Button
        Public Property SalesOrderCreditLine_AddSalesOrderCreditLineButton As Button

        Public Property DeliveryDetails_AddContactButton As Button
        Public Property DeliveryDetails_EditAddressButton As Button
        Public Property DeliveryDetails_EditContactButton As Button
        Public Property DeliveryDetails_AddAddressButton As Button

        Public Property ClientReceiptReconciliation_AddClientReceiptButton As Button
        Public Property ClientReceiptReconciliation_AddClientPaymentButton As Button
        '------------------------------------
        Public Property ClientBalanceTrafficLightID As Integer?
        ''' <summary>
        ''' ID values here are Integer?, so an absent ID is Nothing rather than 0. Test HasValue, or
        ''' compare with Is Nothing, before using .Value.
        ''' </summary>
        Public Property ClientInvoiceSummaryID As Integer?
        Public Property ClientTypeID As Integer?
        Public Property DeliveryLocationID As Integer?
        ''' <summary>
        ''' Each Boolean? has three states. In a VB If, Nothing counts as not True. With IsBonded =
        ''' Nothing, If IsBonded Then skips its body, and If Not IsBonded Then also skips it,
        ''' because Not Nothing is still Nothing.
        ''' </summary>
        Public Property HasDeliveryPrice As Boolean?
        Public Property HasDispatchNote As Boolean?
        Public Property HasGiftVoucher As Boolean?
        Public Property HasLineItem As Boolean?
        Public Property HasNegativeMarginLine As Boolean?
        Public Property HasRelatedBondedPickList As Boolean?
        Public Property HasStockReturnCreditLineItem As Boolean?
        Public Property IsAllDispatched As Boolean?
        Public Property IsBonded As Boolean?
        Public Property IsBroking As Boolean?
        Public Property IsCancelled As Boolean?
        Public Property IsConfirmed As Boolean?
        Public Property IsConfirmedDutyOnly As Boolean?
        Public Property IsDispatched As Boolean?
        Public Property IsDispatchTilburyDutyPaid As Boolean?
        Public Property IsDutyOnly As Boolean?
        Public Property IsDutyPaid As Boolean?
        Public Property IsDutyPaidDispatchFromBond As Boolean?
        Public Property IsFullyPaid As Boolean?
        Public Property IsIncomplete As Boolean?
        Public Property IsNotAnonymous As Boolean?
        ''' <summary>
        ''' IsConfirmed and IsNotConfirmed are two separately stored properties, and nothing here
        ''' derives one from the other. Unless the assigning code keeps them opposite, both can be
        ''' True, both False or both Nothing. The same holds for IsFullyPaid with IsNotFullyPaid,
        ''' and IsWWAgency with IsNotWWAgency.
        ''' </summary>
        Public Property IsNotConfirmed As Boolean?
        Public Property IsNotFullyPaid As Boolean?
        Public Property IsNotWWAgency As Boolean?
        Public Property IsPositiveTotalReceiptAmt As Boolean?
        Public Property IsTilburyDispatch As Boolean?
        Public Property IsWWAgency As Boolean?
        ''' <summary>
        ''' Comparisons on Decimal? propagate Nothing. With MarginInclDeliveryPercent = 5 and the
        ''' floor = Nothing, the test 5 &lt; floor yields Nothing, which an If treats as not True. A
        ''' missing floor therefore never makes a below-floor test pass.
        ''' </summary>
        Public Property MarginInclDeliveryFloorPercent As Decimal?
        Public Property MarginInclDeliveryPercent As Decimal?
        Public Property OrderStatusID As Integer?
        Public Property ParentClientTypeID As Integer?
        Public Property RelatedPickListID As Integer?
        Public Property SaleByUID As Integer?
        Public Property SaleLocationID As Integer?
        Public Property SalesOrderID As Integer?
        Public Property SalesOrderNo As Integer?
        Public Property StockTypeID As Integer?
        ''' <summary>
        ''' SubtitleText starts as Nothing rather than an empty string. String.IsNullOrEmpty treats
        ''' both alike, but calling an instance method on it while it is Nothing throws.
        ''' </summary>
        Public Property SubtitleText As String
        Public Property TrafficLightID As Integer?
        Public Property WooCommerceID As Integer?
        '------------------------------------
        Public Property IsDutyOnlyOrBrokingDutyPaid As Boolean?
        '------------------
        Public Property DeliveryClientID As Integer?
        ''' <summary>
        ''' The Prev values are held apart from DeliveryMethodIDComboBox,
        ''' OverrideDeliveryCostTextBox and ScheduledDispatchDateDatePicker, and nothing here copies
        ''' between them. A previous-versus-current comparison only works if these are captured
        ''' before the controls change. Date? allows "no previous date", which a plain Date could
        ''' not express because its default is 1 January of year 1.
        ''' </summary>
        Public Property PrevDeliveryMethodID  As Integer?
        Public Property PrevOverrideDeliveryCost As Decimal?
        Public Property PrevScheduledDispatchDate As Date?
        '------------------
        Public Property BondedPickListRefTextBox_Label As Label
        ''' <summary>
        ''' Each input control has a _Label property with the same stem. The pairing is by name
        ''' only, so replacing one leaves the other pointing at whatever it held before.
        ''' </summary>
        Public Property BondedPickListRefTextBox As NonMaskedTextBox
        Public Property ClientBalanceTextBox_Label As Label
        ''' <summary>
        ''' The type argument fixes the value type the masked numeric box is declared with. Amounts,
        ''' quantities and percentages all use Decimal, which avoids binary rounding on money values
        ''' such as 0.1 + 0.2.
        ''' </summary>
        Public Property ClientBalanceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ClientPORefTextBox_Label As Label
        Public Property ClientPORefTextBox As NonMaskedTextBox
        Public Property ClientTypeNameTextBox_Label As Label
        Public Property ClientTypeNameTextBox As NonMaskedTextBox
        Public Property CreditExcVATTextBox_Label As Label
        Public Property CreditExcVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property CreditIncVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property CreditVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property DefaultDiscPercentTextBox_Label As Label
        Public Property DefaultDiscPercentTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryExcVatTextBox_Label As Label
        Public Property DeliveryExcVatTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryIncVATTextBox_Label As Label
        Public Property DeliveryIncVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryLocationNameTextBox_Label As Label
        Public Property DeliveryLocationNameTextBox As NonMaskedTextBox
        Public Property DeliveryVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property GoodsExcVATTextBox_Label As Label
        Public Property GoodsExcVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property GoodsIncVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property GoodsVATTextBox_Label As Label
        Public Property GoodsVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property InvoiceDateTextBox_Label As Label
        ''' <summary>
        ''' The date text boxes use Date? as their type argument, so they can carry no date. The due
        ''' date is held instead by a DatePicker, a different control type.
        ''' </summary>
        Public Property InvoiceDateTextBox As MaskedDateTimeTextBox(Of Date?)
        Public Property InvoiceDueDateDatePicker_Label As Label
        Public Property InvoiceDueDateDatePicker As DatePicker
        Public Property MagicNoTextBox_Label As Label
        Public Property MagicNoTextBox As NonMaskedTextBox
        Public Property NetTotalExcVATTextBox_Label As Label
        Public Property NetTotalExcVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property NetTotalIncVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property NetTotalVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property OrderDateTimeTextBox_Label As Label
        Public Property OrderDateTimeTextBox As MaskedDateTimeTextBox(Of Date?)
        Public Property OrderStatusNameTextBox_Label As Label
        Public Property OrderStatusNameTextBox As NonMaskedTextBox
        Public Property PaymentMethodNameTextBox_Label As Label
        Public Property PaymentMethodNameTextBox As NonMaskedTextBox
        Public Property SaleByUserInitialsTextBox_Label As Label
        Public Property SaleByUserInitialsTextBox As NonMaskedTextBox
        Public Property SaleLocationNameTextBox_Label As Label
        Public Property SaleLocationNameTextBox As NonMaskedTextBox
        Public Property SalesOrderNoTextTextBox_Label As Label
        Public Property SalesOrderNoTextTextBox As NonMaskedTextBox
        Public Property SellingClientIDSelector_Label As Label
        ''' <summary>
        ''' The selling client is split over three properties: the text box, its _Button and
        ''' SellingClientID. The displayed text and the stored ID are independent, so changing one
        ''' leaves the other unchanged.
        ''' </summary>
        Public Property SellingClientIDSelector As NonMaskedTextBox
        Public Property SellingClientIDSelector_Button As Button
        Public Property SellingClientID As Integer?
        Public Property StockTypeNameTextBox_Label As Label
        Public Property StockTypeNameTextBox As NonMaskedTextBox
        Public Property TotalBatchQtyTextBox_Label As Label
        Public Property TotalBatchQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalCaseEquivalentsTextBox_Label As Label
        Public Property TotalCaseEquivalentsTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalDiscAmtTextBox_Label As Label
        Public Property TotalDiscAmtTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalDiscPercentTextBox_Label As Label
        Public Property TotalDiscPercentTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalExcVATTextBox_Label As Label
        Public Property TotalExcVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalIncVATTextBox_Label As Label
        Public Property TotalIncVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalItemQtyTextBox_Label As Label
        Public Property TotalItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalReceiptAmtTextBox_Label As Label
        Public Property TotalReceiptAmtTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalVolumeTextBox_Label As Label
        Public Property TotalVolumeTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalWeightTextBox_Label As Label
        Public Property TotalWeightTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property WooCommerceNoTextBox_Label As Label
        ''' <summary>
        ''' WooCommerceNoTextBox is typed Integer, unlike the Decimal amount boxes, matching the
        ''' Integer? type of WooCommerceID.
        ''' </summary>
        Public Property WooCommerceNoTextBox As MaskedNumericTextBox(Of Integer)
        '------------------
        Public Property ClientIDSelector_Label As Label
        ''' <summary>
        ''' ClientID follows the same three-part pattern as the selling client: text box, button and
        ''' a separate Integer? key that nothing here keeps in step with the text.
        ''' </summary>
        Public Property ClientIDSelector As NonMaskedTextBox
        Public Property ClientIDSelector_Button As Button
        Public Property ClientID As Integer?
        Public Property DispatchLocationIDComboBox_Label As Label
        ''' <summary>
        ''' The ID-named combo boxes are declared only as ComboBox. This declaration does not fix
        ''' what items they hold or how a selected item maps to an ID.
        ''' </summary>
        Public Property DispatchLocationIDComboBox As ComboBox
        Public Property InvoiceAddressIDComboBox_Label As Label
        Public Property InvoiceAddressIDComboBox As ComboBox
        Public Property OrderContactIDComboBox_Label As Label
        Public Property OrderContactIDComboBox As ComboBox
        Public Property WooCommerceErrorMessageTextBox_Label As Label
        Public Property WooCommerceErrorMessageTextBox As NonMaskedTextBox
        Public Property AccountManagerUserDisplayNameTextBox_Label As Label
        Public Property AccountManagerUserDisplayNameTextBox As NonMaskedTextBox
        Public Property CalcDeliveryCostTextBox_Label As Label
        Public Property CalcDeliveryCostTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryFirstNameTextBox_Label As Label
        Public Property DeliveryFirstNameTextBox As NonMaskedTextBox
        Public Property DeliveryLastNameTextBox_Label As Label
        Public Property DeliveryLastNameTextBox As NonMaskedTextBox
        Public Property DeliveryMethodIDComboBox_Label As Label
        Public Property DeliveryMethodIDComboBox As ComboBox
        Public Property GiftMsgTextBox_Label As Label
        Public Property GiftMsgTextBox As NonMaskedTextBox
        Public Property LastDispatchDateTimeTextBox_Label As Label
        Public Property LastDispatchDateTimeTextBox As MaskedDateTimeTextBox(Of Date?)
        Public Property OverrideDeliveryCostTextBox_Label As Label
        Public Property OverrideDeliveryCostTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property PersonalMsgTextBox_Label As Label
        Public Property PersonalMsgTextBox As NonMaskedTextBox
        Public Property PickListMsgTextBox_Label As Label
        Public Property PickListMsgTextBox As NonMaskedTextBox
        Public Property PreferredDeliveryDayTextBox_Label As Label
        Public Property PreferredDeliveryDayTextBox As NonMaskedTextBox
        Public Property ScheduledDispatchDateDatePicker_Label As Label
        ''' <summary>
        ''' ScheduledDispatchDateDatePicker is the control whose value PrevScheduledDispatchDate can
        ''' be compared against. The two are stored separately.
        ''' </summary>
        Public Property ScheduledDispatchDateDatePicker As DatePicker
        '------------------
        Public Property DeliveryAddressIDComboBox_Label As Label
        ''' <summary>
        ''' The delivery address and contact exist both as combo boxes and as text boxes such as
        ''' DeliveryAddressTextTextBox. Each is its own reference, so updating a selection does not
        ''' refresh the matching text here.
        ''' </summary>
        Public Property DeliveryAddressIDComboBox As ComboBox
        Public Property DeliveryContactIDComboBox_Label As Label
        Public Property DeliveryContactIDComboBox As ComboBox
        Public Property CustomerPurchaseRefTextBox_Label As Label
        Public Property CustomerPurchaseRefTextBox As NonMaskedTextBox
        Public Property DeliveryAddressTextTextBox_Label As Label
        Public Property DeliveryAddressTextTextBox As NonMaskedTextBox
        Public Property DeliveryContactNameTextBox_Label As Label
        Public Property DeliveryContactNameTextBox As NonMaskedTextBox
        Public Property DeliveryContactPhoneTextBox_Label As Label
        Public Property DeliveryContactPhoneTextBox As NonMaskedTextBox
        Public Property DeliveryInstructionsTextBox_Label As Label
        Public Property DeliveryInstructionsTextBox As NonMaskedTextBox
        Public Property DeliveryMethodTextTextBox_Label As Label
        Public Property DeliveryMethodTextTextBox As NonMaskedTextBox
        Public Property DeliveryPointNameTextBox_Label As Label
        Public Property DeliveryPointNameTextBox As NonMaskedTextBox
        '------------------
        Public Property AddedTextTextBox_Label As Label
        ''' <summary>
        ''' The audit fields are plain text boxes holding text, not Date? values like
        ''' OrderDateTimeTextBox. Any date in them is displayed as text rather than typed.
        ''' </summary>
        Public Property AddedTextTextBox As NonMaskedTextBox
        Public Property CancelledTextTextBox_Label As Label
        Public Property CancelledTextTextBox As NonMaskedTextBox
        Public Property ConfirmedTextTextBox_Label As Label
        Public Property ConfirmedTextTextBox As NonMaskedTextBox
        Public Property LastUpdatedTextTextBox_Label As Label
        Public Property LastUpdatedTextTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Each of the five grids shares a name stem with one of the Tab properties. Nothing in
        ''' this class places a grid on its tab or links their lifetimes.
        ''' </summary>
        Public Property SalesOrderLineGrid As Grid
        Public Property SalesOrderCreditLineGrid As Grid
        Public Property SalesOrderLine_VCISGrid As Grid
        Public Property ClientReceiptReconciliationGrid As Grid
        Public Property SalesOrderLine_DispatchGrid As Grid
    End Class
End Namespace
