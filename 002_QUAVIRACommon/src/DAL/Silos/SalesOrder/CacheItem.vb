' Describes the single input used to key or query sales-order data: a nullable sales order ID,
' built on the framework CacheItem and turned into SQL parameters on demand. Each read of
' SQLParameters builds a new one-item list from the current SalesOrderID, and LinqParameters
' copies that list, so both reflect the property's value at the time of the read. The Fields
' module alongside it holds string names for sales-order result columns, each equal to its own
' identifier, so code can refer to a column by a checked name instead of a literal.
Option Explicit On
Option Strict On
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder

''' <summary>
''' Adds only SalesOrderID and its parameter views to the framework base. The base is named with
''' Global because this class is also called CacheItem, so an unqualified name would point back at
''' this class itself.
''' </summary>
Public Class CacheItem
  Inherits Global.QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Public Properties "

#Region " Input Parameters "

  ''' <summary>
  ''' Nothing when built with the parameterless constructor, and that Nothing is passed straight to
  ''' ParameterHelper.CreateParameter, so how an unset ID reaches SQL depends on that helper.
  ''' </summary>
  Public Property SalesOrderID As Integer?

#End Region

#Region " Get SQL Parameters "

  ''' <summary>
  ''' Creates a new list and calls CreateParameter again on every read. Setting SalesOrderID after
  ''' construction therefore changes what the next read returns, and a caller that adds to the
  ''' returned list doesn't affect later reads. The parameter is named SalesOrderID, typed Int and
  ''' input-only, with no @ prefix here.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)

      parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

      Return parameters

    End Get
  End Property

#End Region

#Region " LINQ Parameters "

  ''' <summary>
  ''' Returns the same parameters as SQLParameters in a separate list. AddRange reads SQLParameters
  ''' once, which runs its getter, so with SalesOrderID = 42 the result holds one SalesOrderID
  ''' parameter built from 42.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)

      parameters.AddRange(SQLParameters)

      Return parameters

    End Get
  End Property

#End Region

#End Region

