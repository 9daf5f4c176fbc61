Namespace DAL.Silos.BondedStockSaleSummary_List

    ''' <summary>
    ''' Column names of the summary rows, looked up by name on result DataRows. Each value must
    ''' equal a column the procedure returns, or the row lookup throws.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each value repeats its own name, so renaming a field without changing its string leaves
        ''' lookups pointing at the old column.
        ''' </summary>
        Public BATCHSIZE As String = "BATCHSIZE"
        ''' <summary>
        ''' These are ordinary module-level variables rather than Const, so any value assigned at
        ''' run time changes the column that every later lookup in the program reads. DataRow
        ''' lookups by column name ignore case unless two columns differ only in case, so these
        ''' upper-case strings match however the procedure cases its columns.
        ''' </summary>
        Public BONDEDSALEREDEMPTIONQTY As String = "BONDEDSALEREDEMPTIONQTY"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public COLOURID As String = "COLOURID"
        Public CURRENTSALEDUTYPAIDQTY As String = "CURRENTSALEDUTYPAIDQTY"
        Public CURRENTSTOCKPRICE As String = "CURRENTSTOCKPRICE"
        Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"
        Public DUTYPAIDSALEREDEMPTIONQTY As String = "DUTYPAIDSALEREDEMPTIONQTY"
        Public FILTERREGIONID As String = "FILTERREGIONID"
        Public FILTERVARIETYID As String = "FILTERVARIETYID"
        Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
        Public ISFINEWINE As String = "ISFINEWINE"
        Public ISORGANIC As String = "ISORGANIC"
        Public ISSPARKLING As String = "ISSPARKLING"
        Public ITEMPRICE As String = "ITEMPRICE"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public ORIGINALPURCHASEQTY As String = "ORIGINALPURCHASEQTY"
        Public ORIGINALSALEQTY As String = "ORIGINALSALEQTY"
        Public PRODUCERID As String = "PRODUCERID"
        Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
        Public PURCHASEORDERDATETIME As String = "PURCHASEORDERDATETIME"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
        Public ROTATIONNO As String = "ROTATIONNO"
        Public SALEDUTYUNPAIDQTY As String = "SALEDUTYUNPAIDQTY"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
        Public SALESORDERNO As String = "SALESORDERNO"

        ''' <summary>
        ''' The positive and the negated form are kept as two separate column names. Neither is
        ''' computed from the other here, so renaming or dropping one affects only lookups by that
        ''' name.
        ''' </summary>
        Public ISNOTWWAGENCY As String = "ISNOTWWAGENCY"
        Public ISWWAGENCY As String = "ISWWAGENCY"

        ''' <summary>
        ''' ISVEGAN and ISVEGETARIAN are distinct columns, and a lookup on either one reads only
        ''' that column.
        ''' </summary>
        Public ISVEGAN As String = "ISVEGAN"
        Public ISVEGETARIAN As String = "ISVEGETARIAN"

        ''' <summary>
        ''' Like the pair above, ISWOOCOMMERCE and ISNOTWOOCOMMERCE are two independent names, each
        ''' needing its own column.
        ''' </summary>
        Public ISNOTWOOCOMMERCE As String = "ISNOTWOOCOMMERCE"
        Public ISWOOCOMMERCE As String = "ISWOOCOMMERCE"

        ''' <summary>
        ''' This value is read from the same summary rows as the flags above.
        ''' </summary>
        Public KEYCONTACTEMAILADDRESS As String = "KEYCONTACTEMAILADDRESS"

        ''' <summary>
        ''' ISNONZEROSTOCK follows the same rule: reading a row by this name throws if the column is
        ''' absent.
        ''' </summary>
        Public ISNONZEROSTOCK As String = "ISNONZEROSTOCK"

    End Module

End Namespace
