' Holds the column-name strings for a product flag list, each field's value spelled exactly like
' the field itself, so callers can name a column without writing the literal text. The module has
' no methods and no logic.
Namespace DAL.Silos.Product_FlagList

   Public Module Fields

      ''' <summary>
      ''' These are public variables, not Const, so they are read at run time and an assignment
      ''' anywhere would change the name every caller sees.
      ''' </summary>
      Public COLOURID As String = "COLOURID"
      Public EXCISECODEID As String = "EXCISECODEID"
      Public HASSTOCK As String = "HASSTOCK"
      Public ISACTIVE As String = "ISACTIVE"
      Public ISAGENCY As String = "ISAGENCY"
      Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"
      Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
      Public ISFINEWINE As String = "ISFINEWINE"
      Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"
      Public ISNOTSELECTION As String = "ISNOTSELECTION"
      Public ISORGANIC As String = "ISORGANIC"
      Public ISPENDING As String = "ISPENDING"
      Public ISSPARKLING As String = "ISSPARKLING"
      Public ISVEGAN As String = "ISVEGAN"
      Public ISVEGETARIAN As String = "ISVEGETARIAN"
      Public ISVINDIES As String = "ISVINDIES"
      Public ISWEBALWAYS As String = "ISWEBALWAYS"
      Public ISWEBBONDED As String = "ISWEBBONDED"
      Public ISWEBDUTYPAID As String = "ISWEBDUTYPAID"
      Public ISWEBIFSTOCK As String = "ISWEBIFSTOCK"
      Public PRODUCERID As String = "PRODUCERID"
      Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
      Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
      Public PRODUCTID As String = "PRODUCTID"
      Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"
      Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
      Public PRODUCTTAGID As String = "PRODUCTTAGID"
      Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
      Public PRODUCTVARIETYID As String = "PRODUCTVARIETYID"
      Public SEARCHREGIONID As String = "SEARCHREGIONID"
      Public SUPPLIERID As String = "SUPPLIERID"
      Public VINTAGE As String = "VINTAGE"

   End Module

End Namespace
