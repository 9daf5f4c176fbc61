' Names the columns of a pick-list-item row, each string's value matching its own field name, so
' code reading rows or filtering them refers to a column through one shared name rather than
' repeating the text.
Namespace DAL.Silos.PickListItem
    Public Module Fields
        Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
        Public AVAILABLEPICKINGQTY As String = "AVAILABLEPICKINGQTY"
        Public FROMSTOCKLOCATIONNAME As String = "FROMSTOCKLOCATIONNAME"
        Public FROMSTOCKQTY As String = "FROMSTOCKQTY"
        ''' <summary>
        ''' CacheItem.ApplyLinq reads this and the other flag columns as Boolean and the ID columns
        ''' as Integer?, so each column in MasterData must hold that type.
        ''' </summary>
        Public HASSTOCK As String = "HASSTOCK"
        Public ISBIODYNAMIC As String = "ISBIODYNAMIC"
        Public ISFINEWINE As String = "ISFINEWINE"
        Public ISNOTZERO As String = "ISNOTZERO"
        Public ISORGANIC As String = "ISORGANIC"
        Public ISSPARKLING As String = "ISSPARKLING"
        Public NOTES As String = "NOTES"
        Public PICKLISTID As String = "PICKLISTID"
        Public PICKLISTITEMID As String = "PICKLISTITEMID"
        Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"
        Public PRODUCTTYPEID As String = "PRODUCTTYPEID"
        Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
        Public SUGGESTEDQTY As String = "SUGGESTEDQTY"
        Public TOMINTARGETQTY As String = "TOMINTARGETQTY"
        Public TOSTOCKQTY As String = "TOSTOCKQTY"
        Public ISVEGAN As String = "ISVEGAN"
        Public ISVEGETARIAN As String = "ISVEGETARIAN"
        Public COMPOSITETOSTOCKLOCATIONNAME As String = "COMPOSITETOSTOCKLOCATIONNAME"
    End Module
End Namespace
