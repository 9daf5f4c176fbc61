' Builds every control for a product selection list screen: header labels, a collapsible filter
' panel, one main tab with an add button, three filter inputs and a grid. The constructor creates
' all of it in one pass, setting fonts, captions, permission types and security groups as it goes.
' Grid columns are shared properties of a nested structure; they are all assigned before the grid
' is created, and the grid receives the structure's type rather than an instance. The
' configuration is stored first because the last step, key handler setup on the tab strip, reads
' it.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Content
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI
Imports System.Drawing
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Sections
Imports CloudStreet.WinForms.Settings
Imports DTO = QUAVIRA.Common.DAL.Silos

Namespace ProductSelection.List
    Public Class Fields : Implements IFields
#Region "Fields for Property Page"
        ''' <summary>
        ''' Set once in the constructor and read only by the UseCustomKeyHandlers call at its end.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ' HEADER PANEL
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Styled in the constructor but given no caption there, so it stays blank until other code
        ''' fills it.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Its caption is joined from the current user's display name and role when the constructor
        ''' runs. It is a plain string, so a later change of user does not update it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ' FILTER PANEL
        Public Property FilterPanelExpandedFilterLabel As Label
        ''' <summary>
        ''' Same caption and font as the expanded label, but drawn with vertical text for the narrow
        ''' strip shown while the panel is collapsed.
        ''' </summary>
        Public Property FilterPanelCollapsedFilterLabel As Label

        ''' <summary>
        ''' All four filter panel buttons get a fixed height of 29, the same height as the add
        ''' button.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' The ampersand in the Filter and Clear captions is part of the caption string set in the
        ''' constructor.
        ''' </summary>
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelClearButton As Button

        ''' <summary>
        ''' Starts with an empty caption, bold 8 point, coloured RGB 255, 247, 91, so it shows
        ''' nothing until a message is written into it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, with a default of 321 set by the property initializer. The constructor does
        ''' not change it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 321

        ' TABS
        Public Property Tabs As TabStrip

        ' TABS - Main
        Public Property MainTab As Tab
        ''' <summary>
        ''' Marked IsDataAction and placed in the same security group as MainTab.
        ''' </summary>
        Public Property AddProductSelectionButton As Button

        ' TABS - Main - Filters
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label

        ''' <summary>
        ''' The child product filter is a plain text box. The integer in ChildProductID is held
        ''' separately and starts as Nothing, because the constructor never sets it.
        ''' </summary>
        Public Property ChildProductIDFilterSelector As NonMaskedTextBox
        Public Property ChildProductID As Integer?
        ''' <summary>
        ''' Created with only a "&gt;&gt;" caption. It has no name, height or permission setting,
        ''' unlike the filter inputs.
        ''' </summary>
        Public Property ChildProductIDFilterSelector_Button As Button
        Public Property ChildProductIDFilterSelector_Label As Label

        ''' <summary>
        ''' Third filter input. Like the other two, it is flagged IsFilter and given a Name matching
        ''' its property.
        ''' </summary>
        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label

        ' TABS - Main - Grids
        Public Property Grid As Grid

        ''' <summary>
        ''' Its members are Shared, so every Fields instance writes to the same column objects, and
        ''' each new instance replaces the columns of the one before it.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The first six columns are bookkeeping columns. All are String typed and NoAccess,
            ''' with no caption.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' ChildProductID, IsActive and ProductID are NoAccess data columns. Only ProductName
            ''' and the two button columns carry ReadData or FullControl.
            ''' </summary>
            Public Shared Property ChildProductID As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ViewProductPriceButton As GridColumn
            Public Shared Property EditProductSelectionButton As GridColumn
        End Structure

#End Region

        ''' <summary>
        ''' The order of steps matters. The configuration is stored first, the grid columns are
        ''' assigned before the grid that takes their structure's type, and the tab strip is built
        ''' last from MainTab.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            Me._cfg = configuration

            ' HEADER PANEL
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Product Selections"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' WFSV.CurrentUser is read here without a null check, so a Fields instance can only be
            ' built once a current user is set.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' FILTER PANEL
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

            ' These display-only labels get FullControl. The child product selector and its label
            ' get ReadData instead.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.FullControl

            ' TABS - Main
            MainTab = New Tab() With {.Name = "Main", .Caption = "Product Selections"}
            ' The tab and the add button share the security group "Product Selection", the same
            ' string used as the grid's name argument.
            MainTab.ControlPermissions.SecurityGroup = "Product Selection"
            AddProductSelectionButton = New Button() With {.Caption = "&Add Product Selection", .Name = "AddProductSelection", .Height = 29, .IsDataAction = True}
            AddProductSelectionButton.ControlPermissions.SecurityGroup = "Product Selection"

            ' TABS - Main - Filters
            DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullControl

            ChildProductIDFilterSelector = New NonMaskedTextBox() With {.Name = "ChildProductIDFilterSelector", .IsFilter = True, .Height = 23}
            ' The only filter input given ReadData rather than FullControl.
            ChildProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadData
            ChildProductIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Child Product:"}
            ChildProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadData
            ChildProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}

            IsActiveFilterCheckBox = New CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.FullControl
            IsActiveFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullControl

            ' TABS - Main - Grids
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike its siblings, this column has a width of 21 and is pinned to the left edge.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from the DTO field name constants, so they follow the
            ' DAL's naming of ProductSelection fields.
            Grid_Columns.ChildProductID = New GridColumn(DTO.ProductSelection.Fields.CHILDPRODUCTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsActive = New GridColumn(DTO.ProductSelection.Fields.ISACTIVE, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID = New GridColumn(DTO.ProductSelection.Fields.PRODUCTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only visible data column. It uses ReadData, shows the caption "Product
            ' Selection" and passes 100 in the eleventh argument.
            Grid_Columns.ProductName = New GridColumn(DTO.ProductSelection.Fields.PRODUCTNAME, ColumnType.String, "Product Selection", Nothing, PinnedColumnPosition.None, PermissionType.ReadData, False, False, False, False, 100, Nothing, Nothing, "Product Selection", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two button columns are pinned right, with widths of 128 and 29 and FullControl
            ' permission.
            Grid_Columns.ViewProductPriceButton = New GridColumn("GRID_VIEWPRODUCTPRICEBUTTON", ColumnType.Button, "Product Prices >>", 128, PinnedColumnPosition.Right, PermissionType.FullControl, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Matches ViewProductPriceButton except for its caption and width, and its seventh
            ' argument, which is True here and False for every other column.
            Grid_Columns.EditProductSelectionButton = New GridColumn("GRID_EDITPRODUCTSELECTIONBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.FullControl, True, False, False, False, Nothing, Nothing, Nothing, "Product Selection", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid is keyed on the PRODUCTID field name, the same column that stays hidden as
            ' NoAccess above.
            Grid = New Grid("Grid", GetType(Grid_Columns), DTO.ProductSelection.Fields.PRODUCTID, PermissionType.FullControl, False, False, False, False, True, False, "Product Selection", False, Nothing, Nothing, Nothing, False, False)

            ' TABS
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
            ' Runs only after Tabs exists. The strip holds MainTab alone, and its second argument
            ' "Main" equals MainTab's Name.
            Tabs.UseCustomKeyHandlers(Me._cfg)  ' NEED TO DEFINE THIS AFTER THE Me._cfg ASSIGNMENT IS MADE ABOVE!!!!
        End Sub


    End Class
End Namespace
