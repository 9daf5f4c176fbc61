' Collects the keys for a sales order details screen as compile-time string constants: sixteen tab
' keys, five grid keys and twenty-seven button keys. Tab and grid keys use mixed-case text. Button
' keys are upper case and repeat their constant name exactly. Most button keys start with an
' upper-cased tab or grid name, such as MAIN_ or SALESORDERLINEGRID_; five have no such prefix.
Namespace SalesOrder.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAB_WOOCOMMERCEERROR As String = "WooCommerceError"

    Public Const TAB_SALESORDERLINE As String = "SalesOrderLine"

    Public Const TAB_SALESORDERCREDITLINE As String = "SalesOrderCreditLine"

    Public Const TAB_DELIVERYDETAILS As String = "DeliveryDetails"

    Public Const TAB_SALESORDERLINE_VCIS As String = "SalesOrderLine_VCIS"

    Public Const TAB_CLIENTRECEIPTRECONCILIATION As String = "ClientReceiptReconciliation"

    Public Const TAB_SALESORDERLINE_DISPATCH As String = "SalesOrderLine_Dispatch"

    Public Const TAB_SALESORDER_DISPATCHREPORT As String = "SalesOrder_DispatchReport"

    Public Const TAB_SALESORDER_PICKLISTREPORT As String = "SalesOrder_PickListReport"

    Public Const TAB_SALESORDER_VCISORDERREPORT As String = "SalesOrder_VCISOrderReport"

    Public Const TAB_SALESORDER_TASTINGNOTESGIFTREPORT As String = "SalesOrder_TastingNotesGiftReport"

    Public Const TAB_SALESORDER_TASTINGNOTESREPORT As String = "SalesOrder_TastingNotesReport"

    Public Const TAB_SALESORDERREPORT As String = "SalesOrderReport"

    Public Const TAB_SALESORDER_BROKINGREPORT As String = "SalesOrder_BrokingReport"

    ''' <summary>
    ''' The History tab has no grid or button keys in this module.
    ''' </summary>
    Public Const TAB_HISTORY As String = "History"

    ''' <summary>
    ''' Each grid key is its tab text plus "Grid", for example "SalesOrderLine" gives
    ''' "SalesOrderLineGrid"; only five of the sixteen tabs have a grid key.
    ''' </summary>
    Public Const SALESORDERLINEGRID As String = "SalesOrderLineGrid"

    Public Const SALESORDERCREDITLINEGRID As String = "SalesOrderCreditLineGrid"

    Public Const SALESORDERLINE_VCISGRID As String = "SalesOrderLine_VCISGrid"

    Public Const CLIENTRECEIPTRECONCILIATIONGRID As String = "ClientReceiptReconciliationGrid"

    Public Const SALESORDERLINE_DISPATCHGRID As String = "SalesOrderLine_DispatchGrid"

    ''' <summary>
    ''' These five buttons carry no tab or grid prefix, unlike the groups below.
    ''' </summary>
    Public Const ADDSALESORDERBUTTON As String = "ADDSALESORDERBUTTON"

    Public Const CANCELSALESORDERBUTTON As String = "CANCELSALESORDERBUTTON"

    Public Const CONFIRMSALESORDERBUTTON As String = "CONFIRMSALESORDERBUTTON"

    Public Const EDITSALESORDER_PROCESSBUTTON As String = "EDITSALESORDER_PROCESSBUTTON"

    Public Const ADDBONDEDPICKLISTBUTTON As String = "ADDBONDEDPICKLISTBUTTON"

    ''' <summary>
    ''' The eight MAIN_ keys use TAB_MAIN's text in upper case as their prefix.
    ''' </summary>
    Public Const MAIN_VIEWCLIENTINVOICESUMMARYBUTTON As String = "MAIN_VIEWCLIENTINVOICESUMMARYBUTTON"

    Public Const MAIN_EDITSELLINGCLIENTBUTTON As String = "MAIN_EDITSELLINGCLIENTBUTTON"

    Public Const MAIN_EDITCLIENTBUTTON As String = "MAIN_EDITCLIENTBUTTON"

    Public Const MAIN_EDITCONTACTBUTTON As String = "MAIN_EDITCONTACTBUTTON"

    Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"

    Public Const MAIN_EDITCLIENTRECEIPT_BALANCEBUTTON As String = "MAIN_EDITCLIENTRECEIPT_BALANCEBUTTON"

    Public Const MAIN_EDITBONDEDPICKLISTBUTTON As String = "MAIN_EDITBONDEDPICKLISTBUTTON"

    Public Const MAIN_ADDADDRESSBUTTON As String = "MAIN_ADDADDRESSBUTTON"

    ''' <summary>
    ''' SALESORDERLINE_ is not a prefix of the SALESORDERLINEGRID_ keys below, because the letter
    ''' after SALESORDERLINE differs, so the tab group and the grid group stay apart under prefix
    ''' matching.
    ''' </summary>
    Public Const SALESORDERLINE_ADDSALESORDERLINE_DUTYPAIDBUTTON As String = "SALESORDERLINE_ADDSALESORDERLINE_DUTYPAIDBUTTON"

    Public Const SALESORDERLINE_ADDSALESORDERLINE_GIFTVOUCHERBUTTON As String = "SALESORDERLINE_ADDSALESORDERLINE_GIFTVOUCHERBUTTON"

    Public Const SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON As String = "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON"

    ''' <summary>
    ''' A delete key exists for the line grid; the credit line grid has only an edit key here.
    ''' </summary>
    Public Const SALESORDERLINEGRID_DELETEBUTTON As String = "SALESORDERLINEGRID_DELETEBUTTON"

    Public Const SALESORDERCREDITLINE_ADDSALESORDERCREDITLINEBUTTON As String = "SALESORDERCREDITLINE_ADDSALESORDERCREDITLINEBUTTON"

    Public Const SALESORDERCREDITLINEGRID_EDITSALESORDERCREDITLINEBUTTON As String = "SALESORDERCREDITLINEGRID_EDITSALESORDERCREDITLINEBUTTON"

    ''' <summary>
    ''' The four DELIVERYDETAILS_ keys use TAB_DELIVERYDETAILS in upper case; that tab has no grid
    ''' key.
    ''' </summary>
    Public Const DELIVERYDETAILS_ADDCONTACTBUTTON As String = "DELIVERYDETAILS_ADDCONTACTBUTTON"

    Public Const DELIVERYDETAILS_EDITADDRESSBUTTON As String = "DELIVERYDETAILS_EDITADDRESSBUTTON"

    Public Const DELIVERYDETAILS_EDITCONTACTBUTTON As String = "DELIVERYDETAILS_EDITCONTACTBUTTON"

    Public Const DELIVERYDETAILS_ADDADDRESSBUTTON As String = "DELIVERYDETAILS_ADDADDRESSBUTTON"

    ''' <summary>
    ''' Add keys here use the tab prefix, while the edit keys below use the grid prefix
    ''' CLIENTRECEIPTRECONCILIATIONGRID_.
    ''' </summary>
    Public Const CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON As String = "CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON"

    Public Const CLIENTRECEIPTRECONCILIATION_ADDCLIENTPAYMENTBUTTON As String = "CLIENTRECEIPTRECONCILIATION_ADDCLIENTPAYMENTBUTTON"

    Public Const CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTRECEIPTBUTTON As String = "CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTRECEIPTBUTTON"

    Public Const CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTPAYMENTBUTTON As String = "CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTPAYMENTBUTTON"
End Module
End Namespace
