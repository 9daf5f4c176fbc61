Namespace DAL.Silos.Movement

    ''' <summary>
    ''' Column names of the movement data in MasterData. ApplyLinq reads eleven of them by these
    ''' strings, and DataRow.Field throws if a name matches no column.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' These are writable fields, not constants. Reassigning one changes the lookup for every
        ''' user of the module.
        ''' </summary>
        Public ADDEDBYUID As String = "ADDEDBYUID"

        ''' <summary>
        ''' Each string here equals its own field name, so renaming a field leaves the looked-up
        ''' column unchanged, while editing a string changes which column every reader of that field
        ''' looks for.
        ''' </summary>
        Public BONDEDPICKLISTID As String = "BONDEDPICKLISTID"

        Public BUYINGCLIENTNAME As String = "BUYINGCLIENTNAME"

        Public CLIENTID As String = "CLIENTID"

        Public CLIENTNAME As String = "CLIENTNAME"

        ''' <summary>
        ''' The HAS names sit beside matching ID names, such as HASPICKLIST with PICKLISTID and
        ''' HASSALESORDER with SALESORDERID; changing one name of a pair leaves the other as it was.
        ''' </summary>
        Public HASBONDEDPICKLIST As String = "HASBONDEDPICKLIST"

        Public HASPICKLIST As String = "HASPICKLIST"

        Public HASPURCHASEORDER As String = "HASPURCHASEORDER"

        Public HASSALESORDER As String = "HASSALESORDER"

        Public ISCURRENT As String = "ISCURRENT"

        Public ISOURSTOCK As String = "ISOURSTOCK"

        Public ITEMQTY As String = "ITEMQTY"

        Public LOCATIONID As String = "LOCATIONID"

        Public LOCATIONNAME As String = "LOCATIONNAME"

        Public MOVEMENTDATETIME As String = "MOVEMENTDATETIME"

        Public MOVEMENTID As String = "MOVEMENTID"

        Public MOVEMENTTYPEID As String = "MOVEMENTTYPEID"

        Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"

        Public NOTES As String = "NOTES"

        Public PICKLISTID As String = "PICKLISTID"

        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"

        Public PRODUCTID As String = "PRODUCTID"

        Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"

        Public PURCHASEORDERID As String = "PURCHASEORDERID"

        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"

        Public ROTATIONNO As String = "ROTATIONNO"

        Public SALESORDERID As String = "SALESORDERID"

        Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"

        Public SHORTNOTES As String = "SHORTNOTES"

        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"

        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"

        Public STOCKTYPEID As String = "STOCKTYPEID"

        Public STOCKTYPENAME As String = "STOCKTYPENAME"

        ''' <summary>
        ''' The fields are not in alphabetical order; the three credit sales order names come after
        ''' STOCKTYPENAME, so find a field by name rather than by position.
        ''' </summary>
        Public CREDITSALESORDERID As String = "CREDITSALESORDERID"

        Public CREDITSALESORDERNOTEXT As String = "CREDITSALESORDERNOTEXT"

        Public HASCREDITSALESORDER As String = "HASCREDITSALESORDER"

        ''' <summary>
        ''' The PurchaseOrderNo filter matches this column, not PURCHASEORDERID.
        ''' </summary>
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"

        Public STOCKTAKEID As String = "STOCKTAKEID"

        Public ISSTOCKTAKECORRECTIONORCOUNT As String = "ISSTOCKTAKECORRECTIONORCOUNT"

        Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"

        Public BONDEDPICKLISTREF As String = "BONDEDPICKLISTREF"

        Public PICKLISTREF As String = "PICKLISTREF"

        Public PRODUCERNAME As String = "PRODUCERNAME"

        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"

        ''' <summary>
        ''' A name added here is only a string, and nothing in this module checks it against the
        ''' columns of any table.
        ''' </summary>
        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"

    End Module

End Namespace
