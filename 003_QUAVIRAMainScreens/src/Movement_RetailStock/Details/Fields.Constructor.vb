Imports CloudStreet.WinForms

Namespace Movement_RetailStock.Details
    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' This builds every label, filter, column, grid and tab for the screen in one pass. Order
        ''' matters in three places: each grid's columns before that grid, both tabs before the
        ''' TabStrip, and _cfg before UseCustomKeyHandlers.
        ''' </summary>
        Public Sub New(configuration As Base.Configuration)

            ' AppScreenID is assigned as a literal before any control is built. Nothing later in
            ' this constructor reads it or builds on it, so the setup below does not depend on its
            ' value.
            AppScreenID = 658
            ' This is stored before anything uses it. The last line of the constructor passes it
            ' to Tabs.UseCustomKeyHandlers.
            _cfg = configuration

            ' The title caption "Retail Stock List" is the same text as the GridTab caption set
            ' further down. If one is reworded, the header and the tab will no longer match.
            ' GetFont is called here with a size only, as it is for every label except the
            ' validation label.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Retail Stock List"}
            ' No Caption is given, so this subtitle starts with the Label type's own default and
            ' nothing in this constructor fills it in. It is one size below the title (12 against
            ' 14). It is the only control here drawn in Color.Yellow.
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' The caption is built once from the current user when the screen is created. Nothing
            ' in this constructor refreshes it.
            HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            ' The expanded filter heading shares font size 14 and white text with the header
            ' title, so the two headings look alike. It keeps the default orientation, because
            ' only the collapsed copy sets TextOrientation.
            FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
            ' This has the same caption as the expanded label, but is drawn vertically for the
            ' collapsed panel.
            FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons are captioned "<<" and ">>". Neither gets a Name,
            ' security group or design permission here. Their height of 29 matches the Filter,
            ' Clear and export buttons, so every sized button in the panel is one height.
            FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
            ' The same ">>" caption is used again by the product and supplier selector buttons
            ' further down. The caption alone does not tell these buttons apart; only their field
            ' names do.
            FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' This gives the access letters F for Filter and L for Clear. Keep them distinct from
            ' the export buttons' X and E.
            FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            ' The ampersand sits before the l, so the access key for Clear is L rather than C.
            ' Moving it would change which key triggers the button, and F is already held by
            ' Filter.
            FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' This label's colour is given as red, green and blue components through
            ' Color.FromArgb, where every other control uses a named colour. GetFont is passed a
            ' second argument, True, on top of size 8. Nothing in this constructor changes the
            ' caption after this.
            Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only three labels get a design permission at this point: the two filter headings and
            ' the validation label. The header labels and the panel buttons above are left with
            ' whatever ControlPermissions they start with.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' The Name values "Grid" and "Categorised" are separate from the captions. "Grid" is
            ' passed again when the TabStrip is built at the end, so the two must stay equal.
            GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Retail Stock List"}
            ' Both tabs belong to the "Stock Control" group. The export buttons, the grid columns
            ' and both grids use the same group.
            GridTab.ControlPermissions.SecurityGroup = "Stock Control"
            ' The Name "Categorised" appears nowhere else in this constructor, unlike "Grid". So
            ' only GridTab's Name is tied to the TabStrip call at the end. The caption uses the
            ' same wording as the categorised export button.
            CategorisedTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "Categorised", .Caption = "Retail Stock Categorised"}
            ' As with every ControlPermissions setting in this constructor, the group is set in a
            ' statement of its own after the object is built, not inside the With block. The grid
            ' columns are the exception: they take the group as a constructor argument.
            CategorisedTab.ControlPermissions.SecurityGroup = "Stock Control"

            ' The ampersand marks the access letter in the usual Windows Forms way. This button
            ' uses X and the categorised export uses E, so the two do not share a key.
            ' IsDataAction is set separately on each of the two buttons.
            ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "E&xport Retail Stock Report", .Name = "ExportReport", .Height = 29, .IsDataAction = True}
            ' The two export buttons are given Names "ExportReport" and "ExportCategorisedReport".
            ' Unlike the filter inputs, these Names do not equal their field names, which carry a
            ' Button suffix.
            ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"
            ' This button is built like ExportReportButton apart from two differences.
            ' IsDataAction is False here and True there. Its access letter E is the first
            ' character of its caption, while the other button marks the x.
            ExportCategorisedReportButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "&Export Retail Stock Categorised Report", .Name = "ExportCategorisedReport", .Height = 29, .IsDataAction = False}
            ExportCategorisedReportButton.ControlPermissions.SecurityGroup = "Stock Control"

            ' Every filter input here has IsFilter set and a Name equal to its field name, while
            ' the labels carry neither. Keep that pattern when adding a filter.
            DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Each filter label's caption ends with a colon, and the check-box labels put a
            ' question mark before it. Labels get no Name or IsFilter. The only thing linking a
            ' label to its input is the _Label suffix on the field name.
            DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Product type, category and sub-category are three separate combo boxes, each on its
            ' own ID field. Nothing in this constructor fills their lists or makes one depend on
            ' another's selection. Each is 23 high like every text and combo filter.
            ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Every combo-box filter takes Execute, as most inputs do. Only the two selector text
            ' boxes and their labels take Select.
            ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ProductTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Type:"}
            ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The category combo pairs with the Integer column PRODUCTCATEGORYID. The categorised
            ' grid also shows PRODUCTCATEGORYNAME as text.
            ProductCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ProductCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Category:"}
            ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The sub-category combo pairs with PRODUCTSUBCATEGORYID. Its display counterpart in
            ' the categorised grid is PRODUCTSUBCATEGORYNAME, whose header reads "Sub-Category"
            ' with a hyphen, while this label says "Sub Category".
            ProductSubCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductSubCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ProductSubCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product Sub Category:"}
            ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Product is chosen through a text box plus the ">>" button below rather than a combo
            ' box. The box and its label take Select permission, where most filters take Execute.
            ' Keep the label's permission matched to its box.
            ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = Security.PermissionType.Select
            ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Product:"}
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Select
            ' Unlike the filter inputs, this button is given no Name, IsFilter, Height or design
            ' permission. So it is not one of the IsFilter controls, and it takes its height from
            ' the Button type rather than 23 or 29.
            ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>"}
            ' Each tick-box filter pairs with a Boolean column further down, here
            ' Grid_Columns.IsOrganic on ISORGANIC. Its height of 23 matches the text and combo
            ' filters, so every filter input is one height.
            IsOrganicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsOrganicFilterCheckBox", .IsFilter = True, .Height = 23}
            IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' The check-box captions are phrased as questions ending "?:". That sets them apart
            ' from the lookup labels such as "Product Type:" and "Producer:".
            IsOrganicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Organic?:"}
            IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Organic and biodynamic are independent boxes on separate fields, ISORGANIC and
            ' ISBIODYNAMIC. Nothing here ties one to the other, so both can be ticked at once.
            IsBiodynamicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsBiodynamicFilterCheckBox", .IsFilter = True, .Height = 23}
            IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsBiodynamicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Biodynamic?:"}
            IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Fine wine and sparkling likewise have separate boxes and separate Boolean fields,
            ' and either can be set without the other.
            IsFineWineFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsFineWineFilterCheckBox", .IsFilter = True, .Height = 23}
            IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsFineWineFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Fine Wine?:"}
            IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            IsSparklingFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsSparklingFilterCheckBox", .IsFilter = True, .Height = 23}
            IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsSparklingFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Sparkling?:"}
            IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Vegetarian and vegan are separate boxes on ISVEGETARIAN and ISVEGAN. Ticking one
            ' does not set the other in this constructor.
            IsVegetarianFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsVegetarianFilterCheckBox", .IsFilter = True, .Height = 23}
            IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsVegetarianFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Vegetarian?:"}
            IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            IsVeganFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsVeganFilterCheckBox", .IsFilter = True, .Height = 23}
            IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsVeganFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Vegan?:"}
            IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Producer is chosen with a combo box and Execute permission. Supplier further down
            ' uses the selector text box with a ">>" button and Select permission, so the two
            ' parties use different kinds of control.
            ProducerIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ProducerIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Producer:"}
            ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The region filter is tied to the single Integer field SEARCHREGIONID. The
            ' categorised grid shows place as five text columns from continent down to
            ' sub-sub-region, none of them this ID.
            SearchRegionIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SearchRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
            SearchRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' The caption "Region:" is the same word as the categorised grid's "Region" header,
            ' but that header belongs to PARENTREGIONNAME, not to SEARCHREGIONID.
            SearchRegionIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Region:"}
            SearchRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' This has the same selector layout and Select permission as the product filter.
            SupplierIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
            SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = Security.PermissionType.Select
            SupplierIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
            SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Select
            ' As with the product selector button, this one has no Name, IsFilter, Height or
            ' permission, and shares the ">>" caption with FilterPanelExpandButton.
            SupplierIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>"}
            ' Agency and Vindies each get a box of their own, and the two combined boxes follow,
            ' so four boxes cover these flags. Each has its own Boolean field.
            IsAgencyFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
            IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsAgencyFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Agency?:"}
            IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The word Vindies is used as it stands in the field name, the caption and the data
            ' field ISVINDIES.
            IsVindiesFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsVindiesFilterCheckBox", .IsFilter = True, .Height = 23}
            IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsVindiesFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Vindies?:"}
            IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' This box likewise has a separate data field, ISAGENCYORVINDIES, and is not built
            ' from the IsAgency and IsVindies boxes above.
            IsAgencyOrVindiesFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsAgencyOrVindiesFilterCheckBox", .IsFilter = True, .Height = 23}
            IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' This caption differs from the next box's caption only by the word "Not". Keep them
            ' distinct when editing captions, because the two boxes are on separate fields.
            IsAgencyOrVindiesFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Agency Or Vindies?:"}
            IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' This box has its own data field, ISNOTAGENCYANDNOTVINDIES, rather than being worked
            ' out here from the agency and Vindies boxes. The caption "Not Agency Or Vindies"
            ' reads as not (agency or Vindies), which is the same test as not agency and not
            ' Vindies. For example, a product flagged agency only fails under either reading.
            IsNotAgencyAndNotVindiesFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsNotAgencyAndNotVindiesFilterCheckBox", .IsFilter = True, .Height = 23}
            IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsNotAgencyAndNotVindiesFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Not Agency Or Vindies?:"}
            IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Tag, variety and colour are plain combo boxes with Execute permission. Each is tied
            ' to an Integer ID column: PRODUCTTAGID, PRODUCTVARIETYID and COLOURID.
            ProductTagIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductTagIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductTagIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ProductTagIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Tag:"}
            ProductTagIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Variety has no name column in either grid, so in the grids it appears only as the
            ' hidden PRODUCTVARIETYID.
            ProductVarietyIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductVarietyIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductVarietyIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ProductVarietyIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Variety:"}
            ProductVarietyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' Colour is filtered by COLOURID, while the categorised grid shows COLOURNAME. The
            ' main grid has no visible colour column.
            ColourIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ColourIDFilterComboBox", .IsFilter = True, .Height = 23}
            ColourIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ColourIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Colour:"}
            ColourIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The limits of ±2,000,000,000 sit inside the Integer range of ±2,147,483,647, so the
            ' bounds fit the type. "d0" prints whole numbers without a group separator, so 2015
            ' shows as 2015 rather than 2,015.
            VintageFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {.Name = "VintageFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
            VintageFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' Vintage is the one filter whose field also appears as a displayed column in both
            ' grids. There is no separate hidden Vintage member in the filter-field blocks.
            VintageFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Vintage:"}
            VintageFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The "p2" format multiplies by 100 for display. A strength meant as 12.5 % has to be
            ' held as 0.125 to show as 12.50 %, even though the label says "(%)".
            MinProductStrengthFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "MinProductStrengthFilterTextBox", .FormatString = "p2", .MinValue = -100000000000D, .MaxValue = 100000000000D, .IsFilter = True, .Height = 23}
            ' The bounds are Decimal literals marked with the D suffix, ±100,000,000,000. Under
            ' "p2" the upper bound would display as 10,000,000,000,000.00 with a percent sign.
            MinProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The "(%)" in this caption matches the grid's Strength header, which is also split as
            ' "Strength" over "(%)".
            MinProductStrengthFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Min Strength (%):"}
            MinProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' This uses the same "p2" scaling as the minimum box. Both bounds share one scale with
            ' the grid's ProductStrength column.
            MaxProductStrengthFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "MaxProductStrengthFilterTextBox", .FormatString = "p2", .MinValue = -100000000000D, .MaxValue = 100000000000D, .IsFilter = True, .Height = 23}
            MaxProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute
            ' The max label mirrors the min label, and both keep Execute permission like their
            ' boxes.
            MaxProductStrengthFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Max Strength (%):"}
            MaxProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' Active Only and the stock box below end the filter list. They pair with the Boolean
            ' columns ISACTIVE and HASSTOCK.
            IsActiveFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            IsActiveFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Active Only?:"}
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' This box is tied to the single field HASSTOCK. The grids show duty-paid and bonded
            ' stock as separate columns, but this filter pairs only with the one HASSTOCK column.
            HasStockFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "HasStockFilterCheckBox", .IsFilter = True, .Height = 23}
            HasStockFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            HasStockFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "DP & Bonded In Stock Only?:"}
            HasStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Execute

            ' These are the row-state columns, and the categorised grid repeats them. Only the
            ' error-button column gets a width (21) and a left pin. The rest are created with name
            ' and type alone.
            Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            ' These six row-state columns are named by literal strings rather than Fields
            ' constants. The same six strings are repeated for the categorised grid, so a rename
            ' has to be made in both places.
            Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            ' After the type come a caption (Nothing), width 21 and a pin position. The displayed
            ' columns below use the same positional order for caption, width and pin.
            Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Image, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)

            ' These data fields back the filters and are declared with name and type only. They
            ' are Integer for the ID lookups, Boolean for the tick boxes and Decimal for the
            ' strength bounds. Each one has a matching filter control above, and its type should
            ' stay in line with what that control holds.
            Grid_Columns.ColourID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.COLOURID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            ' This block runs in alphabetical order of member name, not in the order of the filter
            ' panel. So the position of a member here says nothing about where its filter sits on
            ' screen.
            Grid_Columns.HasStock = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.HASSTOCK, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISACTIVE, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsAgencyOrVindies = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISAGENCYORVINDIES, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsBiodynamic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISBIODYNAMIC, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsFineWine = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISFINEWINE, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsNotAgencyAndNotVindies = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISNOTAGENCYANDNOTVINDIES, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsOrganic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISORGANIC, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsSparkling = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISSPARKLING, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsVegan = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISVEGAN, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsVegetarian = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISVEGETARIAN, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            Grid_Columns.IsVindies = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISVINDIES, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            ' MAXPRODUCTSTRENGTH and MINPRODUCTSTRENGTH are Decimal, matching the Decimal strength
            ' boxes. The strength value the user sees is the separate PRODUCTSTRENGTH column
            ' further down.
            Grid_Columns.MaxProductStrength = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.MAXPRODUCTSTRENGTH, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal)
            Grid_Columns.MinProductStrength = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.MINPRODUCTSTRENGTH, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal)
            Grid_Columns.ProducerID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            Grid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            ' The product selector filter pairs with this Integer column, even though the selector
            ' itself is a text box rather than a combo.
            Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            Grid_Columns.ProductSubCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTSUBCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            Grid_Columns.ProductTagID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTTAGID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            Grid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            Grid_Columns.ProductVarietyID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTVARIETYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            Grid_Columns.SearchRegionID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.SEARCHREGIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            ' SupplierID is the last of the 24 hidden filter columns in this block. The displayed
            ' columns start below.
            Grid_Columns.SupplierID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.SUPPLIERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)


            ' This is pinned left, so the product name stays in view while the long run of price
            ' and stock columns scrolls. The categorised grid's copy is not pinned.
            Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Select,,,,, 156, , , "Stock Control")
            ' This 5-wide separator is pinned left after the product name and closes off the
            ' left-pinned block.
            Grid_Columns.PostSeparator19015 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator19015", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Select)
            ' Neither format string has a group separator, so vintage 2015 shows as 2015. The "n0"
            ' used by the stock columns would show 2,015.
            Grid_Columns.Vintage = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.VINTAGE, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Vintage", 60, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#################", "d0")
            ' This is "p2" again, so 0.4 shows as 40.00 %. It is on the same scale as the strength
            ' filter boxes.
            Grid_Columns.ProductStrength = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTSTRENGTH, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Strength" & vbNewLine & "(%)", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "p2", "p2")
            ' "c2" takes the currency symbol and separators from the current culture and shows two
            ' decimal places. Under en-GB, 12.5 shows as £12.50.
            Grid_Columns.RetailPriceExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.RETAILPRICEEXCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Retail Price" & vbNewLine & "Exc VAT", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' Inc-VAT and Exc-VAT prices are separate fields, RETAILPRICE and RETAILPRICEEXCVAT.
            ' Neither is worked out from the other here. Each header is split over two lines with
            ' vbNewLine, a carriage return plus line feed.
            Grid_Columns.RetailPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.RETAILPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Retail Price" & vbNewLine & "Inc VAT", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' The bonded price has the same width, alignment and "c2" format as the retail prices,
            ' so under en-GB a bonded price of 8 shows as £8.00.
            Grid_Columns.BondedPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.BONDEDPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Bonded" & vbNewLine & "Price", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' Item cost uses "c2" like the prices. Its caption is one line here, while the
            ' categorised grid splits it into "Item" and "Cost".
            Grid_Columns.ItemCostPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ITEMCOSTPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Item Cost", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' Margin also uses "p2", so a margin of 0.3 shows as 30.00 %.
            Grid_Columns.MarginPercent = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.MARGINPERCENT, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Margin", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "p2", "p2")
            ' Unlike the numeric columns, this text column gives no width in the fourth argument
            ' and no alignment. It passes 50 as its eleventh argument, the same position where the
            ' product name passes 156.
            Grid_Columns.UnitStockLocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.UNITSTOCKLOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Unit" & vbNewLine & "Stock Loc", , , Security.PermissionType.Select, , , , , 50, , , "Stock Control")
            ' "n0" groups thousands and shows no decimals, so 1234 shows as 1,234.
            Grid_Columns.UnitNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.UNITNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Unit" & vbNewLine & "Net Stock", 60, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
            ' Each per-depot count is 60 wide and right-aligned, with "n0" for both format
            ' strings, the same as the pinned total.
            Grid_Columns.BoANetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.BOANETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "B of A" & vbNewLine & "Net Stock", 60, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
            Grid_Columns.EdinNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.EDINNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Edinburgh" & vbNewLine & "Net Stock", 60, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
            Grid_Columns.InvNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.INVNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Inverness" & vbNewLine & "Net Stock", 60, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
            ' The custom pattern groups thousands and keeps up to three decimals, dropping
            ' trailing zeros. So 1234 shows as 1,234 and 1234.5 as 1,234.5. The per-depot columns
            ' above use plain "n0" instead.
            Grid_Columns.TilburyDutyPaidNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TILBURYDUTYPAIDNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "DP Tilbury" & vbNewLine & "Net Stock", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' Other duty-paid stock takes the same 90 width and custom grouped pattern as the
            ' Tilbury duty-paid column before it.
            Grid_Columns.OtherDutyPaidNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.OTHERDUTYPAIDNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Other DP" & vbNewLine & "Net Stock", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' The bonded counts mirror the duty-paid pair: a Tilbury column and an Other column,
            ' each 90 wide with the same pattern.
            Grid_Columns.TilburyBondedNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TILBURYBONDEDNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Bond Tilbury" & vbNewLine & "Net Stock", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' This is the last unpinned column in the main grid. After it come only the
            ' right-pinned separator, total and Related columns.
            Grid_Columns.OtherBondedNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.OTHERBONDEDNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Other Bonded" & vbNewLine & "Net Stock", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' This is pinned right, where it marks the boundary before the right-pinned total and
            ' Related columns.
            Grid_Columns.PreSeparator20520 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PreSeparator20520", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Select)
            ' This is pinned right alongside the separator and the Related column, so the total
            ' stays in view while the depot columns scroll.
            Grid_Columns.TotalNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TOTALNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Total" & vbNewLine & "Net Stock", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
            ' The column itself is gated by "Universal Full Access". Each menu item carries its
            ' own security group: Products, Stock Control, Product Prices, Investment Stock, Sales
            ' or Purchases. The fourth argument of every item repeats this column's name
            ' "GridDropdownButton", so keep them equal if the column is renamed.
            Grid_Columns.GridDropdownButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GridDropdownButton", CloudStreet.WinForms.Controls.Grids.ColumnType.ButtonDropDownImage, "Related >>", 70, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Execute,,,, , , , , "Universal Full Access",,, False, , ContentAlignment.MiddleLeft, , , New List(Of CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem) From {
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product >>", , "GridDropdownButton", "Products", True),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_TOTALBUTTON", "Total Stock >>", , "GridDropdownButton", "Stock Control"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_LOCATIONBUTTON", "Depot Stock >>", , "GridDropdownButton", "Stock Control"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_MANAGEBUTTON", "Manage Stock >>", , "GridDropdownButton", "Stock Control"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", , "GridDropdownButton", "Stock Control"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWPRODUCTPRICEBUTTON", "Product Prices >>", , "GridDropdownButton", "Product Prices"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWBONDEDSTOCKBUTTON", "Bonded Stock Overview >>", , "GridDropdownButton", "Investment Stock"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_PENDINGBUTTON", "Pending Sales >>", , "GridDropdownButton", "Sales"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON", "Purchase Analysis >>", , "GridDropdownButton", "Purchases"),
                                                                        New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWCLIENTPRICEBUTTON", "Exception Prices >>", , "GridDropdownButton", "Product Prices")
                                                                    })

            ' The grid is handed only the Grid_Columns type, not the column objects. So every
            ' Grid_Columns member above must be assigned before this line. PRODUCTID is the key
            ' field, the same field that backs Grid_Columns.ProductID.
            Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTID, Security.PermissionType.Execute, , , , , True, , "Stock Control", , , , )


            ' This is the same row-state set as the main grid.
            CategorisedGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            ' The six row-state columns repeat the main grid's literal names exactly. The two
            ' grids are separate objects, so each needs its own set.
            CategorisedGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            CategorisedGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            CategorisedGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)
            ' The error-button column is pinned left here too. In the categorised grid it is the
            ' only pinned column, because the product name, totals and separators are not pinned
            ' or not present.
            CategorisedGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Image, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            CategorisedGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Image)

            ' These are the same filter-field columns as the main grid. Keep the two lists in step
            ' when a filter is added or removed.
            CategorisedGrid_Columns.ColourID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.COLOURID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            ' Each filter-field member here has the same Fields constant and column type as its
            ' twin in Grid_Columns. Giving one a different type would leave the two grids
            ' disagreeing on the same field.
            CategorisedGrid_Columns.HasStock = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.HASSTOCK, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISACTIVE, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsAgencyOrVindies = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISAGENCYORVINDIES, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsBiodynamic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISBIODYNAMIC, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsFineWine = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISFINEWINE, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsNotAgencyAndNotVindies = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISNOTAGENCYANDNOTVINDIES, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsOrganic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISORGANIC, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsSparkling = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISSPARKLING, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsVegan = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISVEGAN, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsVegetarian = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISVEGETARIAN, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.IsVindies = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ISVINDIES, CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean)
            CategorisedGrid_Columns.MaxProductStrength = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.MAXPRODUCTSTRENGTH, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal)
            CategorisedGrid_Columns.MinProductStrength = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.MINPRODUCTSTRENGTH, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal)
            CategorisedGrid_Columns.ProducerID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            CategorisedGrid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            CategorisedGrid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            CategorisedGrid_Columns.ProductSubCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTSUBCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            CategorisedGrid_Columns.ProductTagID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTTAGID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            CategorisedGrid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            CategorisedGrid_Columns.ProductVarietyID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTVARIETYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            CategorisedGrid_Columns.SearchRegionID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.SEARCHREGIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)
            ' SupplierID closes the same 24-member list as in the main grid, in the same
            ' alphabetical order.
            CategorisedGrid_Columns.SupplierID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.SUPPLIERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer)

            ' Unlike the main grid's product column, this one is not pinned.
            CategorisedGrid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product", Nothing, , Security.PermissionType.Select,,,,, 156, , , "Stock Control")
            ' Vintage uses the same pair of format strings as in the main grid. With a pattern
            ' made only of # digits, a vintage of 0 shows as an empty cell, while "d0" prints 0.
            CategorisedGrid_Columns.Vintage = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.VINTAGE, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Vintage", 60, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#################", "d0")
            ' Strength uses the same caption, width and "p2" pair as the main grid. Here it comes
            ' before the name columns, while in the main grid it is followed directly by the
            ' prices.
            CategorisedGrid_Columns.ProductStrength = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTSTRENGTH, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Strength" & vbNewLine & "(%)", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "p2", "p2")
            ' Colour, type, category and sub-category appear here as text name fields, while the
            ' filters and hidden columns use the matching ID fields. None of the text columns
            ' gives a width. Each passes an eleventh argument instead: 15 here, 25 for the product
            ' names and 50 for the places.
            CategorisedGrid_Columns.ColourName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.COLOURNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Colour", , , Security.PermissionType.Select,,,,, 15, , , "Stock Control")
            ' The product type, category and sub-category headers are each split over two lines
            ' with vbNewLine. All three pass 25 as the eleventh argument.
            CategorisedGrid_Columns.ProductTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTTYPENAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product" & vbNewLine & "Type", , , Security.PermissionType.Select,,,,, 25, , , "Stock Control")
            CategorisedGrid_Columns.ProductCategoryName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTCATEGORYNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product" & vbNewLine & "Category", , , Security.PermissionType.Select,,,,, 25, , , "Stock Control")
            CategorisedGrid_Columns.ProductSubCategoryName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTSUBCATEGORYNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Product" & vbNewLine & "Sub-Category", , , Security.PermissionType.Select,,,,, 25, , , "Stock Control")
            ' The place columns run from continent to country to three levels of region, in that
            ' order. Each passes 50 as the eleventh argument. None of them appears in the main
            ' grid.
            CategorisedGrid_Columns.ContinentName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.CONTINENTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Continent", , , Security.PermissionType.Select,,,,, 50, , , "Stock Control")
            CategorisedGrid_Columns.CountryName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.COUNTRYNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Country", , , Security.PermissionType.Select,,,,, 50, , , "Stock Control")
            ' The header "Region" here belongs to PARENTREGIONNAME. The filter labelled "Region:"
            ' is tied to SEARCHREGIONID instead, so the same word covers two different fields.
            CategorisedGrid_Columns.ParentRegionName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PARENTREGIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Region", , , Security.PermissionType.Select,,,,, 50, , , "Stock Control")
            CategorisedGrid_Columns.SubRegionName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.SUBREGIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Sub-Region", , , Security.PermissionType.Select,,,,, 50, , , "Stock Control")
            ' This is the deepest place level and the last text column before the prices.
            CategorisedGrid_Columns.SubSubRegionName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.SUBSUBREGIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.text, "Sub-Sub-Region", , , Security.PermissionType.Select,,,,, 50, , , "Stock Control")
            ' The four price columns match the main grid's in caption, width, alignment and "c2"
            ' format. The one exception is the split Item Cost header.
            CategorisedGrid_Columns.RetailPriceExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.RETAILPRICEEXCVAT, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Retail Price" & vbNewLine & "Exc VAT", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            CategorisedGrid_Columns.RetailPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.RETAILPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Retail Price" & vbNewLine & "Inc VAT", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            CategorisedGrid_Columns.BondedPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.BONDEDPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Bonded" & vbNewLine & "Price", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' This header is split into "Item" and "Cost", where the main grid's equivalent reads
            ' "Item Cost" on one line.
            CategorisedGrid_Columns.ItemCostPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.ITEMCOSTPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Item" & vbNewLine & "Cost", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "c2", "c2")
            ' Margin uses "p2" as in the main grid. It is the last column before the summed
            ' totals, because the categorised grid has no per-depot, unit-location, separator or
            ' Related columns.
            CategorisedGrid_Columns.MarginPercent = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.MARGINPERCENT, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Margin", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "p2", "p2")
            ' Sum gives this column a total over the rows. For rows of 120 and 1,380, the total
            ' reads 1,500, in the same grouped format as the cells.
            CategorisedGrid_Columns.TotalBondedStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TOTALBONDEDSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Total Bonded" & vbNewLine & "Stock", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' This is summed the same way as the bonded stock column.
            CategorisedGrid_Columns.TotalDutyPaidStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TOTALDUTYPAIDSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Total Duty" & vbNewLine & "Paid Stock", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' This is summed like the two columns above. Unlike the main grid's total, it is not
            ' pinned and is 90 wide rather than 60.
            CategorisedGrid_Columns.TotalNetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.TOTALNETSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Integer, "Total" & vbNewLine & "Net Stock", 90, , Security.PermissionType.Select, , , , , , , , "Stock Control", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")

            ' This follows the same rule as the main grid: every CategorisedGrid_Columns member
            ' must be set before this call. It uses the same PRODUCTID key, so a row in either
            ' grid is keyed on the product in the same way.
            CategorisedGrid = New CloudStreet.WinForms.Controls.Grids.Grid("CategorisedGrid", GetType(CategorisedGrid_Columns), QUAVIRA.Common.DAL.Silos.Movement_RetailStock.Fields.PRODUCTID, Security.PermissionType.Execute, , , , , True, , "Stock Control", , , , )
            ' The second argument refers to GridTab by its Name "Grid", not by its caption.
            ' Renaming that tab means changing this string too. The list order puts the plain list
            ' before the categorised view.
            Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {GridTab, CategorisedTab}, "Grid")
            ' This is called on Tabs, so it must come after the TabStrip is created. It reads
            ' _cfg, so the assignment at the top of the constructor must stay ahead of it.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub
    End Class
End Namespace
