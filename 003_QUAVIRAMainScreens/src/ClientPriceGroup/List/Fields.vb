' Declares the controls and grid layout of a list screen for client price groups, shown to users
' as "Exception Groups". The screen has header labels, a collapsible filter panel with Filter and
' Clear buttons, two filters, one tab holding a grid, and an Add Group button. The constructor
' first assigns permission types and security groups to the controls, then fills the shared column
' properties of Grid_Columns. Only after that does it build the Grid from that type and wrap
' GridTab in the tab strip. Because the column properties are Shared, each new instance overwrites
' them for every instance.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientPriceGroup.List

Public Class Fields
    Implements IFields
#Region "Fields"

    ''' <summary>
    ''' Kept from the constructor; its only use here is passing it to the tab strip's custom key
    ''' handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Nullable screen identifier, initialised to 281 for each instance and writable from outside.
    ''' </summary>
    Public Property AppScreenID As Integer? = 281

#Region "Generated Controls"

#Region "Header Panel"
    Public Property HeaderPanelTitleLabel As Label = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Exception Groups"} Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow} Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The initializer runs once per instance, so the caption (for example "display name - role")
    ''' reflects whoever WFSV.CurrentUser was at construction and does not follow later changes.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight} Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Filter Panel"
    ' Expanded Filter Controls
    Public Property FilterPanelExpandedFilterLabel As Label = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
    'Collapsed Filter Controls
    Public Property FilterPanelCollapsedFilterLabel As Label = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
    ' Buttons
    Public Property FilterPanelCollapseButton As Button = New Button With {.Caption = "<<", .Height = 29}
    Public Property FilterPanelExpandButton As Button = New Button With {.Caption = ">>", .Height = 29}
    Public Property FilterPanelFilterButton As Button = New Button With {.Caption = "&Filter", .Height = 29}
    Public Property FilterPanelClearButton As Button = New Button With {.Caption = "C&lear", .Height = 29}
    ''' <summary>
    ''' Starts with an empty caption in a bold 8-point font; nothing in this class sets its text.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))}
#End Region

#Region "Tabstrip"
    ''' <summary>
    ''' Stays Nothing until the end of the constructor, where it is built around GridTab.
    ''' </summary>
    Public Property Tabs As TabStrip
#End Region

#Region "Grid Tab"
    ''' <summary>
    ''' The name "Grid" is the key the tab strip later receives as DefaultTabKey, so renaming one
    ''' without the other breaks that link.
    ''' </summary>
    Public Property GridTab As Tab = New Tab With {.Name = "Grid", .Caption = "Exception Groups"}
#End Region

#Region "Grid"
    ''' <summary>
    ''' Gets the "Product Prices" security group in the constructor, the same group as the tab and
    ''' the grid.
    ''' </summary>
    Public Property AddClientPriceGroupButton As Button = New Button With {.Caption = "&Add Group", .Name = "AddClientPriceGroup", .Height = 29, .IsDataAction = True}
#End Region

#Region "Filters"
    ''' <summary>
    ''' Flagged with IsFilter; its permission type is set to Design in the constructor.
    ''' </summary>
    Public Property ClientPriceGroupIDFilterComboBox As ComboBox = New ComboBox With {.Name = "ClientPriceGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
    Public Property ClientPriceGroupIDFilterComboBox_Label As Label = New Label With {.ForeColor = Color.White, .Caption = "Exception Group:"}


    ''' <summary>
    ''' Also a filter input, but given View permission in the constructor, unlike the combo box's
    ''' Design.
    ''' </summary>
    Public Property ClientIDFilterSelector As NonMaskedTextBox = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
    ''' <summary>
    ''' Holds the selected client's ID alongside the selector text box. No code in this class
    ''' assigns it, so it stays Nothing until set elsewhere.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button = New Button With {.Caption = ">>"}
    Public Property ClientIDFilterSelector_Label As Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
#End Region
    ''' <summary>
    ''' No instances are made. It serves only as a holder of Shared column definitions, and its type
    ''' is handed to the Grid constructor.
    ''' </summary>
    Friend Structure Grid_Columns
        Shared Property COLUMN_ISVALID As GridColumn
        Shared Property COLUMN_HASCHANGED As GridColumn
        Shared Property COLUMN_ISDELETED As GridColumn
        Shared Property COLUMN_ERRORFLAG As GridColumn
        Shared Property COLUMN_ERRORBUTTON As GridColumn
        Shared Property COLUMN_ERRORTEXT As GridColumn

        Shared Property ClientID As GridColumn
        Shared Property ClientPriceGroupID As GridColumn


        ''' <summary>
        ''' Columns for child rows, keyed by Client_List field names, while the outer columns use
        ''' ClientPriceGroup field names.
        ''' </summary>
        Structure Child
            Shared Property ClientID As GridColumn
            Shared Property ClientPriceGroupID As GridColumn
            Shared Property IsActive As GridColumn
            Shared Property ClientName As GridColumn
            Shared Property EditClientButton As GridColumn
        End Structure

        Shared Property ClientPriceGroupName As GridColumn

        Shared Property DeleteClientPriceGroupButton As GridColumn

        Shared Property EditClientPriceGroupButton As GridColumn

    End Structure

    Public Property Grid As Grid
