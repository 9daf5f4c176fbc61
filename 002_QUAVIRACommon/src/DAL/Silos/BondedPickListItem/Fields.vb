' Maps each bonded pick list item column to a string holding the same upper-case name, so code in
' this namespace can refer to data columns through these members instead of literals. The values
' are plain text and must match the column names in the returned data, or a by-name row lookup
' will not find the column.
Namespace DAL.Silos.BondedPickListItem

    Public Module Fields
        Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
        Public BONDEDPICKLISTID As String = "BONDEDPICKLISTID"
        Public BONDEDPICKLISTITEMID As String = "BONDEDPICKLISTITEMID"
        Public BOTTLINGCOSTEXCVAT As String = "BOTTLINGCOSTEXCVAT"
        Public FROMROTATIONNO As String = "FROMROTATIONNO"
        Public FROMSTOCKLOCATIONID As String = "FROMSTOCKLOCATIONID"
        Public ISCONFIRMED As String = "ISCONFIRMED"
        Public MISCCOSTEXCVAT As String = "MISCCOSTEXCVAT"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public TOITEMQTY As String = "TOITEMQTY"
        Public TOPRODUCTID As String = "TOPRODUCTID"
        Public TOROTATIONNO As String = "TOROTATIONNO"
        Public TOSTOCKLOCATIONID As String = "TOSTOCKLOCATIONID"
        Public NOTES As String = "NOTES"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
    End Module
End Namespace
