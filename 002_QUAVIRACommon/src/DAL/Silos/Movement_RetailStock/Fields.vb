' Holds the retail stock movement column names as shared string fields, each set to text identical
' to its own member name, so reading a member always yields exactly that name. The members cover
' product flags, prices, identifiers, net stock quantities, descriptive names, and a product
' strength with separate minimum and maximum names beside it.
Namespace DAL.Silos.Movement_RetailStock
''' <summary>
''' These are Public fields of a Module rather than Const values. They can be read without naming
''' the module wherever the namespace is imported, and assigning to one changes the text every later
''' reader gets.
''' </summary>
Public Module Fields
	public BONDEDPRICE As System.String = "BONDEDPRICE"
	public COLOURID As System.String = "COLOURID"
	public HASSTOCK As System.String = "HASSTOCK"
	public ISACTIVE As System.String = "ISACTIVE"
	public ISBIODYNAMIC As System.String = "ISBIODYNAMIC"
	public ISFINEWINE As System.String = "ISFINEWINE"
	public ISORGANIC As System.String = "ISORGANIC"
	public ISSPARKLING As System.String = "ISSPARKLING"
	public ITEMCOSTPRICE As System.String = "ITEMCOSTPRICE"
	public MARGINPERCENT As System.String = "MARGINPERCENT"
	public PRODUCERID As System.String = "PRODUCERID"
	public PRODUCTCATEGORYID As System.String = "PRODUCTCATEGORYID"
	public PRODUCTFULLNAME As System.String = "PRODUCTFULLNAME"
	public PRODUCTID As System.String = "PRODUCTID"
	public PRODUCTSUBCATEGORYID As System.String = "PRODUCTSUBCATEGORYID"
	public PRODUCTTAGID As System.String = "PRODUCTTAGID"
	public PRODUCTTYPEID As System.String = "PRODUCTTYPEID"
	public PRODUCTVARIETYID As System.String = "PRODUCTVARIETYID"
	public RETAILPRICE As System.String = "RETAILPRICE"
	public RETAILPRICEEXCVAT As System.String = "RETAILPRICEEXCVAT"
	public SEARCHREGIONID As System.String = "SEARCHREGIONID"
	public SUPPLIERID As System.String = "SUPPLIERID"
	public UNITSTOCKLOCATIONNAME As System.String = "UNITSTOCKLOCATIONNAME"
	public VINTAGE As System.String = "VINTAGE"
	public ISVEGAN As System.String = "ISVEGAN"
	public ISVEGETARIAN As System.String = "ISVEGETARIAN"
	''' <summary>
	''' ISAGENCYORVINDIES and ISNOTAGENCYANDNOTVINDIES are names in their own right, not built from
	''' ISAGENCY and ISVINDIES here, so a change to one of those strings leaves the combined names
	''' untouched.
	''' </summary>
	public ISAGENCY As System.String = "ISAGENCY"
	public ISVINDIES As System.String = "ISVINDIES"
	public ISAGENCYORVINDIES As System.String = "ISAGENCYORVINDIES"
	public ISNOTAGENCYANDNOTVINDIES As System.String = "ISNOTAGENCYANDNOTVINDIES"
	''' <summary>
	''' Net stock quantity names, one per prefix, plus TOTALNETSTOCKQTY and UNITNETSTOCKQTY. The
	''' bonded and duty-paid totals further down (TOTALBONDEDSTOCKQTY, TOTALDUTYPAIDSTOCKQTY) are
	''' different names and are not derived from these.
	''' </summary>
	public BOANETSTOCKQTY As System.String = "BOANETSTOCKQTY"
	public EDINNETSTOCKQTY As System.String = "EDINNETSTOCKQTY"
	public INVNETSTOCKQTY As System.String = "INVNETSTOCKQTY"
	public OTHERDUTYPAIDNETSTOCKQTY As System.String = "OTHERDUTYPAIDNETSTOCKQTY"
	public TOTALNETSTOCKQTY As System.String = "TOTALNETSTOCKQTY"
	public UNITNETSTOCKQTY As System.String = "UNITNETSTOCKQTY"
	public OTHERBONDEDNETSTOCKQTY As System.String = "OTHERBONDEDNETSTOCKQTY"
	public TILBURYBONDEDNETSTOCKQTY As System.String = "TILBURYBONDEDNETSTOCKQTY"
	public TILBURYDUTYPAIDNETSTOCKQTY As System.String = "TILBURYDUTYPAIDNETSTOCKQTY"
	public COLOURNAME As System.String = "COLOURNAME"
	public PRODUCTCATEGORYNAME As System.String = "PRODUCTCATEGORYNAME"
	public PRODUCTSUBCATEGORYNAME As System.String = "PRODUCTSUBCATEGORYNAME"
	public PRODUCTTYPENAME As System.String = "PRODUCTTYPENAME"
	public CONTINENTNAME As System.String = "CONTINENTNAME"
	public COUNTRYNAME As System.String = "COUNTRYNAME"
	public SUBREGIONNAME As System.String = "SUBREGIONNAME"
	public SUBSUBREGIONNAME As System.String = "SUBSUBREGIONNAME"
	public PARENTREGIONNAME As System.String = "PARENTREGIONNAME"
	public TOTALBONDEDSTOCKQTY As System.String = "TOTALBONDEDSTOCKQTY"
	public TOTALDUTYPAIDSTOCKQTY As System.String = "TOTALDUTYPAIDSTOCKQTY"
	public PRODUCTSTRENGTH As System.String = "PRODUCTSTRENGTH"
	''' <summary>
	''' The minimum and maximum are their own names, distinct from PRODUCTSTRENGTH, so a match on
	''' one string never matches the others.
	''' </summary>
	public MAXPRODUCTSTRENGTH As System.String = "MAXPRODUCTSTRENGTH"
	public MINPRODUCTSTRENGTH As System.String = "MINPRODUCTSTRENGTH"
End Module
End Namespace
