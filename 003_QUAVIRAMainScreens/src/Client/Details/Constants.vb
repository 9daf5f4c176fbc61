' Keys for five tabs, three grids, header buttons, and add and edit buttons grouped by tab. Add
' keys begin with the tab name and edit keys with the grid name, for example
' ADDRESS_ADDADDRESS_CLIENTBUTTON and ADDRESSGRID_EDITADDRESS_CLIENTBUTTON.
Namespace Client.Details

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_ACCOUNTDETAILS As String = "AccountDetails"
    Public Const TAB_ADDRESS As String = "Address"
    Public Const TAB_CONTACT As String = "Contact"
    Public Const TAB_CONTACTLOG As String = "ContactLog"

#End Region

#Region " Controls "

    ''' <summary>
    ''' Grid values are Pascal-case like the tab values, while button values are upper-case, so no
    ''' tab, grid or button here shares a string.
    ''' </summary>
    Public Const ADDRESSGRID As String = "AddressGrid"
    Public Const CONTACTGRID As String = "ContactGrid"
    Public Const CONTACTLOGGRID As String = "ContactLogGrid"

#End Region

#Region " Buttons "

    ''' <summary>
    ''' ADDCLIENTBUTTON has the same value as in Client.List.
    ''' </summary>
    Public Const ADDCLIENTBUTTON As String = "ADDCLIENTBUTTON"
    Public Const DELETEBUTTON As String = "DELETEBUTTON"
    Public Const VIEWSALESORDERLINE_SALESANALYSISBUTTON As String = "VIEWSALESORDERLINE_SALESANALYSISBUTTON"

    Public Const ADDRESS_ADDADDRESS_CLIENTBUTTON As String = "ADDRESS_ADDADDRESS_CLIENTBUTTON"
    Public Const ADDRESSGRID_EDITADDRESS_CLIENTBUTTON As String = "ADDRESSGRID_EDITADDRESS_CLIENTBUTTON"

    Public Const CONTACT_ADDCONTACTBUTTON As String = "CONTACT_ADDCONTACTBUTTON"
    Public Const CONTACTGRID_EDITCONTACTBUTTON As String = "CONTACTGRID_EDITCONTACTBUTTON"

    Public Const CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON As String = "CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON"
    Public Const CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON As String = "CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON"

#End Region

End Module

End Namespace
