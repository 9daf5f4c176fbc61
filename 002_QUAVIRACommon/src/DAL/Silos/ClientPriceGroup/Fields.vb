' Column names read from ClientPriceGroup rows, as ApplyLinq does when filtering.
Namespace DAL.Silos.ClientPriceGroup
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTPRICEGROUPID As String = "CLIENTPRICEGROUPID"
        Public CLIENTPRICEGROUPNAME As String = "CLIENTPRICEGROUPNAME"
    End Module
End Namespace
