' String keys for the supplier details screen: three tab keys, two grid keys with mixed-case
' values, a delete button key, and button keys for the address, contacts and contact log.
Namespace Supplier.Details

    Module Constants
        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_CONTACT As String = "Contact"
        Public Const TAB_CONTACTLOG As String = "ContactLog"

        Public Const CONTACTGRID As String = "ContactGrid"
        Public Const CONTACTLOGGRID As String = "ContactLogGrid"

        Public Const DELETEBUTTON As String = "DELETEBUTTON"

        ''' <summary>
        ''' Each button key's prefix matches a tab or grid constant above: MAIN_, CONTACT_ and
        ''' CONTACTLOG_ match the tabs, and CONTACTGRID_ and CONTACTLOGGRID_ match the grids.
        ''' </summary>
        Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"
        Public Const CONTACT_ADDCONTACT_SUPPLIERBUTTON As String = "CONTACT_ADDCONTACT_SUPPLIERBUTTON"
        Public Const CONTACTGRID_EDITCONTACT_SUPPLIERBUTTON As String = "CONTACTGRID_EDITCONTACT_SUPPLIERBUTTON"
        Public Const CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON As String = "CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON"
        Public Const CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON As String = "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON"
    End Module

End Namespace
