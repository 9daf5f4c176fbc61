' Builds every control for a product category list screen in a single constructor: header labels,
' a collapsible filter panel, a product type filter combo box, one tab with save and cancel
' buttons, and an editable grid. The grid's columns are held in shared properties of the nested
' Grid_Columns structure. The constructor fills those properties first and only then builds the
' Grid, which is handed the structure's type rather than the column objects. Because the column
' properties are Shared, creating a second Fields instance overwrites the columns every existing
' instance sees. The only field read after construction is the configuration, which the tab strip
' uses for its key handling.
Imports QUAVIRA.Common.DAL

Namespace ProductCategory.List
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Configuration passed to the constructor; its only use in this class is wiring the tab
    ''' strip's custom key handlers at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Only the three header labels implement members of IFields; the filter, tab, button and grid
    ''' properties below are plain public properties.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Starts with an empty caption, so the label shows nothing until other code sets its text.
    ''' </summary>
    Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Defaults to 545; being Nullable, it can also be set to Nothing by callers.
    ''' </summary>
    Public Property AppScreenID As System.Nullable(Of Integer) = 545

    ''' <summary>
    ''' Assigned last in the constructor, because it is built from GridTab, which must already
    ''' exist.
    ''' </summary>
    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

    Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property GridSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property GridCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property ProductTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Holds only Shared properties, so the column definitions belong to the type, not to any
    ''' Fields instance. Each constructor call replaces all of them.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ entries use literal names rather than data layer field names and carry
        ''' no caption.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' These data columns take their names from the ProductCategory data layer field constants,
        ''' which ties each column to a field of the bound data.
        ''' </summary>
        Public Shared Property ProductCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductCategoryName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ActiveProductCount As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property InActiveProductCount As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' ViewProductSubCategoryButton and DeleteButton use literal GRID_ names instead of data
        ''' layer fields.
        ''' </summary>
        Public Shared Property ViewProductSubCategoryButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeleteButton As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure

    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Builds each control in dependency order: labels and buttons, then grid columns, then the
    ''' grid, then the tab strip that wraps the grid tab.
    ''' </summary>
    Public Sub New(configuration As CloudStreet.WinForms.Base.Configuration)
        _cfg = configuration

        '-- Header --
        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Product Categories"}
        ' No caption is set here, so the subtitle stays blank unless other code fills it.
        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' Reads the current user's display name and role once, at construction, giving text such
        ' as "name - role"; later changes to the current user do not update this caption.
        Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        '-- Filters --
        Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        ' Same caption and font as the expanded label, but drawn vertically.
        Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' All four filter panel buttons share a height of 29, matching the grid's save and cancel
        ' buttons.
        Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}

        ' The ampersand marks the access key under the WinForms mnemonic convention, so Filter
        ' uses F and Clear uses L.
        Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Only the filter labels, the filter combo box and its label get an explicit Edit design
        ' permission type; the header labels and panel buttons are left unset.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit

        '-- Tab Pages --
        Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Product Categories"}
        ' "Product Types" is the security group string on the tab, the save button, most grid
        ' columns and the grid itself. Changing it in one place without the others would split
        ' their permission handling.
        Me.GridTab.ControlPermissions.SecurityGroup = "Product Types"

        ' Only Cancel is given an explicit Name. Both grid buttons set DefaultTabStop to False.
        Me.GridCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Save is the only control marked IsDataAction.
        Me.GridSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton.ControlPermissions.SecurityGroup = "Product Types"

        ' Marked IsFilter and given an explicit Name. It is the only filter input on this screen.
        Me.ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        Me.ProductTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Type:"}
        Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit

        '-- Grid --
        Fields.Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other bookkeeping columns, this one gets a width of 21 and is pinned to the
        ' left.
        Fields.Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Numeric with no caption and Inherit permission, and it also serves as the grid's key
        ' field below.
        Fields.Grid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A dropdown list column whose tenth argument is True, a value shared only with the
        ' category name column. It is given the ID and the name field of ProductType_SimpleList as
        ' its two list field arguments, and Edit permission.
        Fields.Grid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.DropdownList, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, Nothing, Nothing, "Product Types", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME, Nothing, Nothing, Nothing, Nothing)
        ' The only column that passes a value, 25, as its eleventh argument. It is editable and
        ' carries the same tenth-argument True as the product type column.
        Fields.Grid_Columns.ProductCategoryName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product Category", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, True, 25, Nothing, Nothing, "Product Types", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' View permission makes the column read-only in intent. vbCrLf splits the header into two
        ' lines so it fits the width of 60. The Sum summary and "n0" formats show whole numbers
        ' with group separators; for example, 1234 displays as "1,234" with no decimals, and the
        ' footer sums all rows the same way.
        Fields.Grid_Columns.ActiveProductCount = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.ACTIVEPRODUCTCOUNT, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "No of Active" & vbCrLf & "Products", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Product Types", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Mirrors the active count column exactly except for its field and caption, so the two
        ' should be changed together.
        Fields.Grid_Columns.InActiveProductCount = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.INACTIVEPRODUCTCOUNT, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "No of Inactive" & vbCrLf & "Products", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Product Types", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' A hyperlink column pinned to the right with width 128. It is the only column whose
        ' seventh argument is True.
        Fields.Grid_Columns.ViewProductSubCategoryButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_VIEWPRODUCTSUBCATEGORYBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Hyperlink, "Sub Categories >>", 128, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Product Types", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A narrow hyperlink column, width 22, pinned to the right. It is the only column whose
        ' eighth argument is True.
        Fields.Grid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Hyperlink, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Product Types", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Receives GetType(Grid_Columns) rather than column instances, so the shared column
        ' properties above have to be assigned before this line. PRODUCTCATEGORYID is passed as
        ' the key field.
        Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, False, False, "Product Types", True, Nothing, Nothing, Nothing, False, False)

        '-- Tab Strips --
        Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {Me.GridTab}, "Grid")
        ' The sole read of _cfg; the strip must exist before its key handlers can be attached.
        Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

End Class
End Namespace
