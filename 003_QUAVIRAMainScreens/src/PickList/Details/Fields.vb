' Creates and holds every control, grid column and screen-state value for the pick list items
' screen, and leaves layout and behaviour to the code that reads these properties. The constructor
' builds the header and filter panel labels and buttons, then the three tabs with their Save,
' Cancel and pick list action buttons, the filter inputs with paired labels, the notes box, the
' grid columns, the grid and finally the tab strip. Each object is created before anything that
' takes it as an argument. Grid column definitions live in shared properties of a nested structure
' whose type is handed to the grid, so one set serves every instance. The nullable ID and flag
' properties start as Nothing, and nothing in this class assigns them.
Imports System.Drawing
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimes
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Reports.PickListItem.Custom
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.LinkLabel
Imports Telerik.WinControls.UI.Docking
Imports QUAVIRA.Main.Screens.Tabpage.ThisSession
Imports CloudStreet.WinForms.Base
Imports System.ComponentModel
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace PickList.Details
''' <summary>
''' Only the three header label properties carry Implements clauses, so code typed against IFields
''' reaches just those labels. Every other member is public on the class itself and is reachable
''' only through a Fields reference.
''' </summary>
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Read once, at the end of the constructor, to give the tab strip its key handlers; no other
    ''' code in the class uses it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Order matters here. The three tabs must exist before the tab strip's list is built from
    ''' them, or the list would hold Nothing entries. Every Grid_Columns property is assigned before
    ''' the grid is created from the structure's type, so the shared column properties already hold
    ''' their GridColumn objects when the grid receives that type.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        'Header Panel
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Pick List Items"}
        ' Starts with no caption; the SubtitleText property declared below also starts as Nothing
        ' and is not copied into this label here.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is computed once from the current user's display name and role, joined by "
        ' - ". A display name "Name" with role "Role" shows "Name - Role". Because the string is
        ' built at construction, a later change of current user does not alter it. Auto-size is
        ' off and the text is top-right aligned.
        HeaderPanelUserInfoLabel = New Label With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        'Filter Panel
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        ' Same caption, font and colour as the expanded filter label; the only difference is
        ' vertical text orientation, so swapping between the two changes nothing but direction.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' The collapse and expand buttons, like every panel and tab action button in this class
        ' except the product selector button, use a height of 29, taller than the 23 used for
        ' filter inputs.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersand marks the access-key letter in the caption. Filter takes F and Clear takes
        ' L, leaving C free for the Cancel buttons on the tabs.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption, so nothing shows until text is written to it. Its font
        ' call is the only one in this class that passes True as the second argument.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' These three filter panel labels get Writable design permission explicitly; the header
        ' labels above are left at whatever their defaults are.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        'Tabs
        MainTab = New Tab With {.Name = "Main", .Caption = "Pick List Items"}
        ' Every tab, both Save buttons, Confirm, Discard and the notes controls use the "Pick
        ' Lists" security group. The visible data grid columns pass the same group. Among the
        ' controls that set a group, only the stock history button names a different one.
        MainTab.ControlPermissions.SecurityGroup = "Pick Lists"
        ' Both Cancel buttons share the Name "CancelButton" and neither sets IsDataAction, while
        ' each Save sets IsDataAction True. All four opt out of the default tab stop.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Pick Lists"

        ' Mirrors the Main tab: its own tab, Cancel and Save buttons, with the same names,
        ' captions, heights and group, so each tab carries a matching action pair.
        NotesTab = New Tab With {.Name = "Notes", .Caption = "Pick List Notes"}
        NotesTab.ControlPermissions.SecurityGroup = "Pick Lists"
        NotesCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        NotesSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        NotesSaveButton.ControlPermissions.SecurityGroup = "Pick Lists"

        ' The report tab holds the confirm and discard actions. The PickListItemReport_TabReport
        ' property declared for it is not created in this constructor, so it is still Nothing when
        ' construction finishes.
        PickListItemReportTab = New Tab With {.Name = "PickListItemReport", .Caption = "Report"}
        PickListItemReportTab.ControlPermissions.SecurityGroup = "Pick Lists"
        ' Confirm and Discard are data actions like the Save buttons but keep the default tab
        ' stop. Their access keys are O and D, which differ from the C and S taken by Cancel and
        ' Save.
        ConfirmPickListButton = New Button With {.Caption = "C&onfirm Pick List", .Name = "ConfirmPickList", .Height = 29, .IsDataAction = True}
        ConfirmPickListButton.ControlPermissions.SecurityGroup = "Pick Lists"
        DiscardPickListButton = New Button With {.Caption = "&Discard Pick List", .Name = "DiscardPickList", .Height = 29, .IsDataAction = True}
        DiscardPickListButton.ControlPermissions.SecurityGroup = "Pick Lists"

        ' Explicitly marked as not a data action, and grouped under "Stock Control" instead of
        ' "Pick Lists", so its permission follows a separate group from the rest of the screen.
        ViewStock_MovementButton = New Button With {.Caption = "Stock Histo&ry >>", .Name = "ViewStock_Movement", .Height = 29, .IsDataAction = False}
        ViewStock_MovementButton.ControlPermissions.SecurityGroup = "Stock Control"

        'Filter Fields
        DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        ' The product filter is a text box, not a combo box. Unlike every other filter input, it
        ' and its label are Readable instead of Writable. The ">>" button and the ProductID
        ' property sit beside it, but nothing in this class connects them.
        ProductIDFilterSelector = New NonMaskedTextBox With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
        ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readable
        ProductIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Product:"}
        ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readable
        ProductIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' The type, category and sub-category filters are created as empty combo boxes; this class
        ' adds no items to them.
        ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
        ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        ProductCategoryIDFilterComboBox = New ComboBox With {.Name = "ProductCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        ProductCategoryIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Category:"}
        ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        ProductSubCategoryIDFilterComboBox = New ComboBox With {.Name = "ProductSubCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        ProductSubCategoryIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Sub Category:"}
        ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        ' The eight check box filters all follow one pattern. Each has a hidden check box grid
        ' column for the same flag: Organic, Biodynamic, Fine Wine, Sparkling, Vegetarian, Vegan,
        ' HasStock and IsNotZero.
        IsOrganicFilterCheckBox = New CheckBox With {.Name = "IsOrganicFilterCheckBox", .IsFilter = True, .Height = 23}
        IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        IsOrganicFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Organic?:"}
        IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        IsBiodynamicFilterCheckBox = New CheckBox With {.Name = "IsBiodynamicFilterCheckBox", .IsFilter = True, .Height = 23}
        IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        IsBiodynamicFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Biodynamic?:"}
        IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        IsFineWineFilterCheckBox = New CheckBox With {.Name = "IsFineWineFilterCheckBox", .IsFilter = True, .Height = 23}
        IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        IsFineWineFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Fine Wine?:"}
        IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        IsSparklingFilterCheckBox = New CheckBox With {.Name = "IsSparklingFilterCheckBox", .IsFilter = True, .Height = 23}
        IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        IsSparklingFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Sparkling?:"}
        IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        IsVegetarianFilterCheckBox = New CheckBox With {.Name = "IsVegetarianFilterCheckBox", .IsFilter = True, .Height = 23}
        IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        IsVegetarianFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Vegetarian?:"}
        IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        IsVeganFilterCheckBox = New CheckBox With {.Name = "IsVeganFilterCheckBox", .IsFilter = True, .Height = 23}
        IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        IsVeganFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Vegan?:"}
        IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        ' The caption wording differs from the HasStock name; the matching hidden grid column uses
        ' the HASSTOCK field.
        HasStockFilterCheckBox = New CheckBox With {.Name = "HasStockFilterCheckBox", .IsFilter = True, .Height = 23}
        HasStockFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        HasStockFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "DP In Stock Only?:"}
        HasStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        ' Pairs with the hidden ISNOTZERO grid column defined below.
        IsNotZeroFilterCheckBox = New CheckBox With {.Name = "IsNotZeroFilterCheckBox", .IsFilter = True, .Height = 23}
        IsNotZeroFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        IsNotZeroFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Show Non-Zero Only?:"}
        IsNotZeroFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable

        'Notes
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Pick Lists"
        NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Writable
        NotesTextBox_Label = New Label With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Pick Lists"

        'Grid Columns
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The error button column is the only column pinned to the left. It passes 21 in the
        ' fourth argument, where the bookkeeping columns pass Nothing, yet stays Hidden like the
        ' error text column after it.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The hidden flag columns mirror the check box filters one for one and keep those fields
        ' in the grid's column set without showing them.
        Grid_Columns.HasStock = New GridColumn(PickListItem.Fields.HASSTOCK, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsBiodynamic = New GridColumn(PickListItem.Fields.ISBIODYNAMIC, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsFineWine = New GridColumn(PickListItem.Fields.ISFINEWINE, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotZero = New GridColumn(PickListItem.Fields.ISNOTZERO, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsOrganic = New GridColumn(PickListItem.Fields.ISORGANIC, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsSparkling = New GridColumn(PickListItem.Fields.ISSPARKLING, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsVegan = New GridColumn(PickListItem.Fields.ISVEGAN, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsVegetarian = New GridColumn(PickListItem.Fields.ISVEGETARIAN, ColumnType.CheckBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The ID columns are hidden numeric columns. PickListItemID's field constant is the same
        ' one passed to the grid constructor.
        Grid_Columns.PickListID = New GridColumn(PickListItem.Fields.PICKLISTID, ColumnType.NumericTextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PickListItemID = New GridColumn(PickListItem.Fields.PICKLISTITEMID, ColumnType.NumericTextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductCategoryID = New GridColumn(PickListItem.Fields.PRODUCTCATEGORYID, ColumnType.NumericTextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductID = New GridColumn(PickListItem.Fields.PRODUCTID, ColumnType.NumericTextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductSubCategoryID = New GridColumn(PickListItem.Fields.PRODUCTSUBCATEGORYID, ColumnType.NumericTextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductTypeID = New GridColumn(PickListItem.Fields.PRODUCTTYPEID, ColumnType.NumericTextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Visible columns begin here. Product, Product Type and the two location names are
        ' read-only text columns. They pass 156, 25, 50 and 50 in the eleventh argument, which the
        ' hidden columns leave as Nothing.
        Grid_Columns.ProductFullName = New GridColumn(PickListItem.Fields.PRODUCTFULLNAME, ColumnType.TextBoxColumn, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 156, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductTypeName = New GridColumn(PickListItem.Fields.PRODUCTTYPENAME, ColumnType.TextBoxColumn, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 25, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf splits the header over two lines. This column and the trigger quantity column
        ' carry the custom pattern and "g3" as their two format strings. A value of 1234.5 formats
        ' as "1,234.5" under the pattern and as "1.23e+03" under g3, so the two strings can render
        ' one value differently.
        Grid_Columns.SuggestedQty = New GridColumn(PickListItem.Fields.SUGGESTEDQTY, ColumnType.NumericTextBoxColumn, "Suggested" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, Nothing, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' This column and Notes are the only Writable grid columns, and this is the only column
        ' with a Sum summary. It is also the only one passing 0 and 100000000000.0 in the two
        ' arguments before its group. Its "n0" formats drop decimals with grouping, so 1234.6
        ' shows as "1,235".
        Grid_Columns.ActualItemQty = New GridColumn(PickListItem.Fields.ACTUALITEMQTY, ColumnType.NumericTextBoxColumn, "Actual" & vbCrLf & "Pick Qty", 60, PinnedColumnPosition.None, PermissionType.Writable, False, False, False, False, Nothing, 0, 100000000000.0, "Pick Lists", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' The from and to location names are read-only text columns with the same 50 value in the
        ' eleventh argument.
        Grid_Columns.FromStockLocationName = New GridColumn(PickListItem.Fields.FROMSTOCKLOCATIONNAME, ColumnType.TextBoxColumn, "From Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 50, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeToStockLocationName = New GridColumn(PickListItem.Fields.COMPOSITETOSTOCKLOCATIONNAME, ColumnType.TextBoxColumn, "To Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 50, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Editable per-item notes column, distinct from the NotesTextBox control on the Notes tab;
        ' it passes 100 in the eleventh argument.
        Grid_Columns.Notes = New GridColumn(PickListItem.Fields.NOTES, ColumnType.TextBoxColumn, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.Writable, False, False, False, False, 100, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Separator-type column assigned between Notes and the quantity columns. It passes 5 in
        ' the fourth argument, where the error button passes 21, and it is the only visible column
        ' with no group.
        Grid_Columns.PostSeparator39833 = New GridColumn("PostSeparator39833", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AvailablePickingQty = New GridColumn(PickListItem.Fields.AVAILABLEPICKINGQTY, ColumnType.NumericTextBoxColumn, "From Location" & vbCrLf & "Available Qty", 60, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, Nothing, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The from-location stock quantity stays hidden, while the available picking quantity
        ' beside it is the visible from-location figure.
        Grid_Columns.FromStockQty = New GridColumn(PickListItem.Fields.FROMSTOCKQTY, ColumnType.NumericTextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Read-only and formatted with "n0" in both format slots, like the available quantity
        ' column, so decimals never appear in these two columns.
        Grid_Columns.ToStockQty = New GridColumn(PickListItem.Fields.TOSTOCKQTY, ColumnType.NumericTextBoxColumn, "To Depot" & vbCrLf & "Current Qty", 60, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, Nothing, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The last column assigned. The grid is created only after this line, so every shared
        ' column property is populated first.
        Grid_Columns.ToMinTargetQty = New GridColumn(PickListItem.Fields.TOMINTARGETQTY, ColumnType.NumericTextBoxColumn, "To Depot" & vbCrLf & "Trigger Qty", 90, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, Nothing, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

        'Grid
        Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), PickListItem.Fields.PICKLISTITEMID, PermissionType.Writable, False, False, False, False, False, False, "Pick Lists", False, Nothing, Nothing, Nothing, False, False)

        'Tabstrip
        Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of Tab)({MainTab, NotesTab, PickListItemReportTab}), "Main")
        ' Runs after the tab strip is built from MainTab, NotesTab and PickListItemReportTab, with
        ' "Main" as the second argument, which matches MainTab's Name. This call is the only use
        ' of the stored configuration.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' These three properties alone implement IFields; the remaining properties are not part of
    ''' that interface.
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
    ''' <summary>
    ''' The value is set by an initializer, so every instance has the same screen ID before the
    ''' constructor body runs.
    ''' </summary>
    Public Property AppScreenID() As System.Nullable(Of Integer) = 234
    Public Property Tabs As TabStrip
    Public Property MainTab As Tab
    Public Property NotesTab As Tab
    Public Property PickListItemReportTab As Tab

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property NotesSaveButton As Button
    Public Property NotesCancelButton As Button

    ''' <summary>
    ''' Declared but not created in the constructor, so it is Nothing after construction.
    ''' </summary>
    Public Property PickListItemReport_TabReport As Report
    Public Property ConfirmPickListButton As Button
    Public Property DiscardPickListButton As Button
    Public Property ViewStock_MovementButton As Button

    'Filter Fields
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label
    Public Property ProductIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' Not assigned anywhere in this class, so it stays Nothing unless a caller sets it.
    ''' </summary>
    Public Property ProductID() As System.Nullable(Of Integer)
    Public Property ProductIDFilterSelector_Button As Button
    Public Property ProductIDFilterSelector_Label As Label
    Public Property ProductTypeIDFilterComboBox As ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As Label
    Public Property ProductCategoryIDFilterComboBox As ComboBox
    Public Property ProductCategoryIDFilterComboBox_Label As Label
    Public Property ProductSubCategoryIDFilterComboBox As ComboBox
    Public Property ProductSubCategoryIDFilterComboBox_Label As Label
    Public Property IsOrganicFilterCheckBox As CheckBox
    Public Property IsOrganicFilterCheckBox_Label As Label
    Public Property IsBiodynamicFilterCheckBox As CheckBox
    Public Property IsBiodynamicFilterCheckBox_Label As Label
    Public Property IsFineWineFilterCheckBox As CheckBox
    Public Property IsFineWineFilterCheckBox_Label As Label
    Public Property IsSparklingFilterCheckBox As CheckBox
    Public Property IsSparklingFilterCheckBox_Label As Label
    Public Property IsVegetarianFilterCheckBox As CheckBox
    Public Property IsVegetarianFilterCheckBox_Label As Label
    Public Property IsVeganFilterCheckBox As CheckBox
    Public Property IsVeganFilterCheckBox_Label As Label
    Public Property HasStockFilterCheckBox As CheckBox
    Public Property HasStockFilterCheckBox_Label As Label
    Public Property IsNotZeroFilterCheckBox As CheckBox
    Public Property IsNotZeroFilterCheckBox_Label As Label
    ''' <summary>
    ''' These nullable state values start as Nothing, and no code in this class reads or writes
    ''' them. Nothing is how an unset ID, date or flag appears to callers until one is assigned.
    ''' </summary>
    Public Property ConfirmedDateTime() As System.Nullable(Of DateTime) = Nothing
    Public Property FromLocationID() As System.Nullable(Of Integer) = Nothing
    Public Property IsUnconfirmed() As Boolean? = Nothing
    Public Property PickListID() As System.Nullable(Of Integer) = Nothing
    Public Property StockTypeID() As System.Nullable(Of Integer) = Nothing
    ''' <summary>
    ''' Kept apart from the subtitle label; setting this property does not change the label's
    ''' caption in this class.
    ''' </summary>
    Public Property SubtitleText As String = Nothing
    Public Property ToLocationID() As System.Nullable(Of Integer) = Nothing

    ''' <summary>
    ''' A nullable Boolean with three states: Nothing, True and False. Callers must handle Nothing
    ''' separately from False.
    ''' </summary>
    Public Property PopulateWithSuggestion() As System.Nullable(Of Boolean) = Nothing
    Public Property NotesTextBox_Label As Label

    Public Property NotesTextBox As NonMaskedTextBox
    Public Property Grid As Grid

    ''' <summary>
    ''' Every property in this structure is Shared, so all Fields instances share one set of column
    ''' definitions. Constructing another Fields replaces every GridColumn object, and later reads
    ''' through any instance return the newer ones.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property HasStock As GridColumn
        Public Shared Property IsBiodynamic As GridColumn
        Public Shared Property IsFineWine As GridColumn
        Public Shared Property IsNotZero As GridColumn
        Public Shared Property IsOrganic As GridColumn
        Public Shared Property IsSparkling As GridColumn
        Public Shared Property IsVegan As GridColumn
        Public Shared Property IsVegetarian As GridColumn
        Public Shared Property PickListID As GridColumn
        Public Shared Property PickListItemID As GridColumn
        Public Shared Property ProductCategoryID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property ProductSubCategoryID As GridColumn
        Public Shared Property ProductTypeID As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property ProductTypeName As GridColumn
        Public Shared Property SuggestedQty As GridColumn
        Public Shared Property ActualItemQty As GridColumn
        Public Shared Property FromStockLocationName As GridColumn
        Public Shared Property CompositeToStockLocationName As GridColumn
        Public Shared Property Notes As GridColumn
        Public Shared Property PostSeparator39833 As GridColumn
        Public Shared Property AvailablePickingQty As GridColumn
        Public Shared Property FromStockQty As GridColumn
        Public Shared Property ToStockQty As GridColumn
        Public Shared Property ToMinTargetQty As GridColumn
    End Structure
End Class
End Namespace
