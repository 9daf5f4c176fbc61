' Gives this silo's upper-case column keys as public string fields, each holding its own name.
Namespace DAL.Silos.Address_SalesOrderDelivery
    Public Module Fields
        ''' <summary>
        ''' These are fields, not constants, so the values can be reassigned at run time.
        ''' </summary>
        Public ADDRESS1 As String = "ADDRESS1"
        Public ADDRESS2 As String = "ADDRESS2"
        Public ADDRESS3 As String = "ADDRESS3"
        Public ADDRESSID As String = "ADDRESSID"
        Public COUNTRY As String = "COUNTRY"
        Public COUNTY As String = "COUNTY"
        Public ISMAINDELIVERYADDRESS As String = "ISMAINDELIVERYADDRESS"
        Public ISMAININVOICEADDRESS As String = "ISMAININVOICEADDRESS"
        Public POSTCODE As String = "POSTCODE"
        Public POSTCODEURL As String = "POSTCODEURL"
        Public SALESORDERID As String = "SALESORDERID"
        Public TOWN As String = "TOWN"
    End Module
End Namespace
