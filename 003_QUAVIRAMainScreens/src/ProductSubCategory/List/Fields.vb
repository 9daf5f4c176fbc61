' Builds every control for the product sub-category list screen in one constructor: header labels,
' a collapsible filter panel with a product category filter combo box, and a single-tab strip
' whose tab holds an editable grid with save and cancel buttons. Column definitions are written
' into the shared properties of the nested Grid_Columns structure before the Grid is created from
' that structure's type, so the columns already exist whenever the Grid reads them. The stored
' configuration is used once, for the tab strip's key handlers. The tab, the save button, the grid
' and all its visible columns share the "Product Types" security group, while filter-panel labels
' and the combo box get a read-only design permission.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace ProductSubCategory.List
''' <summary>
''' Only the three header labels are bound to IFields; the filter, tab and grid members are
''' reachable only through the concrete Fields type.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument and read only once, when the tab strip's custom key
    ''' handlers are set up.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Its caption is built from the current user's display name and role once, in the constructor,
    ''' so a later change of user is not reflected in this instance.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    ''' <summary>
    ''' The collapsed and expanded states each have their own "Filters" label and button; the
    ''' collapsed label uses vertical text and the expanded one horizontal text.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Nullable and set to 546 before the constructor body runs; callers may overwrite it or set it
    ''' to Nothing afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 546
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    ''' <summary>
    ''' Flagged IsFilter and given a Name equal to the property name, unlike the filter panel
    ''' buttons, which are left unnamed.
    ''' </summary>
    Public Property ProductCategoryIDFilterComboBox As ComboBox
    Public Property ProductCategoryIDFilterComboBox_Label As Label
    Public Property Grid As Grid

    Sub New(configuration As Configuration)
        _cfg = configuration

        '*****************************************
        Me.HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Product Sub Categories"
        }
        '*****************************************
        Me.HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }
        '*****************************************
        Me.HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }
        '*****************************************
        Me.FilterPanelExpandedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White
        }
        '*****************************************
        Me.FilterPanelCollapsedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }
        '*****************************************
        Me.FilterPanelCollapseButton = New Button With {
            .Caption = "<<",
            .Height = 29
        }
        '*****************************************
        Me.FilterPanelExpandButton = New Button With {
            .Caption = ">>",
            .Height = 29
        }
        '*****************************************
        Me.FilterPanelFilterButton = New Button With {
            .Caption = "&Filter",
            .Height = 29
        }
        '*****************************************
        Me.FilterPanelClearButton = New Button With {
            .Caption = "C&lear",
            .Height = 29
        }
        '*****************************************
        Me.Filter_ValidationLabel = New Label() With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }
        '*****************************************
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        ' The read-only design permission is applied only to display-only filter controls here and
        ' to the category combo box and its label below; the filter panel buttons get no
        ' permission setting.
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        '*****************************************
        Me.GridTab = New Tab() With {
            .Name = "Grid",
            .Caption = "Product Sub Categories"
        }
        ' "Product Types" is repeated as a literal on the tab, the save button, the visible grid
        ' columns and the grid itself, so renaming the group means changing every occurrence or
        ' the checks diverge.
        Me.GridTab.ControlPermissions.SecurityGroup = "Product Types"
        '*****************************************
        Me.GridCancelButton = New Button() With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }
        '*****************************************
        Me.GridSaveButton = New Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Save is the only button marked IsDataAction and given a security group; Cancel has
        ' neither. Both opt out of the default tab stop.
        Me.GridSaveButton.ControlPermissions.SecurityGroup = "Product Types"
        '*****************************************
        Me.ProductCategoryIDFilterComboBox = New ComboBox() With {
            .Name = "ProductCategoryIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ' The combo box gets no items here, only its name, filter flag and permissions.
        Me.ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        '*****************************************
        Me.ProductCategoryIDFilterComboBox_Label = New Label() With {
            .ForeColor = Color.White,
            .Caption = "Product Category:"
        }
        Me.ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
        '*****************************************
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like COLUMN_ISVALID, this bookkeeping column is a hidden TextBox column named by a
        ' literal string instead of a data-layer field constant.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other bookkeeping columns, this one is pinned left and has 21 in the fourth
        ' argument; only this column, the X column (22) and the two count columns (60) set that
        ' position.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden numeric key column; the same PRODUCTSUBCATEGORYID constant is also passed to the
        ' Grid constructor after the column type.
        Grid_Columns.ProductSubCategoryID = New GridColumn(QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only ComboBox column; it is also the only column that fills the two positions after
        ' the alignment, with ProductCategory's ID and name field constants.
        Grid_Columns.ProductCategoryID = New GridColumn(QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTCATEGORYID, ColumnType.ComboBox, "Product Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, True, Nothing, Nothing, Nothing, "Product Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME, Nothing, Nothing, Nothing, Nothing)
        ' The only column with a number (25) in the eleventh argument; along with the category
        ' column it sets True in the tenth argument and has PermissionType.ReadOnly.
        Grid_Columns.ProductSubCategoryName = New GridColumn(QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME, ColumnType.TextBox, "Product Sub Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, True, 25, Nothing, Nothing, "Product Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Sum summary with "n0" formatting shows a whole number with group separators and no
        ' decimals, e.g. a total of 1234 displays as "1,234" under an English culture; vbCrLf
        ' breaks the header caption over two lines.
        Grid_Columns.ActiveProductCount = New GridColumn(QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.ACTIVEPRODUCTCOUNT, ColumnType.Numeric, "No of Active" & vbCrLf & "Products", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Product Types", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Mirrors the active-count column exactly except for the field and caption, so layout
        ' changes should be made to both.
        Grid_Columns.InActiveProductCount = New GridColumn(QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.INACTIVEPRODUCTCOUNT, ColumnType.Numeric, "No of Inactive" & vbCrLf & "Products", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Product Types", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Named by a literal rather than a field constant, pinned right, captioned "X" and the
        ' only column with True in the eighth argument.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.[ReadOnly], False, True, False, False, Nothing, Nothing, Nothing, "Product Types", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '*****************************************
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, PermissionType.[ReadOnly], False, False, False, False, False, False, "Product Types", True, Nothing, Nothing, Nothing, False, False)
        '*****************************************
        Me.Tabs = New TabStrip(New List(Of Tab) From {Me.GridTab}, "Grid")
        ' Must follow the TabStrip construction, since it is called on the instance just created
        ' from the single Grid tab; the "Grid" string matches that tab's Name.
        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The column definitions are Shared properties, so there is one set for the whole process;
    ''' each new Fields instance overwrites them, and every Grid built from GetType(Grid_Columns)
    ''' refers to the same values.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The first six properties hold the hidden bookkeeping and error columns that are assigned
        ''' from literal names in the constructor.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' The remaining six properties map to data-layer fields or the delete button, in the order
        ''' the constructor assigns them.
        ''' </summary>
        Public Shared Property ProductSubCategoryID As GridColumn
        Public Shared Property ProductCategoryID As GridColumn
        Public Shared Property ProductSubCategoryName As GridColumn
        Public Shared Property ActiveProductCount As GridColumn
        Public Shared Property InActiveProductCount As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
End Class
End Namespace
