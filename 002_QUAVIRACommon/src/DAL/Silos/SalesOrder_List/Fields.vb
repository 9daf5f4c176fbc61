' Holds the column names of the SalesOrder_List silo, each as a public String whose value is the
' same text as its member name. Because they are Module members, any file that imports this
' namespace can use them without a qualifier, as the SalesOrder_ReOpen API file does.
Namespace DAL.Silos.SalesOrder_List

''' <summary>
''' A Module's members are shared, so each value exists once for the whole application rather than
''' per instance.
''' </summary>
Public Module Fields

    ''' <summary>
    ''' Each value must match its column or key text exactly, because a lookup by this string finds
    ''' nothing when the two differ.
    ''' </summary>
    Public ACCOUNTMANAGERUID As String = "ACCOUNTMANAGERUID"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTTYPEID As String = "CLIENTTYPEID"
    Public ISNOTFULLYDISPATCHED As String = "ISNOTFULLYDISPATCHED"
    Public ISUNPAID As String = "ISUNPAID"
    Public MAGICNO As String = "MAGICNO"
    Public NETTOTALEXCVAT As String = "NETTOTALEXCVAT"
    Public NETTOTALINCVAT As String = "NETTOTALINCVAT"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public PAYMENTMETHODID As String = "PAYMENTMETHODID"
    Public PAYMENTMETHODNAME As String = "PAYMENTMETHODNAME"
    Public SALEBYUID As String = "SALEBYUID"
    Public SALELOCATIONNAME As String = "SALELOCATIONNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
    Public SCHEDULEDDISPATCHDATE As String = "SCHEDULEDDISPATCHDATE"
    Public SELLINGCLIENTNAME As String = "SELLINGCLIENTNAME"
    Public STOCKTYPEID As String = "STOCKTYPEID"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public TOTALRECEIPTAMT As String = "TOTALRECEIPTAMT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    '------------- NOT in table
    Public FILTERORDERSTATUSID As String = "FILTERORDERSTATUSID"
    Public FILTERSALELOCATIONID As String = "FILTERSALELOCATIONID"
    '------------- NOT in table
    Public DELIVERYINCVAT As String = "DELIVERYINCVAT"
    Public ISTILBURYDISPATCH As String = "ISTILBURYDISPATCH"
    Public DELIVERYMETHODNAME As String = "DELIVERYMETHODNAME"
    Public DELIVERYMARGIN As String = "DELIVERYMARGIN"
    Public DELIVERYMARGINPERCENT As String = "DELIVERYMARGINPERCENT"
    Public MARGINEXCLDELIVERY As String = "MARGINEXCLDELIVERY"
    Public MARGINEXCLDELIVERYPERCENT As String = "MARGINEXCLDELIVERYPERCENT"
    Public MARGININCLDELIVERY As String = "MARGININCLDELIVERY"
    Public MARGININCLDELIVERYPERCENT As String = "MARGININCLDELIVERYPERCENT"
    Public WOOCOMMERCENO As String = "WOOCOMMERCENO"

    ''' <summary>
    ''' SALEBYUSERINITIALS is a separate name from the SALEBYUID column above.
    ''' </summary>
    Public SALEBYUSERINITIALS As String = "SALEBYUSERINITIALS"
    Public CLIENTPOREF As String = "CLIENTPOREF"

End Module

End Namespace
