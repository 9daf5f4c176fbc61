' Column names for the Address_List result rows, each string spelled the same as its member name.
Namespace DAL.Silos.Address_List
Public Module Fields

    Public ADDRESSID As String = "ADDRESSID"
    Public CLIENTID As String = "CLIENTID"
    Public ISMAINDELIVERYADDRESS As String = "ISMAINDELIVERYADDRESS"
    Public ISMAININVOICEADDRESS As String = "ISMAININVOICEADDRESS"
    Public FULLADDRESS As String = "FULLADDRESS"

End Module
End Namespace
