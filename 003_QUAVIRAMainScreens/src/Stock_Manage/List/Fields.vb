' Builds every control, filter input, tab and grid definition for a "Manage Stock" screen and
' exposes them as properties. The constructor does all of the work in one pass. It creates the
' header labels, then the filter-panel labels and buttons, the action buttons, and one input plus
' a caption label for each filter section. It then fills the grid columns, the Grid and the tab
' strip. Grid columns live as shared properties of the nested Grid_Columns structure, so they must
' be assigned before the Grid is built from that structure's type, and each new instance
' overwrites them. Access rules are declared per control through ControlPermissions: design
' permission types on filter controls, and security group names on the tab, action buttons,
' columns and dropdown items.
Imports CloudStreet.WinForms.Controls.Buttons
Imports QUAVIRA.Common.DAL.Silos

Namespace Stock_Manage.List
    ''' <summary>
    ''' Nothing in this class adds controls to a form or attaches event handlers; it only creates
    ''' and configures them. Only the three header labels carry Implements clauses. The filter,
    ''' button, tab and grid properties can therefore be reached only through this concrete type,
    ''' not through IFields.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set once from the constructor argument and ReadOnly afterwards. Within this class it is
        ''' read in one place only: when the tab strip's custom key handlers are set up at the end
        ''' of construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' These three labels are the only members bound to IFields, so code working through the
        ''' interface sees only them. Renaming or retyping one must keep the interface member it
        ''' implements.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Created with a font and colour but no caption, so whatever text it shows has to be
        ''' assigned outside this constructor.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The Filter and Clear buttons get a caption and a height but no Name and no security
        ''' group, unlike the three action buttons further down.
        ''' </summary>
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The collapse (&lt;&lt;) and expand (&gt;&gt;) buttons pair with the two "Filters"
        ''' labels. Like every button here that is given a height, they use 29, while filter inputs
        ''' use 23.
        ''' </summary>
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The filter validation label uses its own font arguments and an RGB colour from
        ''' Color.FromArgb. Like both "Filters" labels, it has its design permission type set to
        ''' None.
        ''' </summary>
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nullable integer that starts at 289 for every new instance. It is not read anywhere in
        ''' this class, and callers may overwrite it or set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 289
        ''' <summary>
        ''' Assigned as the last step of the constructor around the single GridTab, so it is still
        ''' Nothing while the rest of construction runs.
        ''' </summary>
        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

        ''' <summary>
        ''' The only tab placed in Tabs. Its Name, "Grid", is the same text passed as the TabStrip's
        ''' second argument, so the two should change together.
        ''' </summary>
        Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' All three action buttons share the "Stock Control" security group, and all three have a
        ''' Name set. Only the export button is created with IsDataAction False.
        ''' </summary>
        Public Property AddStock_AddButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property RefreshCurrentStockButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button

        'Start of DB Search Filter
        Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Each filter section except Stock Type pairs an input property with a matching _Label
        ''' property. The product section also has a selector button.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of DB Search Filter


        'Start of Depot Filter
        Public Property LocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Its caption reads "Depot:", matching the "Depot" header on the LocationName grid column,
        ''' even though the property name uses LocationID.
        ''' </summary>
        Public Property LocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Depot Filter


        'Start of Stock Location Filter
        Public Property StockLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Stock location filter combo; the grid has both a StockLocationID column and a "Stock
        ''' Location" name column built from the matching fields.
        ''' </summary>
        Public Property StockLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Stock Location Filter

        'Start of Product Type Filter
        Public Property ProductTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Product type, category and sub category are three independent combo boxes here. No link
        ''' between their contents or selections is set up in this class.
        ''' </summary>
        Public Property ProductTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Product Type Filter

        'Start of Product Category Filter
        Public Property ProductCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Product Category Filter

        'Start of Product Sub Category Filter
        Public Property ProductSubCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductSubCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Product Sub Category Filter

        'Start of Product Tag Filter
        Public Property ProductTagIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Tag filter combo; like the other combos, it gets no items, data source or initial
        ''' selection in the constructor.
        ''' </summary>
        Public Property ProductTagIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Product Tag Filter

        'Start of Allow Organic Filter
        Public Property IsOrganicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' Six yes/no checkbox filters follow: organic, biodynamic, fine wine, sparkling,
        ''' vegetarian and vegan. Each has a CheckBox grid column built from the same-named field.
        ''' </summary>
        Public Property IsOrganicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Allow Organic Filter

        'Start of Allow Biodynamic Filter
        Public Property IsBiodynamicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsBiodynamicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Allow Biodynamic Filter

        'Start of Allow Fine Wine Filter
        Public Property IsFineWineFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsFineWineFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Allow Fine Wine Filter

        'Start of Allow Sparkling Filter
        Public Property IsSparklingFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsSparklingFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Allow Sparkling Filter


        'Start of Allow Vegetarian Filter
        Public Property IsVegetarianFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' Vegetarian and vegan are separate checkboxes with separate grid columns. This class does
        ''' not tie one to the other.
        ''' </summary>
        Public Property IsVegetarianFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Allow Vegetarian Filter

        'Start of Allow Vegan Filter
        Public Property IsVeganFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsVeganFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Allow Vegan Filter

        'Start of Product ID Filter
        Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Holds the chosen product id for the product selector. The constructor never assigns it,
        ''' so it stays Nothing until other code sets it. The selector itself is a plain text box,
        ''' not a combo.
        ''' </summary>
        Public Property ProductID As Integer?
        ''' <summary>
        ''' The &gt;&gt; selector button sits beside the product text box. It is created with
        ''' nothing but a caption.
        ''' </summary>
        Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Product ID Filter


        'Start of Active Only Filter
        Public Property IsActiveFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' The active-only checkbox filter corresponds to the grid's IsActive column, which is
        ''' built from the ISACTIVE field.
        ''' </summary>
        Public Property IsActiveFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        'End of Active Only Filter


        'Start of Stock Type Filter
        Public Property StockTypeIDFilter As Integer?
        ''' <summary>
        ''' The Stock Type section creates no control. StockTypeIDFilter starts as Nothing and
        ''' IsStockItemFilter as False until code outside this class sets them, while the grid still
        ''' defines StockTypeID and IsStockItem columns.
        ''' </summary>
        Public Property IsStockItemFilter As Boolean
        'End of Stock Type Filter

        Public Sub New(configuration As Configuration)

            ' The configuration is stored first but is only used at the very end, once Tabs
            ' exists.
            _cfg = configuration

            'Start of Labels
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Manage Stock"}
            ' The sub title gets a font and a colour but no caption here.
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
            ' The user text is fixed once, as DisplayName & " - " & UserRole. For example, a user
            ' shown as D with role R gets "D - R". It is not refreshed if the current user changes
            ' later, and a current user must already be set when the constructor runs, since both
            ' of its members are read here.
            Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

            ' Two labels carry the same "Filters" caption, one for each state of the filter panel.
            ' The collapsed one differs only in having TextOrientation set to Vertical.
            Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White}
            Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .TextOrientation = Orientation.Vertical}

            'Start of Buttons
            Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
            ' Captions with an ampersand follow the Windows Forms access-key style. On this screen
            ' the marked letters are F, L, U, O and X, so a new caption should pick a letter that
            ' is not already taken.
            Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
            Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' The validation label is the only label in this class created with True as the second
            ' font argument.
            Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' The two "Filters" labels and the validation label get design permission None. So
            ' does every filter input and caption label, except the product selector's text box
            ' and label, which get View.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            ' Users see "Current Stock" on the tab, while code refers to it by the Name "Grid".
            Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Current Stock"}
            ' The "Stock Control" group string is repeated on the tab, the action buttons, the
            ' data columns, the grid and most dropdown items. A misspelling in any one copy gives
            ' that element a different group from the rest.
            Me.GridTab.ControlPermissions.SecurityGroup = "Stock Control"

            'Start of Add Stock Button
            Me.AddStock_AddButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "Add &Unlisted Stock", .Height = 29, .Name = "AddStock_Add", .IsDataAction = True}
            ' The action buttons' Name strings drop the Button suffix of their property names:
            ' AddStock_Add, RefreshCurrentStock and ExportReport. Anything that finds these
            ' buttons by Name must use exactly these strings.
            Me.AddStock_AddButton.ControlPermissions.SecurityGroup = "Stock Control"
            'End of Add Stock Button

            'Start of Refresh Current Stock Button
            Me.RefreshCurrentStockButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "Refresh Current St&ock", .Height = 29, .Name = "RefreshCurrentStock", .IsDataAction = True}
            ' Created as a data action, like the add button, and in the same security group.
            Me.RefreshCurrentStockButton.ControlPermissions.SecurityGroup = "Stock Control"
            'End of Refresh Current Stock Button

            'Start of Export to Excel Button
            Me.ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "E&xport to Excel", .Height = 29, .Name = "ExportReport", .IsDataAction = False}
            ' The export button shares the tab's security group but is the one action button
            ' marked IsDataAction False.
            Me.ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"
            'End of Export to Excel Button

            'Start of DB Search Filter
            Me.DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.IsFilter = True, .Name = "DBSearchTextFilterTextBox", .Height = 23}
            ' Filter inputs are created with IsFilter True, Height 23 and a Name equal to their
            ' property name, so code that matches filters by Name can use the property name as it
            ' stands.
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            ' Filter caption labels are drawn in white, like the header and "Filters" labels. Each
            ' one sets only ForeColor and Caption, with no font override.
            Me.DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of DB Search Filter

            'Start of Depot Filter
            Me.LocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.IsFilter = True, .Name = "LocationIDFilterComboBox", .Height = 23}
            ' Combo filters are created empty. Nothing here assigns items, a data source or a
            ' selected value.
            Me.LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            ' The Depot label follows the same pattern as every other filter caption: white text
            ' and design permission None.
            Me.LocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Depot:"}
            Me.LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Depot Filter

            'Start of Stock Location Filter
            Me.StockLocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.IsFilter = True, .Name = "StockLocationIDFilterComboBox", .Height = 23}
            ' Design permission None on this combo matches the other combo filters. Only the
            ' product selector differs.
            Me.StockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.StockLocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Stock Location:"}
            Me.StockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Stock Location Filter

            'Start of Product Type Filter
            Me.ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.IsFilter = True, .Name = "ProductTypeIDFilterComboBox", .Height = 23}
            ' The Name string must stay identical to the property name to keep the pattern shared
            ' by all filter inputs here.
            Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.ProductTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Type:"}
            Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Product Type Filter

            'Start of Product Category Filter
            Me.ProductCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.IsFilter = True, .Name = "ProductCategoryIDFilterComboBox", .Height = 23}
            ' The category combo has no dependency on the product type combo in this constructor,
            ' and it is built in the same way.
            Me.ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.ProductCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Category:"}
            Me.ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Product Category Filter

            'Start of Product Sub Category Filter
            Me.ProductSubCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.IsFilter = True, .Name = "ProductSubCategoryIDFilterComboBox", .Height = 23}
            ' The sub category combo is also built independently. No parent combo or cascade is
            ' set up here.
            Me.ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.ProductSubCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Sub Category:"}
            Me.ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Product Sub Category Filter

            'Start of Product Tag Filter
            Me.ProductTagIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.IsFilter = True, .Name = "ProductTagIDFilterComboBox", .Height = 23}
            ' The tag filter follows the same IsFilter, Name and Height settings as the other
            ' combos.
            Me.ProductTagIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.ProductTagIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Tag:"}
            Me.ProductTagIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Product Tag Filter

            'Start of Allow Organic Filter
            Me.IsOrganicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.IsFilter = True, .Name = "IsOrganicFilterCheckBox", .Height = 23}
            ' Checkbox filters set no checked value, so each one starts in the control's default
            ' state.
            Me.IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            ' Checkbox captions end in "?:", unlike combo captions, which end in ":" alone.
            Me.IsOrganicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Organic?:"}
            Me.IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Allow Organic Filter

            'Start of Allow Biodynamic Filter
            Me.IsBiodynamicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.IsFilter = True, .Name = "IsBiodynamicFilterCheckBox", .Height = 23}
            ' The biodynamic checkbox mirrors the organic one in every setting except its name and
            ' caption.
            Me.IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.IsBiodynamicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Biodynamic?:"}
            Me.IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Allow Biodynamic Filter

            'Start of Allow Fine Wine Filter
            Me.IsFineWineFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.IsFilter = True, .Name = "IsFineWineFilterCheckBox", .Height = 23}
            ' The fine wine checkbox is paired with the grid's IsFineWine column, which is built
            ' from the ISFINEWINE field.
            Me.IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.IsFineWineFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Fine Wine?:"}
            Me.IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Allow Fine Wine Filter

            'Start of Allow Sparkling Filter
            Me.IsSparklingFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.IsFilter = True, .Name = "IsSparklingFilterCheckBox", .Height = 23}
            ' The sparkling checkbox is paired with the IsSparkling grid column, which is built
            ' from the ISSPARKLING field.
            Me.IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.IsSparklingFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Sparkling?:"}
            Me.IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Allow Sparkling Filter

            'Start of Allow Vegetarian Filter
            Me.IsVegetarianFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.IsFilter = True, .Name = "IsVegetarianFilterCheckBox", .Height = 23}
            ' The vegetarian checkbox is paired with the IsVegetarian column.
            Me.IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.IsVegetarianFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Vegetarian?:"}
            Me.IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Allow Vegetarian Filter

            'Start of Allow Vegan Filter
            Me.IsVeganFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.IsFilter = True, .Name = "IsVeganFilterCheckBox", .Height = 23}
            ' The vegan checkbox is paired with the IsVegan column.
            Me.IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.IsVeganFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Vegan?:"}
            Me.IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Allow Vegan Filter

            'Start of Product ID Filter
            Me.ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.IsFilter = True, .Name = "ProductIDFilterSelector", .Height = 23}
            ' The product selector text box and its label are the only filter controls given
            ' design permission View instead of None.
            Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View

            Me.ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product:"}
            ' The label's View permission matches its text box, so the two stay under the same
            ' rule.
            Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View

            ' Only the caption is set on this button. It has no Name, Height, IsFilter flag or
            ' permission, so any rule that selects controls by those settings does not include it.
            Me.ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>"}
            'End of Product ID Filter


            'Start of Active Only Filter
            Me.IsActiveFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.IsFilter = True, .Name = "IsActiveFilterCheckBox", .Height = 23}
            ' The active-only checkbox goes back to design permission None, like the other
            ' checkboxes.
            Me.IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

            Me.IsActiveFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            ' Its caption is "Active Only?:", following the checkbox caption style.
            Me.IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
            'End of Active Only Filter

            'Start of Grid Columns
            Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Required
            ' These bookkeeping columns use literal names instead of Movement_CurrentStock.Fields
            ' constants. They have no header text and Edit permission, and apart from the error
            ' button column they pass identical arguments.
            Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Required
            Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Required
            Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Required
            ' The error button column alone is pinned to the left. It passes 21 in the fourth
            ' argument, the position that holds 60 for StockQty and 100 for the dropdown column.
            Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Required
            Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Required

            ' ID and flag columns take their names from Movement_CurrentStock.Fields and have no
            ' header text and Edit permission. ID columns use NumberField and flag columns use
            ' CheckBox.
            Grid_Columns.CurrentStockID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.CURRENTSTOCKID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISACTIVE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsBiodynamic = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISBIODYNAMIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsFineWine = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISFINEWINE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsOrganic = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISORGANIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsSparkling = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISSPARKLING, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsStockItem sits among the flag columns, although no checkbox filter exists for it.
            ' Only the IsStockItemFilter property relates to it.
            Grid_Columns.IsStockItem = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISSTOCKITEM, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsVegan = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISVEGAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsVegetarian = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.ISVEGETARIAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Six ID columns have a filter combo with a matching name: LocationID,
            ' StockLocationID, ProductTypeID, ProductCategoryID, ProductSubCategoryID and
            ' ProductTagID. ProductID relates to the product selector, while CurrentStockID and
            ' StockTypeID have no filter control.
            Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.LOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PRODUCTID is also the field passed to the Grid constructor, so renaming this field
            ' constant affects both the column and the grid.
            Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductSubCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.PRODUCTSUBCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTagID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.PRODUCTTAGID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.PRODUCTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The stock location ID column pairs with the StockLocationName display column defined
            ' further down.
            Grid_Columns.StockLocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.STOCKLOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The StockTypeID column is defined here although the Stock Type filter section
            ' created no control.
            Grid_Columns.StockTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.STOCKTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Display columns carry header text, View permission and the "Stock Control" group as
            ' the fourteenth argument. The eleventh argument is 50 for both location names, 156
            ' for the product name and 5 for the product number.
            Grid_Columns.LocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.LOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Depot", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.STOCKLOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The product name column uses the same arguments as the location name columns, except
            ' for its header and the 156 in the eleventh position.
            Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, 156, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The product number column is shown as Text even though it holds a number text field,
            ' so values are not passed through a numeric format.
            Grid_Columns.ProductNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.PRODUCTNOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, 5, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' StockQty is the only column with a SUM summary, right alignment and "n0" format
            ' strings. "n0" is the standard .NET numeric format with group separators and no
            ' decimals, so 1500 shows as 1,500 under a culture that groups with commas. vbCrLf
            ' splits the header over two lines.
            Grid_Columns.StockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(Movement_CurrentStock.Fields.STOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.NumberField, "Stock" & vbCrLf & "Item Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.SUM, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            ' The row action menu is pinned to the right, and its column is in the "Universal Full
            ' Access" group. Each of its ten items names its own group: "Stock Control", "Product
            ' Prices", "Supplier Prices" or "Products". Each item repeats the column name
            ' "GridDropdownButton" as its fourth argument. The GRID_ identifiers are plain
            ' strings, so any handler comparing against them fails quietly on a misspelling.
            Grid_Columns.GridDropdownButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GridDropdownButton", CloudStreet.WinForms.Controls.Grids.ColumnType.GridDropdownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.NONE, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem) From {
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_TOTALBUTTON", "Total Stock >>", Nothing, "GridDropdownButton", "Stock Control", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'View Total Stock
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_LOCATIONBUTTON", "Depot Stock >>", Nothing, "GridDropdownButton", "Stock Control", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'View Location Stock
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWPRODUCTPRICEBUTTON", "Product Prices >>", Nothing, "GridDropdownButton", "Product Prices", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'View Product Prices
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSUPPLIERPRICEBUTTON", "Supplier Prices >>", Nothing, "GridDropdownButton", "Supplier Prices", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'View Supplier Prices
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product Details >>", Nothing, "GridDropdownButton", "Products", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'Edit Product (full access)
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCKTARGETBUTTON", "Stock Targets >>", Nothing, "GridDropdownButton", "Stock Control", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'View Stock Targets
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", Nothing, "GridDropdownButton", "Stock Control", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'View Stock Movements
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSTOCK_MOVEBUTTON", "Move Stock", Nothing, "GridDropdownButton", "Stock Control", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'Move Stock
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSTOCK_SCRAPBUTTON", "Scrap Stock", Nothing, "GridDropdownButton", "Stock Control", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing), 'Scrap Stock
                New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSTOCK_CORRECTIONBUTTON", "Stock Correction", Nothing, "GridDropdownButton", "Stock Control", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing) 'Adjust Stock
                }, Nothing, Nothing, Nothing)
            'End of Grid Columns

            Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Movement_CurrentStock.Fields.PRODUCTID, CloudStreet.WinForms.Security.PermissionType.None, False, False, False, False, True, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

            ' The Grid assigned just above receives GetType(Grid_Columns), not column objects, so
            ' every shared column property must be assigned before that call. Creating the Grid
            ' earlier would pass a type whose properties are still Nothing. The TabStrip then
            ' wraps a one-element list holding GridTab.
            Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip({Me.GridTab}.ToList(), "Grid")
            ' Must follow the assignment of Tabs, since it is called on that instance. This is the
            ' only place the stored configuration is used.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Columns are Shared properties, so there is one set per process, not one per Fields
        ''' instance. Each constructor run replaces every one of them, and code reading Grid_Columns
        ''' after a second Fields is built sees the newer objects. Being Friend, the structure is
        ''' visible only inside its assembly.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn 'Required
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn 'Required
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn 'Required
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn 'Required
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn 'Required
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn 'Required

            ''' <summary>
            ''' Data columns below are named from Movement_CurrentStock.Fields and assigned in the
            ''' constructor's second group of columns.
            ''' </summary>
            Public Shared Property CurrentStockID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsActive As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsBiodynamic As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsFineWine As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsOrganic As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsSparkling As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsStockItem As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsVegan As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsVegetarian As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductSubCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductTagID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Display columns with header text: location names, product name and number, and the
            ''' summed stock quantity.
            ''' </summary>
            Public Shared Property LocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockLocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property StockQty As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The dropdown column whose menu items open related views and the move, scrap and
            ''' correction actions.
            ''' </summary>
            Public Shared Property GridDropdownButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Assigned in the constructor through the unqualified name Grid, after all Grid_Columns
        ''' members are set and before Tabs is built.
        ''' </summary>
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

    End Class

End Namespace