#Region " Constructors "

  Public Sub New()
  End Sub

  ''' <summary>
  ''' The parameter has the same name as the property, and VB names aren't case-sensitive, so Me. is
  ''' needed. Without it the line would assign the parameter to itself and leave the property
  ''' Nothing.
  ''' </summary>
  Public Sub New(ByVal SalesOrderID As Integer?)
    Me.SalesOrderID = SalesOrderID
  End Sub

#End Region

End Class

''' <summary>
''' Each field's value is the same text as its name, all upper case, so Fields.SALESORDERID holds
''' "SALESORDERID". These are Public module variables, not constants, so any code can reassign one
''' at run time and every user of the module sees the change.
''' </summary>
Public Module Fields
  Public ADDEDDATETIME As String = "ADDEDDATETIME"
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTINVOICESUMMARYID As String = "CLIENTINVOICESUMMARYID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public CLIENTRECEIPTRECONCILIATIONCOUNT As String = "CLIENTRECEIPTRECONCILIATIONCOUNT"
  Public CLIENTTYPEID As String = "CLIENTTYPEID"
  Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
  Public CREDITEXCVAT As String = "CREDITEXCVAT"
  Public CREDITINCVAT As String = "CREDITINCVAT"
  Public CREDITVAT As String = "CREDITVAT"
  Public DEFAULTDISCPERCENT As String = "DEFAULTDISCPERCENT"
  Public DELIVERYADDRESSID As String = "DELIVERYADDRESSID"
  Public DELIVERYCONTACTID As String = "DELIVERYCONTACTID"
  Public DELIVERYEXCVAT As String = "DELIVERYEXCVAT"
  Public DELIVERYINCVAT As String = "DELIVERYINCVAT"
  Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
  Public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
  Public DELIVERYVAT As String = "DELIVERYVAT"
  Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
  Public DISPATCHLOCATIONNAME As String = "DISPATCHLOCATIONNAME"
  Public GIFTMSG As String = "GIFTMSG"
  Public GOODSEXCVAT As String = "GOODSEXCVAT"
  Public GOODSINCVAT As String = "GOODSINCVAT"
  Public GOODSVAT As String = "GOODSVAT"
  Public HASGIFTVOUCHER As String = "HASGIFTVOUCHER"
  Public INVOICEDATE As String = "INVOICEDATE"
  Public INVOICEDUEDATE As String = "INVOICEDUEDATE"
  Public ISBONDED As String = "ISBONDED"
  Public ISBROKING As String = "ISBROKING"
  Public ISCANCELLED As String = "ISCANCELLED"
  Public ISCONFIRMED As String = "ISCONFIRMED"
  Public ISDISPATCHED As String = "ISDISPATCHED"
  Public ISDUTYPAID As String = "ISDUTYPAID"
  Public ISFULLYPAID As String = "ISFULLYPAID"
  Public ISNOTANONYMOUS As String = "ISNOTANONYMOUS"
  Public ISNOTCONFIRMED As String = "ISNOTCONFIRMED"
  Public ISNOTFULLYPAID As String = "ISNOTFULLYPAID"
  Public ISPOSITIVETOTALRECEIPTAMT As String = "ISPOSITIVETOTALRECEIPTAMT"
  Public LASTDISPATCHDATETIME As String = "LASTDISPATCHDATETIME"
  Public MAGICNO As String = "MAGICNO"
  Public MARGINFLOORPERCENT As String = "MARGINFLOORPERCENT"
  Public NETTOTALEXCVAT As String = "NETTOTALEXCVAT"
  Public NETTOTALINCVAT As String = "NETTOTALINCVAT"
  Public NETTOTALVAT As String = "NETTOTALVAT"
  Public ORDERDATETIME As String = "ORDERDATETIME"
  Public ORDERSTATUSID As String = "ORDERSTATUSID"
  Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
  Public PARENTCLIENTTYPEID As String = "PARENTCLIENTTYPEID"
  Public PAYMENTMETHODNAME As String = "PAYMENTMETHODNAME"
  Public PERSONALMSG As String = "PERSONALMSG"
  Public PICKLISTMSG As String = "PICKLISTMSG"
  Public PREFERREDDELIVERYDAY As String = "PREFERREDDELIVERYDAY"
  Public PRICEHASVAT As String = "PRICEHASVAT"
  Public SALEBYUID As String = "SALEBYUID"
  Public SALELOCATIONID As String = "SALELOCATIONID"
  Public SALELOCATIONNAME As String = "SALELOCATIONNAME"
  Public SALESORDERCREDITLINECOUNT As String = "SALESORDERCREDITLINECOUNT"
  Public SALESORDERID As String = "SALESORDERID"
  Public SALESORDERLINECOUNT As String = "SALESORDERLINECOUNT"
  Public SALESORDERLINENONZEROCOUNT As String = "SALESORDERLINENONZEROCOUNT"
  Public SALESORDERNO As String = "SALESORDERNO"
  Public SALESORDERNOTEXT As String = "SALESORDERNOTEXT"
  Public SCHEDULEDDISPATCHDATE As String = "SCHEDULEDDISPATCHDATE"
  Public SELLINGCLIENTID As String = "SELLINGCLIENTID"
  Public STOCKTYPEID As String = "STOCKTYPEID"
  Public STOCKTYPENAME As String = "STOCKTYPENAME"
  Public SUBTITLETEXT As String = "SUBTITLETEXT"
  Public TOTALBATCHQTY As String = "TOTALBATCHQTY"
  Public TOTALCASEEQUIVALENTS As String = "TOTALCASEEQUIVALENTS"
  Public TOTALDISCAMT As String = "TOTALDISCAMT"
  Public TOTALDISCPERCENT As String = "TOTALDISCPERCENT"
  Public TOTALEXCVAT As String = "TOTALEXCVAT"
  Public TOTALINCVAT As String = "TOTALINCVAT"
  Public TOTALITEMQTY As String = "TOTALITEMQTY"
  Public TOTALRECEIPTAMT As String = "TOTALRECEIPTAMT"
  Public TOTALVAT As String = "TOTALVAT"
  Public TOTALVOLUME As String = "TOTALVOLUME"
  Public TOTALWEIGHT As String = "TOTALWEIGHT"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  ''' <summary>
  ''' Names from here down don't follow the alphabetical order above, so search the whole module
  ''' before adding one, because declaring the same name twice in the module doesn't compile.
  ''' </summary>
  Public HASNEGATIVEMARGINLINE As String = "HASNEGATIVEMARGINLINE"
  Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
  Public ISWWAGENCY As String = "ISWWAGENCY"
  Public HASDISPATCHNOTE As String = "HASDISPATCHNOTE"
  Public WOOCOMMERCEID As String = "WOOCOMMERCEID"
  Public WOOCOMMERCENO As String = "WOOCOMMERCENO"
  Public INVOICEADDRESSID As String = "INVOICEADDRESSID"
  Public DELIVERYFIRSTNAME As String = "DELIVERYFIRSTNAME"
  Public DELIVERYLASTNAME As String = "DELIVERYLASTNAME"
  Public ISINCOMPLETE As String = "ISINCOMPLETE"
  Public WOOCOMMERCEERRORMESSAGE As String = "WOOCOMMERCEERRORMESSAGE"
  Public ISDUTYPAIDDISPATCHFROMBOND As String = "ISDUTYPAIDDISPATCHFROMBOND"
  Public ISDISPATCHTILBURYDUTYPAID As String = "ISDISPATCHTILBURYDUTYPAID"
  Public ISTILBURYDISPATCH As String = "ISTILBURYDISPATCH"
  Public ISDUTYONLY As String = "ISDUTYONLY"
  Public HASDELIVERYPRICE As String = "HASDELIVERYPRICE"
  Public HASLINEITEM As String = "HASLINEITEM"
  Public CALCDELIVERYCOST As String = "CALCDELIVERYCOST"
  Public DELIVERYMETHODID As String = "DELIVERYMETHODID"
  Public OVERRIDEDELIVERYCOST As String = "OVERRIDEDELIVERYCOST"
  Public ISDUTYONLYORBROKINGDUTYPAID As String = "ISDUTYONLYORBROKINGDUTYPAID"
  Public MARGININCLDELIVERYFLOORPERCENT As String = "MARGININCLDELIVERYFLOORPERCENT"
  Public MARGININCLDELIVERYPERCENT As String = "MARGININCLDELIVERYPERCENT"
  Public CLIENTBALANCE As String = "CLIENTBALANCE"
  Public CLIENTBALANCETRAFFICLIGHTID As String = "CLIENTBALANCETRAFFICLIGHTID"
  Public SALEBYUSERDISPLAYNAME As String = "SALEBYUSERDISPLAYNAME"
  Public SALEBYUSERINITIALS As String = "SALEBYUSERINITIALS"
  Public BONDEDPICKLISTREF As String = "BONDEDPICKLISTREF"
  Public HASRELATEDBONDEDPICKLIST As String = "HASRELATEDBONDEDPICKLIST"
  Public RELATEDPICKLISTID As String = "RELATEDPICKLISTID"
  Public ISCONFIRMEDDUTYONLY As String = "ISCONFIRMEDDUTYONLY"
  Public CLIENTPOREF As String = "CLIENTPOREF"
  Public DELIVERYADDRESSTEXT As String = "DELIVERYADDRESSTEXT"
  Public DELIVERYCONTACTNAME As String = "DELIVERYCONTACTNAME"
  Public DELIVERYCONTACTPHONE As String = "DELIVERYCONTACTPHONE"
  Public DELIVERYMETHODTEXT As String = "DELIVERYMETHODTEXT"
  Public OUTSTANDINGRECEIPTAMT As String = "OUTSTANDINGRECEIPTAMT"
  Public ADDEDTEXT As String = "ADDEDTEXT"
  Public CONFIRMEDTEXT As String = "CONFIRMEDTEXT"
  Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
  Public CANCELLEDTEXT As String = "CANCELLEDTEXT"
  Public ORDERCONTACTID As String = "ORDERCONTACTID"
  Public HASSTOCKRETURNCREDITLINEITEM As String = "HASSTOCKRETURNCREDITLINEITEM"
  Public ISALLDISPATCHED As String = "ISALLDISPATCHED"
  Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"
End Module

End Namespace
