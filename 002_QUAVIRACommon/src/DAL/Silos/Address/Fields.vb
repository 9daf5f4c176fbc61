' Column names for address rows, kept as strings so callers can look up fields by name instead of
' typing literals; each value is the same text as its field name.
Namespace DAL.Silos.Address

Public Module Fields
    Public ADDRESS1 As String = "ADDRESS1"
    Public ADDRESS2 As String = "ADDRESS2"
    Public ADDRESS3 As String = "ADDRESS3"
    Public ADDRESSID As String = "ADDRESSID"
    Public COUNTRY As String = "COUNTRY"
    Public COUNTY As String = "COUNTY"
    Public POSTCODE As String = "POSTCODE"
    Public POSTCODEURL As String = "POSTCODEURL"
    Public TOWN As String = "TOWN"
    Public CLIENTID As String = "CLIENTID"
    Public ISMAINDELIVERYADDRESS As String = "ISMAINDELIVERYADDRESS"
    Public ISMAININVOICEADDRESS As String = "ISMAININVOICEADDRESS"
End Module

End Namespace
