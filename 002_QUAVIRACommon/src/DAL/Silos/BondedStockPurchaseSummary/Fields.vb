Namespace DAL.Silos.BondedStockPurchaseSummary
    
    ''' <summary>
    ''' Column names of the purchase summary data. Each value equals its member name, and rows are
    ''' read by these strings, so a value must match the column the data source returns. These are
    ''' Public variables, not constants: assigning one changes the name for every caller.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' Each field starts with its own name as a string literal. Renaming a member without
        ''' editing its string keeps the old column name. Editing only the string changes which
        ''' column every reader of that member reads.
        ''' </summary>
        Public BATCHCOSTPRICE As String = "BATCHCOSTPRICE"

        Public BATCHSELLINGPRICE As String = "BATCHSELLINGPRICE"

        Public BATCHSIZE As String = "BATCHSIZE"

        Public COLOURID As String = "COLOURID"

        Public CURRENCYCODE As String = "CURRENCYCODE"

        Public CURRENTDUTYPAIDQTY As String = "CURRENTDUTYPAIDQTY"

        Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"

        Public CURRENTSTOCKVALUE As String = "CURRENTSTOCKVALUE"

        Public DUTYPAIDREDEMPTIONQTY As String = "DUTYPAIDREDEMPTIONQTY"

        Public DUTYUNPAIDQTY As String = "DUTYUNPAIDQTY"

        ''' <summary>
        ''' FILTERREGIONID and FILTERVARIETYID are column names of their own, and nothing in this
        ''' module links them to any other field.
        ''' </summary>
        Public FILTERREGIONID As String = "FILTERREGIONID"

        Public FILTERVARIETYID As String = "FILTERVARIETYID"

        Public ISBIODYNAMIC As String = "ISBIODYNAMIC"

        Public ISFINEWINE As String = "ISFINEWINE"

        Public ISORGANIC As String = "ISORGANIC"

        Public ISSPARKLING As String = "ISSPARKLING"

        Public ITEMSELLINGPRICE As String = "ITEMSELLINGPRICE"

        Public LOCATIONID As String = "LOCATIONID"

        Public LOCATIONNAME As String = "LOCATIONNAME"

        Public ORDERDATETIME As String = "ORDERDATETIME"

        Public ORIGINALPURCHASEQTY As String = "ORIGINALPURCHASEQTY"

        Public PRODUCERID As String = "PRODUCERID"

        Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"

        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"

        Public PRODUCTID As String = "PRODUCTID"

        Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"

        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"

        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"

        Public PRODUCTVOLUME As String = "PRODUCTVOLUME"

        Public PURCHASEORDERID As String = "PURCHASEORDERID"

        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"

        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"

        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"

        Public ROTATIONNO As String = "ROTATIONNO"

        Public SUPPLIERID As String = "SUPPLIERID"

        Public SUPPLIERNAME As String = "SUPPLIERNAME"

        Public VINTAGE As String = "VINTAGE"

        ''' <summary>
        ''' From here on the members are not in alphabetical order, which has no effect because each
        ''' field is reached only by its name.
        ''' </summary>
        Public ISVEGAN As String = "ISVEGAN"

        Public ISVEGETARIAN As String = "ISVEGETARIAN"

        Public ISAGENCY As String = "ISAGENCY"

        Public ISVINDIES As String = "ISVINDIES"

        ''' <summary>
        ''' ISAGENCYORVINDIES and ISNOTAGENCYANDNOTVINDIES are separate column names, and this
        ''' module does not derive them from ISAGENCY and ISVINDIES, so their values come only from
        ''' the data source.
        ''' </summary>
        Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"

        Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"

        Public DUTYPAIDSALEFROMBONDQTY As String = "DUTYPAIDSALEFROMBONDQTY"

        ''' <summary>
        ''' Like ISNONZEROSTOCK below, NETBONDEDSALEQTY is only a name here, and no quantity is
        ''' computed from the other quantity fields in this module.
        ''' </summary>
        Public NETBONDEDSALEQTY As String = "NETBONDEDSALEQTY"

        Public PRODUCTPRICEID As String = "PRODUCTPRICEID"

        Public PRODUCERNAME As String = "PRODUCERNAME"

        Public ISNONZEROSTOCK As String = "ISNONZEROSTOCK"

        ''' <summary>
        ''' A field added after this one needs no other change in this module, since nothing here
        ''' enumerates or counts the members.
        ''' </summary>
        Public PURCHASESTOCKRETURNQTY As String = "PURCHASESTOCKRETURNQTY"

    End Module

End Namespace
