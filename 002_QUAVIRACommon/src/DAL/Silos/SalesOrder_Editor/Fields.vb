' Names the columns of the sales order editor result set as string fields, each holding its own
' name in upper case. Code reads row values by these names, so each value must match a column the
' query returns, and a wrong one fails only when that column is looked up. They are public module
' fields rather than constants, so any code can reassign them. Several names repeat those of the
' dispatch list module, but they live in a separate namespace, so each set can change on its own.
Namespace DAL.Silos.SalesOrder_Editor

Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICESUMMARYID As String = "CLIENTINVOICESUMMARYID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public DEFAULTDISCPERCENT As String = "DEFAULTDISCPERCENT"
    Public DELIVERYEXCVAT As String = "DELIVERYEXCVAT"
    Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
    Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
    Public HASGIFTVOUCHER As String = "HASGIFTVOUCHER"
    Public INVOICEDUEDATE As String = "INVOICEDUEDATE"
    Public ISCONFIRMED As String = "ISCONFIRMED"
    Public ISFULLYDISPATCHED As String = "ISFULLYDISPATCHED"
    Public ISFULLYPAID As String = "ISFULLYPAID"
    Public OUTSTANDINGRECEIPTAMT As String = "OUTSTANDINGRECEIPTAMT"
    Public PARENTCLIENTTYPEID As String = "PARENTCLIENTTYPEID"
    Public REMOTESERVERID As String = "REMOTESERVERID"
    Public SALEBYUID As String = "SALEBYUID"
    Public SALELOCATIONID As String = "SALELOCATIONID"
    Public SALELOCATIONTYPEID As String = "SALELOCATIONTYPEID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public TOTALRECEIPTAMT As String = "TOTALRECEIPTAMT"
    ''' <summary>
    ''' ISWWAGENCY and ISNOTWWAGENCY are separate columns; nothing here makes one the negation of
    ''' the other.
    ''' </summary>
    Public ISWWAGENCY As String = "ISWWAGENCY"
    Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
    Public WOOCOMMERCEID As String = "WOOCOMMERCEID"
    Public WOOCOMMERCENO As String = "WOOCOMMERCENO"
    Public ISWEBSHOPSALELOCATION As String = "ISWEBSHOPSALELOCATION"
    Public ISDUTYPAIDDISPATCHFROMBOND As String = "ISDUTYPAIDDISPATCHFROMBOND"
    Public DELIVERYINCVAT As String = "DELIVERYINCVAT"
    Public ISDUTYONLY As String = "ISDUTYONLY"
    Public HASCREDITLINEITEM As String = "HASCREDITLINEITEM"
    Public HASLINEITEM As String = "HASLINEITEM"
    Public DELIVERYMETHODNAME As String = "DELIVERYMETHODNAME"
    Public CLIENTPOREF As String = "CLIENTPOREF"
    Public COMPOSITEDELIVERYCOST As String = "COMPOSITEDELIVERYCOST"
    Public HASSALESORDERLINEITEM As String = "HASSALESORDERLINEITEM"
    Public ORDERCONTACTID As String = "ORDERCONTACTID"
    Public INVOICEADDRESSID As String = "INVOICEADDRESSID"

End Module

End Namespace
