' Builds every control for a delivery-method list screen in one constructor pass: header labels,
' filter-panel buttons and labels, an active-status filter checkbox, an add button, and a grid
' placed on a single tab. The grid's column definitions are first stored in the shared properties
' of the nested Grid_Columns structure, and only then is the Grid created with that structure's
' type, so the columns are already filled when the type is handed over. The TabStrip is built last
' from the grid tab and given key handlers using the configuration kept from construction. Other
' screen code reaches the controls through the public properties to lay them out and bind them.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos

Namespace DeliveryMethod.List

    ''' <summary>
    ''' Only the three header labels are tied to IFields through Implements clauses; the filter, tab
    ''' and grid members are ordinary public properties of this class.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ' Configuration
        Private ReadOnly _cfg As Configuration

        ' Internal header panel controls
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ' Search filter panel controls
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

        ' Screen setup
        Public Property AppScreenID As Integer? = 4555

        ' Main screen tabs
        Public Property Tabs As TabStrip

        ' Grid tab and fields
        Public Property GridTab As Tab
        Public Property AddDeliveryMethodButton As Button
        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label
        Public Property Grid As Grid

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Delivery Methods"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is fixed when the object is created, joining the current user's display
            ' name and role as "Name - Role"; with AutoSize off the label keeps whatever width the
            ' layout gives it and right-aligns the text.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' In the WinForms convention the ampersand marks the following letter as the keyboard
            ' mnemonic, so the filter button takes F and the clear button L.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption so nothing shows until a validation message is
            ' assigned; bold 8-point text in a custom yellow.
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' The filter captions, the validation label and the active filter checkbox are all
            ' given a ReadOnly design permission.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Delivery Methods"}
            ' The same "Delivery Methods" security group is given to the tab, the add button, the
            ' grid and the visible grid columns, putting them all under one permission group.
            GridTab.ControlPermissions.SecurityGroup = "Delivery Methods"
            AddDeliveryMethodButton = New Button() With {.Caption = "A&dd Delivery Method", .Name = "AddDeliveryMethod", .Height = 29}
            ' IsDataAction is set on the add button only; no other button here sets it.
            AddDeliveryMethodButton.IsDataAction = True
            AddDeliveryMethodButton.ControlPermissions.SecurityGroup = "Delivery Methods"
            ' IsFilter marks this checkbox as a filter input, unlike the grid's IsActive column,
            ' which edits row data.
            IsActiveFilterCheckBox = New CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IsActiveFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Active?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' The six COLUMN_ columns are all Hidden text columns with no caption and no security
            ' group; they differ only in that the error button column is 21 wide and pinned left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden numeric column for the record ID; the same field name is passed to the Grid
            ' below as its key column.
            Grid_Columns.DeliveryMethodID = New GridColumn(DeliveryMethod_List.Fields.DELIVERYMETHODID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The name and cost-type columns are editable text columns with captions; they pass 50
            ' and 25 in an argument slot where the other columns pass Nothing.
            Grid_Columns.DeliveryMethodName = New GridColumn(DeliveryMethod_List.Fields.DELIVERYMETHODNAME, ColumnType.Text, "Delivery Method Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 50, Nothing, Nothing, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeliveryCostTypeName = New GridColumn(DeliveryMethod_List.Fields.DELIVERYCOSTTYPENAME, ColumnType.Text, "Delivery Cost Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 25, Nothing, Nothing, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Editable checkbox column, 60 wide and centred, bound to the ISACTIVE field.
            Grid_Columns.IsActive = New GridColumn(DeliveryMethod_List.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Read-only button column, 29 wide and pinned right; its name is a literal rather than
            ' a DeliveryMethod_List field, and it is the only column that passes True in the
            ' argument after the permission type.
            Grid_Columns.EditDeliveryMethodButton = New GridColumn("GRID_EDITDELIVERYMETHODBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Must run after all the Grid_Columns assignments above, since the Grid receives the
            ' structure's type rather than individual column objects.
            Grid = New Grid("Grid", GetType(Grid_Columns), DeliveryMethod_List.Fields.DELIVERYMETHODID,
                            PermissionType.ReadOnly, False, False, False, False, True, False, "Delivery Methods", False, Nothing, Nothing, Nothing, False, False)
            ' The tab list holds only GridTab, and the "Grid" string matches that tab's Name.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' Needs the TabStrip to exist, so it follows the TabStrip's construction.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Every property is Shared, so each new Fields instance overwrites the columns set by the
        ''' one before it, and all instances see the most recently built set.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property DeliveryMethodID As GridColumn
            Public Shared Property DeliveryMethodName As GridColumn
            Public Shared Property DeliveryCostTypeName As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property EditDeliveryMethodButton As GridColumn
        End Structure

    End Class

End Namespace