#End Region

    ''' <summary>
    ''' Permissions are set first, then columns, then the grid, then the tabs. The Grid takes
    ''' GetType(Grid_Columns), so moving its construction above the column assignments would hand it
    ''' a type whose properties are still Nothing on a first instance.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The filter panel labels and the validation label all require Design permission.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Design
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Design
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Design
        ' The tab, the add button, the grid, and most columns share the "Product Prices" security
        ' group.
        GridTab.ControlPermissions.SecurityGroup = "Product Prices"
        AddClientPriceGroupButton.ControlPermissions.SecurityGroup = "Product Prices"
        ClientPriceGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Design
        ClientPriceGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Design
        ' The client selector and its label need only View permission, while the group combo box
        ' needs Design.
        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.View
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.View

        ' Bookkeeping columns for validity, change, deletion, and error text are hidden. Only
        ' COLUMN_ERRORBUTTON is visible, 21 wide and pinned left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Hidden, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Hidden, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Hidden, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", Width:=21, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Hidden, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)

        ' The names come from data-layer field constants, so the columns match the data fields by
        ' name.
        Grid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTID, ColumnType.ID, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.ClientPriceGroupID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, ColumnType.ID, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)

        Grid_Columns.Child.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.Client_List.Fields.CLIENTID, ColumnType.ID, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.Child.ClientPriceGroupID = New GridColumn(QUAVIRA.Common.DAL.Silos.Client_List.Fields.CLIENTPRICEGROUPID, ColumnType.ID, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.Child.IsActive = New GridColumn(QUAVIRA.Common.DAL.Silos.Client_List.Fields.ISACTIVE, ColumnType.Boolean, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.None)

        ' Uses positional arguments: caption "Exception Group", View permission, and 100 in the
        ' eleventh position. The child ClientName column below mirrors this with caption "Client".
        Grid_Columns.ClientPriceGroupName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME, , "Exception Group", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, , , , , 100, SecurityGroup:="Product Prices")
        Grid_Columns.Child.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.Client_List.Fields.CLIENTNAME, , "Client", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, , , , , 100, SecurityGroup:="Product Prices")

        ' Both parent action buttons are pinned right, require Design permission, and are marked
        ' as data actions.
        Grid_Columns.DeleteClientPriceGroupButton = New GridColumn("GRID_DELETECLIENTPRICEGROUPBUTTON", ColumnType.Button, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.Right, SecurityPermissionType:=PermissionType.Design, SecurityGroup:="Product Prices", IsDataAction:=True, Caption:="Delete Group", Width:=95)

        Grid_Columns.EditClientPriceGroupButton = New GridColumn("GRID_EDITCLIENTPRICEGROUPBUTTON", ColumnType.Button, Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.Right, SecurityPermissionType:=PermissionType.Design, Visibility:=True, IsDataAction:=True, Width:=29, Caption:=">>", SecurityGroup:="Product Prices")

        ' Unlike the other buttons, this child button belongs to the "Clients" security group, so
        ' access to it is governed separately from "Product Prices".
        Grid_Columns.Child.EditClientButton = New GridColumn("GRID_EDITCLIENTBUTTON", SecurityGroup:="Clients", Caption:="Client >>", Pinned:=Telerik.WinControls.UI.PinnedColumnPosition.Right, SecurityPermissionType:=PermissionType.Design, Width:=75, ColumnType:=ColumnType.Button)

        ' Passes CLIENTPRICEGROUPID as the key field and "Product Prices" as the security group.
        ' It then passes the child CLIENTID and the CLIENTPRICEGROUPID fields of both
        ' ClientPriceGroup and Client_List, along with a series of Boolean options.
        Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, PermissionType.Design, False, True, False, False, False, True, "Product Prices", False, QUAVIRA.Common.DAL.Silos.Client_List.Fields.CLIENTID, QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, QUAVIRA.Common.DAL.Silos.Client_List.Fields.CLIENTPRICEGROUPID, False, False)

        ' GridTab is the only tab, so the default key "Grid" always resolves to it. The stored
        ' configuration is then passed to UseCustomKeyHandlers.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, DefaultTabKey:="Grid")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub
#End Region
End Class
End Namespace
