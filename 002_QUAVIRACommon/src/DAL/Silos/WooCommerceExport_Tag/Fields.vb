' Holds column-name constants for the tag export, and NameOf sets each field to its own name, so
' TAGID holds "TAGID".
Namespace DAL.Silos.WooCommerceExport_Tag
  Public Module Fields

    Public ISADD As String = NameOf(ISADD)
    Public ISUPDATE As String = NameOf(ISUPDATE)
    Public TAGID As String = NameOf(TAGID)
    Public TAGNAME As String = NameOf(TAGNAME)
    Public WOOCOMMERCETAGID As String = NameOf(WOOCOMMERCETAGID)
    Public PREVTAGNAME As String = NameOf(PREVTAGNAME)

  End Module
End Namespace
