' Builds the controls for a stock-location list screen: header labels, a collapsible filter panel
' with a depot combo box, and one tab holding an editable grid with Save and Cancel buttons.
' Everything is created in the constructor, so the properties are only usable once a Fields
' instance exists. The grid's columns live as shared properties on the nested Grid_Columns
' structure. They are assigned first, and then the Grid is given that structure's type, which
' makes the order of those steps matter. Layout and event wiring are not done here; this class
' only creates and configures the controls.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace StockLocation.List

    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Kept so the constructor can pass it to Tabs.UseCustomKeyHandlers once the tab strip
        ''' exists.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only the three header labels are exposed through IFields; every other control is reached
        ''' through this class's own properties.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label
        Public Property AppScreenID As Integer? = 269
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label
        Public Property Grid As Grid

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Stock Locations"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' The caption is built once from WFSV.CurrentUser when the instance is created, so
            ' later changes to the current user do not update it.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            'Filter panel:
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White
            }

            ' Matches the expanded label's caption, font and colour and differs only in its
            ' vertical text orientation.
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            FilterPanelCollapseButton = New Button With {.Caption = "<<"}
            FilterPanelCollapseButton.Height = 29

            FilterPanelExpandButton = New Button With {.Caption = ">>"}
            FilterPanelExpandButton.Height = 29

            ' The ampersand in each caption marks a mnemonic letter, as with Clear, Cancel and
            ' Save below.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter"}
            FilterPanelFilterButton.Height = 29

            FilterPanelClearButton = New Button With {.Caption = "C&lear"}
            FilterPanelClearButton.Height = 29

            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }


            ' These filter-panel labels get a ReadWrite design permission, as the depot combo box
            ' and its label do further down.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite


            'Tabs:
            GridTab = New Tab With {.Name = "Grid", .Caption = "Stock Locations"}
            ' The literal "Stock Locations" security group is repeated on the Save button, on
            ' three grid columns and on the grid itself, so renaming it means changing every copy.
            GridTab.ControlPermissions.SecurityGroup = "Stock Locations"

            GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel"}
            GridCancelButton.Height = 29
            ' Neither grid button takes part in default tab order, unlike the filter panel
            ' buttons, which leave DefaultTabStop unset.
            GridCancelButton.DefaultTabStop = False

            ' IsDataAction is set only on Save; Cancel is identified by its Name instead.
            GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save"}
            GridSaveButton.Height = 29
            GridSaveButton.DefaultTabStop = False
            GridSaveButton.ControlPermissions.SecurityGroup = "Stock Locations"

            ' IsFilter marks this as a filter input; its "Depot:" label matches the caption of the
            ' grid's LocationID column.
            LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True}
            LocationIDFilterComboBox.Height = 23
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite

            LocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Depot:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite


            'Grid:

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text)
            ' The error button column gets a width of 21 and is pinned left, so it stays visible
            ' during horizontal scrolling; the other five columns in this group take only a name
            ' and type.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text)

            ' The data columns are keyed by StockLocation.Fields constants rather than literal
            ' names; the ID column is hidden but still present, and the same field is passed to
            ' the Grid below as its key field.
            Grid_Columns.StockLocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, ColumnType.Hidden)
            Grid_Columns.StockLocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME, ColumnType.Text, "Stock Location", , , PermissionType.ReadWrite, False, False, False, True, 50, , , "Stock Locations")
            ' This is a combo box column whose list is tied to Location_SimpleList through its
            ' LOCATIONID and LOCATIONNAME fields, passed as the last two arguments.
            Grid_Columns.LocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.StockLocation.Fields.LOCATIONID, ColumnType.ComboBox, "Depot", , , PermissionType.ReadWrite, False, False, True, True, , , , "Stock Locations", , , , , , Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
            ' The delete button column, captioned "X", is 22 wide and pinned to the right edge,
            ' mirroring the error button pinned on the left.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadWrite, False, True, False, False, , , , "Stock Locations")

            ' This must stay after the column assignments, because the Grid receives only the
            ' Grid_Columns type and would otherwise see properties that are still Nothing.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid(
                "Grid",
                GetType(Grid_Columns),
                QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID,
                PermissionType.ReadWrite, False, False, False, False, False, False, "Stock Locations", True)

            ' The second argument "Grid" matches GridTab's Name, which is the only tab in the
            ' strip.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub


        ''' <summary>
        ''' All members are Shared, so there is one set of columns per process, and each new Fields
        ''' instance overwrites the columns that earlier instances assigned.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property StockLocationID As GridColumn
            Public Shared Property StockLocationName As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure


    End Class

End Namespace
