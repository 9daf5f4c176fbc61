' Builds, in its constructor, every control that the Transfer Bonded Stock list screen exposes.
' These are header labels, a filter panel with a required purchase order selector and an optional
' product combo box, and one tab holding a grid with save and cancel buttons. Grid column
' definitions are written into the Shared properties of Grid_Columns first, then the Grid is
' created from that structure's type, and the tab strip is built last around the single grid tab.
' Nothing here loads data or handles events: the properties are exposed for other code to place
' and wire up. Because the column properties are Shared, each new instance replaces the
' definitions seen through the structure.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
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
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports ColumnType = CloudStreet.WinForms.Controls.Grids.ColumnType
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace BondedStockTransfer.List
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Kept only to pass to Tabs.UseCustomKeyHandlers at the end of the constructor; nothing
        ''' else in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only these three header labels belong to IFields; the filter, tab and grid members below
        ''' are plain public properties outside the interface.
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

        ''' <summary>
        ''' Styled in small bold yellow text and marked DontDisable like the filter titles, so
        ''' filter validation messages can be written into it later.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, but the constructor gives it a fixed value, so it is only Nothing if other
        ''' code clears it afterwards.
        ''' </summary>
        Public Property AppScreenID As Integer?

        Public Property Tabs As TabStrip

        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button

        Public Property PurchaseOrderIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Holds the chosen order apart from the selector text box; the constructor never assigns
        ''' it, so it starts as Nothing until other code sets it.
        ''' </summary>
        Public Property PurchaseOrderID As Integer?
        Public Property PurchaseOrderIDFilterSelector_Button As Button
        Public Property PurchaseOrderIDFilterSelector_Label As Label

        Public Property ProductIDFilterComboBox As ComboBox
        Public Property ProductIDFilterComboBox_Label As Label

        Public Property Grid As Grid

        ''' <summary>
        ''' Order matters here: every Grid_Columns property is assigned before the Grid is
        ''' constructed from that structure's type, and the tab strip is created only after GridTab
        ''' exists.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            AppScreenID = 4771
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Transfer Bonded Stock"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is concatenated once from the current user at construction, so it does
            ' not follow later changes to that user's name or role.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' The filter titles and the validation label get the DontDisable design permission, as
            ' the product filter does below, whereas the purchase order filter and its label use
            ' Browse.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DontDisable
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DontDisable
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DontDisable

            GridTab = New Tab() With {.Name = "Grid", .Caption = "Transfer Bonded Stock"}
            ' The tab, the save button, the grid and each visible column all name the same
            ' Investment Stock security group, so a rename has to be made in every one of these
            ' places to keep them together.
            GridTab.ControlPermissions.SecurityGroup = "Investment Stock"

            ' Both grid buttons opt out of default tab stops; only Save is flagged as a data
            ' action and given the security group, and only Cancel is given a name.
            GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            GridSaveButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' IsRequired makes the purchase order the one mandatory filter, matching the asterisk
            ' in its label; the product combo box below is a filter but is not required.
            PurchaseOrderIDFilterSelector = New NonMaskedTextBox With {.Name = "PurchaseOrderIDFilterSelector", .IsRequired = True, .IsFilter = True, .Height = 23}
            PurchaseOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Browse
            PurchaseOrderIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Purchase Order: *"}
            PurchaseOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Browse
            ' The selector's button gets no permission setting of its own, unlike the text box and
            ' label beside it.
            PurchaseOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}

            ProductIDFilterComboBox = New ComboBox With {.Name = "ProductIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DontDisable
            ProductIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product:"}
            ProductIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DontDisable


            'Grid Columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These COLUMN_ text columns, together with COLUMN_ISVALID above, have no caption and
            ' need Admin permission; of the six, only the error button column gets a width (21)
            ' and is pinned to the left.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TEXT, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The key and related ID record items are also uncaptioned and Admin-only; the field
            ' used for ID is the same key field that is passed to the Grid constructor.
            Grid_Columns.ID = New GridColumn(BondedStockSummary.Fields.ID, ColumnType.RECORDITEM, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(BondedStockSummary.Fields.LOCATIONID, ColumnType.RECORDITEM, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID = New GridColumn(BondedStockSummary.Fields.PRODUCTID, ColumnType.RECORDITEM, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderID = New GridColumn(BondedStockSummary.Fields.PURCHASEORDERID, ColumnType.RECORDITEM, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderLineID = New GridColumn(BondedStockSummary.Fields.PURCHASEORDERLINEID, ColumnType.RECORDITEM, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Admin, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Visible columns from here down use Browse permission or higher and the Investment
            ' Stock group. Line No passes n0 for both of its format arguments, while the quantity
            ' columns below pair a digit mask with d0.
            Grid_Columns.PurchaseOrderLineNo = New GridColumn(BondedStockSummary.Fields.PURCHASEORDERLINENO, ColumnType.RECORDITEM, "Line No", 60, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.ProductFullName = New GridColumn(BondedStockSummary.Fields.PRODUCTFULLNAME, ColumnType.TEXT, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, 156, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The four quantity columns share width 60, right alignment and the same pair of
            ' formats; the vbCrLf in each caption splits the header over two lines.
            Grid_Columns.OriginalPurchaseQty = New GridColumn(BondedStockSummary.Fields.ORIGINALPURCHASEQTY, ColumnType.RECORDITEM, "Original" & vbCrLf & "Purchase Qty", 60, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            Grid_Columns.CurrentTotalStockQty = New GridColumn(BondedStockSummary.Fields.CURRENTTOTALSTOCKQTY, ColumnType.RECORDITEM, "Current Total" & vbCrLf & "Stock Qty", 60, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            Grid_Columns.CurrentStockQty = New GridColumn(BondedStockSummary.Fields.CURRENTSTOCKQTY, ColumnType.RECORDITEM, "Current QUAVIRA" & vbCrLf & "Stock Qty", 60, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            Grid_Columns.CurrentClientStockQty = New GridColumn(BondedStockSummary.Fields.CURRENTCLIENTSTOCKQTY, ColumnType.RECORDITEM, "Current Client" & vbCrLf & "Stock Qty", 60, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            ' The From columns show the stock's current depot and rotation as text. Each text
            ' column passes its own number as the eleventh argument (156, 50, 41, 25), and the
            ' visible record item columns leave it empty.
            Grid_Columns.LocationName = New GridColumn(BondedStockSummary.Fields.LOCATIONNAME, ColumnType.TEXT, "From" & vbCrLf & "Depot", Nothing, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RotationNo = New GridColumn(BondedStockSummary.Fields.ROTATIONNO, ColumnType.TEXT, "From" & vbCrLf & "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.Browse, False, False, False, False, 41, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' NewLocationID is the only LISTOFITEMS column and is bound to the LOCATIONID and
            ' LOCATIONNAME fields of Location_SimpleList. The two To columns are the only ones
            ' that use DontDisable and pass True as the tenth argument.
            Grid_Columns.NewLocationID = New GridColumn(BondedStockSummary.Fields.NEWLOCATIONID, ColumnType.LISTOFITEMS, "To" & vbCrLf & "Depot", Nothing, PinnedColumnPosition.None, PermissionType.DontDisable, False, False, False, True, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.NewRotationNo = New GridColumn(BondedStockSummary.Fields.NEWROTATIONNO, ColumnType.TEXT, "To" & vbCrLf & "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.DontDisable, False, False, False, True, 25, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives only the structure's type and the key field name, not the column
            ' objects, so it depends on the Shared properties assigned above. It uses the same
            ' security group as the tab and save button.
            Grid = New Grid("Grid", GetType(Fields.Grid_Columns), BondedStockSummary.Fields.ID, PermissionType.DontDisable, False, False, False, False, False, False, "Investment Stock", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds the single grid tab, and its second argument repeats the Name that
            ' was given to GridTab.
            Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
            ' Custom key handling is attached after the tab list exists; this is the only place
            ' the stored configuration is used.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Each grid column is held as a Shared property, so the values belong to the type rather
        ''' than to a Fields instance, and each constructor run overwrites them for every holder of
        ''' this type.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The property names use their own casing while the field constants they are built
            ''' from are upper case; for example, LocationID is built from LOCATIONID.
            ''' </summary>
            Public Shared Property ID As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn
            Public Shared Property PurchaseOrderLineID As GridColumn
            Public Shared Property PurchaseOrderLineNo As GridColumn
            Public Shared Property ProductFullName As GridColumn

            ''' <summary>
            ''' These four quantity properties back the right-aligned columns that share width and
            ''' formats.
            ''' </summary>
            Public Shared Property OriginalPurchaseQty As GridColumn
            Public Shared Property CurrentTotalStockQty As GridColumn
            Public Shared Property CurrentStockQty As GridColumn
            Public Shared Property CurrentClientStockQty As GridColumn

            ''' <summary>
            ''' These hold the current depot and rotation shown as text, opposite the To columns
            ''' that follow.
            ''' </summary>
            Public Shared Property LocationName As GridColumn
            Public Shared Property RotationNo As GridColumn

            ''' <summary>
            ''' The To columns are the two set up differently from all the others, with DontDisable
            ''' permission and the list-of-items depot column.
            ''' </summary>
            Public Shared Property NewLocationID As GridColumn
            Public Shared Property NewRotationNo As GridColumn
        End Structure
    End Class

End Namespace
