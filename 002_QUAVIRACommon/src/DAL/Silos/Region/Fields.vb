' Column names used by the Region row filter in CacheItem and by code reading region rows, so each
' name is written in one place. These are Public fields, not constants, so any code can reassign a
' name and thereby change every lookup that uses it.
Namespace DAL.Silos.Region
Public Module Fields
    Public COUNTCHILDREGION As String = "COUNTCHILDREGION"
    Public PARENTREGIONID As String = "PARENTREGIONID"
    Public PARENTREGIONNAME As String = "PARENTREGIONNAME"
    Public REGIONCODE As String = "REGIONCODE"
    Public REGIONID As String = "REGIONID"
    Public REGIONNAME As String = "REGIONNAME"
    Public REGIONTYPEID As String = "REGIONTYPEID"
    Public REGIONTYPENAME As String = "REGIONTYPENAME"
    Public CANADDCHILDREGION As String = "CANADDCHILDREGION"
    Public CANNAVBACK As String = "CANNAVBACK"
    Public CANNAVTOCHILDREGION As String = "CANNAVTOCHILDREGION"
    Public CONTINENTREGIONID As String = "CONTINENTREGIONID"
    Public COUNTRYREGIONID As String = "COUNTRYREGIONID"
    Public REGIONREGIONID As String = "REGIONREGIONID"
    Public SUBREGIONREGIONID As String = "SUBREGIONREGIONID"
    Public CHILDREGIONTYPEID As String = "CHILDREGIONTYPEID"
    Public CHILDREGIONTYPENAME As String = "CHILDREGIONTYPENAME"
End Module
End Namespace
