Namespace DAL.Silos.BondedPickListItem_List

    ''' <summary>
    ''' Column names for list rows. ApplyLinq reads HASSTOCK and ISNOTZERO as Boolean, and
    ''' PRODUCERID, PRODUCTID, PURCHASEORDERNO and SUPPLIERID as nullable Integer. The procedure
    ''' must return these columns with those types, or row.Field throws. These are Public fields and
    ''' can be reassigned.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Holds one shared string per result column, each set to its own name, so code can look up
        ''' a row's column through a field instead of a literal. Because the module is shared and
        ''' the fields are not constants, any reassignment changes the name that every later lookup
        ''' in the process uses.
        ''' </summary>
        Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
        Public AVAILABLEPICKQTY As String = "AVAILABLEPICKQTY"
        Public BATCHPRICE As String = "BATCHPRICE"
        Public BATCHQTY As String = "BATCHQTY"
        Public BATCHSIZE As String = "BATCHSIZE"
        Public BONDEDPICKLISTID As String = "BONDEDPICKLISTID"
        Public BONDEDPICKLISTITEMID As String = "BONDEDPICKLISTITEMID"
        Public BOTTLINGCOSTEXCVAT As String = "BOTTLINGCOSTEXCVAT"
        Public DUTYPAIDITEMQTY As String = "DUTYPAIDITEMQTY"
        Public DUTYUNPAIDITEMQTY As String = "DUTYUNPAIDITEMQTY"
        Public FROMROTATIONNO As String = "FROMROTATIONNO"
        Public FROMSTOCKLOCATIONID As String = "FROMSTOCKLOCATIONID"
        ''' <summary>
        ''' HASSTOCK and ISNOTZERO are the flag columns read as plain Boolean, so a DBNull or a
        ''' non-Boolean value in either makes row.Field throw for that row.
        ''' </summary>
        Public HASSTOCK As String = "HASSTOCK"
        Public ISNOTZERO As String = "ISNOTZERO"
        Public ITEMPRICE As String = "ITEMPRICE"
        Public MISCCOSTEXCVAT As String = "MISCCOSTEXCVAT"
        Public NOTES As String = "NOTES"
        ''' <summary>
        ''' PRODUCERID, PRODUCTID, PURCHASEORDERNO and SUPPLIERID are read as nullable Integer, so a
        ''' DBNull in these columns comes back as Nothing rather than throwing.
        ''' </summary>
        Public PRODUCERID As String = "PRODUCERID"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTSTRENGTH As String = "PRODUCTSTRENGTH"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public TOITEMQTY As String = "TOITEMQTY"
        Public TOPRODUCTFULLNAME As String = "TOPRODUCTFULLNAME"
        Public TOPRODUCTID As String = "TOPRODUCTID"
        Public TOROTATIONNO As String = "TOROTATIONNO"
        Public TOSTOCKLOCATIONID As String = "TOSTOCKLOCATIONID"
        Public TOSTOCKLOCATIONNAME As String = "TOSTOCKLOCATIONNAME"
        Public TOTALSTOCKPRICE As String = "TOTALSTOCKPRICE"
        ''' <summary>
        ''' These two names come after the alphabetical run above. Their place in the module has no
        ''' effect on column matching, which goes by name alone.
        ''' </summary>
        Public CLIENTPOREF As String = "CLIENTPOREF"
        Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
    End Module
End Namespace
