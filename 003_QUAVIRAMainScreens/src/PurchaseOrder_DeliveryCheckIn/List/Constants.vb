' String keys for a list screen with two tabs, one grid, filter data and four buttons, three of
' which carry the GRID_ prefix. Button key text always equals the constant name.
Namespace PurchaseOrder_DeliveryCheckIn.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' The second tab key; its text is mixed case, unlike the upper-case button keys.
    ''' </summary>
    Public Const TAB_DELIVERYCHECKINREPORT As String = "DeliveryCheckInReport"

    ''' <summary>
    ''' Same text as TAB_GRID, so a lookup by value alone sees one key for both.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDPURCHASEORDER_DELIVERYCHECKINMULTIBUTTON As String = "ADDPURCHASEORDER_DELIVERYCHECKINMULTIBUTTON"

    Public Const GRID_VIEWPURCHASEORDER_DELIVERYBUTTON As String = "GRID_VIEWPURCHASEORDER_DELIVERYBUTTON"

    Public Const GRID_EDITPURCHASEORDER_DELIVERYCHECKINBUTTON As String = "GRID_EDITPURCHASEORDER_DELIVERYCHECKINBUTTON"
    Public Const GRID_EDITPURCHASEORDERLINE_DELIVERYCHECKINBUTTON As String = "GRID_EDITPURCHASEORDERLINE_DELIVERYCHECKINBUTTON"

End Module
End Namespace
