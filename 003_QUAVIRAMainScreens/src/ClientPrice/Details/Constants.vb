' Keys for one tab and two grids, plus add, generate, export and delete buttons. Its tab key is
' ClientPrice rather than Main.
Namespace ClientPrice.Details

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "
    Public Const TAB_CLIENTPRICE As String = "ClientPrice"

#End Region

#Region " Controls "

    Public Const CLIENTPRICEGRID As String = "ClientPriceGrid"
    Public Const CLIENTPRICE_INTERNALGRID As String = "ClientPrice_InternalGrid"

#End Region

#Region " Buttons "

    Public Const ADDCLIENTPRICEBUTTON As String = "ADDCLIENTPRICEBUTTON"
    Public Const ADDSALESORDER_GENERATEBUTTON As String = "ADDSALESORDER_GENERATEBUTTON"

    Public Const EXPORTCLIENTPRICE_CLIENTREPORTBUTTON As String = "EXPORTCLIENTPRICE_CLIENTREPORTBUTTON"
    ''' <summary>
    ''' The client and internal exports are separate keys, paralleling the two grid keys
    ''' CLIENTPRICEGRID and CLIENTPRICE_INTERNALGRID.
    ''' </summary>
    Public Const EXPORTCLIENTPRICE_INTERNALREPORTBUTTON As String = "EXPORTCLIENTPRICE_INTERNALREPORTBUTTON"

    Public Const CLIENTPRICEGRID_DELETEBUTTON As String = "CLIENTPRICEGRID_DELETEBUTTON"

#End Region

End Module

End Namespace
