' Holds, as one piece of the partial Fields class, the objects and values a sales order detail
' screen works with: the three header labels required by IFields, a tab strip with its individual
' tabs, save and cancel buttons and action buttons, report objects for the report tabs, and a
' block of nullable system values. Every member is an auto-implemented property with no logic, so
' the class only carries state. Nothing here relates one property to another or requires that they
' be assigned in any order. A property that has not been assigned stays Nothing, and for the
' nullable values that is distinct from zero or False.
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrder.Details
  Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Only these three header labels implement IFields. Every other property is reachable only
    ''' through a Fields reference, not through the interface.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nothing until assigned, so an unset screen id cannot be confused with an id of 0.
    ''' </summary>
    Public Property AppScreenID As System.Nullable(Of Integer)
    ''' <summary>
    ''' Setting any of the tab properties below only stores a reference. Nothing in this class adds
    ''' a tab to this strip or checks it against the strip, so the strip and the individual tabs
    ''' must be kept consistent by whoever assigns them.
    ''' </summary>
    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
    Public Property MainTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property WooCommerceErrorTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrderLineTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrderCreditLineTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property DeliveryDetailsTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrderLine_VCISTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property ClientReceiptReconciliationTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrderLine_DispatchTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrder_DispatchReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrder_PickListReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrder_VCISOrderReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrder_TastingNotesGiftReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrder_TastingNotesReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrderReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesOrder_BrokingReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property HistoryTab As CloudStreet.WinForms.Layout.Tabs.Tab

    ''' <summary>
    ''' Save and cancel pairs exist only for the Main, SalesOrderLine and DeliveryDetails areas. No
    ''' other tab has its own pair declared here.
    ''' </summary>
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SalesOrderLineSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SalesOrderLineCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DeliveryDetailsSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DeliveryDetailsCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    '--- Reports ---
    Public Property SalesOrderReport_TabReport As QUAVIRA.Common.Reports.SalesOrder.Custom.Report
    Public Property SalesOrder_BrokingReport_TabReport As QUAVIRA.Common.Reports.SalesOrder_Broking.Custom.Report
    Public Property SalesOrder_DispatchReport_TabReport As QUAVIRA.Common.Reports.SalesOrder_Dispatch.Custom.Report
    Public Property SalesOrder_PickListReport_TabReport As QUAVIRA.Common.Reports.SalesOrder_PickList.Custom.Report
    Public Property SalesOrder_TastingNotesReport_TabReport As QUAVIRA.Common.Reports.SalesOrder_TastingNotes.Custom.Report
    ''' <summary>
    ''' This property has the same report type as SalesOrder_TastingNotesReport_TabReport, so the
    ''' type alone does not distinguish the gift report from the plain one.
    ''' </summary>
    Public Property SalesOrder_TastingNotesGiftReport_TabReport As QUAVIRA.Common.Reports.SalesOrder_TastingNotes.Custom.Report
    Public Property SalesOrder_VCISOrderReport_TabReport As QUAVIRA.Common.Reports.SalesOrder_VCISOrder.Custom.Report

    '--- Buttons ---
    Public Property AddSalesOrderButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property CancelSalesOrderButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ConfirmSalesOrderButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property EditSalesOrder_ProcessButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property AddBondedPickListButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_ViewClientInvoiceSummaryButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditSellingClientButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditClientButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditContactButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditAddressButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditClientReceipt_BalanceButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditBondedPickListButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_AddAddressButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SalesOrderLine_AddSalesOrderLine_DutyPaidButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SalesOrderLine_AddSalesOrderLine_GiftVoucherButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SalesOrderCreditLine_AddSalesOrderCreditLineButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DeliveryDetails_AddContactButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DeliveryDetails_EditAddressButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DeliveryDetails_EditContactButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DeliveryDetails_AddAddressButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ClientReceiptReconciliation_AddClientReceiptButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ClientReceiptReconciliation_AddClientPaymentButton As CloudStreet.WinForms.Controls.Buttons.Button

    '--- System ---
    Public Property ClientBalanceTrafficLightID As System.Nullable(Of Integer)
    ''' <summary>
    ''' Integer? and System.Nullable(Of Integer) are spelled differently in this block but are the
    ''' same type, so they behave identically.
    ''' </summary>
    Public Property ClientInvoiceSummaryID As Integer?
    Public Property ClientTypeID As Integer?
    Public Property DeliveryLocationID As Integer?
    ''' <summary>
    ''' Each Boolean? has three states: True, False or Nothing. When an If tests a flag that is
    ''' Nothing, VB takes the Else branch, so an unset flag acts like False there.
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
    ''' <summary>
    ''' IsConfirmed and IsNotConfirmed are independent properties, and nothing keeps one the
    ''' negation of the other. Both can be Nothing, or both True, unless every writer sets them
    ''' together. The same holds for IsFullyPaid with IsNotFullyPaid and IsWWAgency with
    ''' IsNotWWAgency.
    ''' </summary>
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
    Public Property IsNotConfirmed As Boolean?
    Public Property IsNotFullyPaid As Boolean?
    Public Property IsNotWWAgency As Boolean?
    Public Property IsPositiveTotalReceiptAmt As Boolean?
    Public Property IsTilburyDispatch As Boolean?
    Public Property IsWWAgency As Boolean?
    ''' <summary>
    ''' Both margin values are Decimal?, so a missing margin is Nothing rather than 0. In VB,
    ''' comparing one of them with the other yields Nothing, not False, whenever either side is
    ''' Nothing.
    ''' </summary>
    Public Property MarginInclDeliveryFloorPercent As Nullable(Of Decimal)
    Public Property MarginInclDeliveryPercent As Nullable(Of Decimal)
    Public Property OrderStatusID As Integer?
    Public Property ParentClientTypeID As Integer?
    Public Property RelatedPickListID As System.Nullable(Of Integer)
    Public Property SaleByUID As System.Nullable(Of Integer)
    Public Property SaleLocationID As System.Nullable(Of Integer)
    Public Property SalesOrderID As System.Nullable(Of Integer)
    ''' <summary>
    ''' Kept separately from SalesOrderID, and neither value is derived from the other here.
    ''' </summary>
    Public Property SalesOrderNo As System.Nullable(Of Integer)
    Public Property StockTypeID As System.Nullable(Of Integer)
    ''' <summary>
    ''' A plain String that defaults to Nothing. Nothing in this class copies it into
    ''' HeaderPanelSubTitleLabel.
    ''' </summary>
    Public Property SubtitleText As String
    Public Property TrafficLightID As System.Nullable(Of Integer)
    Public Property WooCommerceID As Integer?
    Public Property IsDutyOnlyOrBrokingDutyPaid As Boolean?
    Public Property DeliveryClientID As Integer?
    ''' <summary>
    ''' These two values keep whatever was last assigned until they are overwritten. No comparison
    ''' or change-tracking logic is attached to them here.
    ''' </summary>
    Public Property PrevDeliveryMethodID As Integer?
    Public Property PrevOverrideDeliveryCost As Decimal?


  End Class
End Namespace
