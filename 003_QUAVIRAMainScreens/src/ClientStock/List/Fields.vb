Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.BusinessObjects
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces

Namespace ClientStock.List

	''' <summary>
	''' Builds every control, filter and grid column for the client stock overview. All of it is
	''' done in the constructor, and the screen parts are exposed through IFields.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Set once in the constructor and read only at the end of it, where the tab strip's custom
		''' key handlers receive it. It has to be assigned before that call.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The order of steps matters. The shared grid columns are assigned first, then the grid is
		''' built, then the tab strip, then the key handlers that use _cfg.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			' The parameter is stored as given, with no check for Nothing, and whatever arrives
			' here is what UseCustomKeyHandlers receives at the end of the constructor. Every
			' instance property of this class is assigned a new object or value somewhere below,
			' apart from ClientID and ProductID. Callers can therefore read any other property
			' straight after New returns. ClientID and ProductID stay Nothing until something
			' outside the constructor sets them.
			_cfg = configuration
			' This is exposed through IFields.AppScreenID.
			AppScreenID = 210

			' ========================================================================================================
			' HEADER PANEL AND TABS
			' ========================================================================================================
			Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Stock Overview"}
			' The subtitle is created without a caption.
			Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
			' The caption is built once here from WFSV.CurrentUser, so it does not follow later
			' changes to the current user. CurrentUser must not be Nothing when this runs, or
			' reading DisplayName throws. With the & operator, a Nothing DisplayName or UserRole
			' becomes an empty string, which leaves just " - " and the other part. AutoSize is off
			' so the TopRight alignment applies inside the label's fixed bounds.
			Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			' ========================================================================================================
			' STANDARD FILTERS
			' ========================================================================================================
			Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
			' This shares the caption and font of the expanded label but is drawn vertically.
			Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			' The collapse and expand buttons are a pair with opposite captions, "<<" and ">>".
			' Both use the height of 29 that the filter, clear and two command buttons also get,
			' while the filter inputs below use 23. The expand button shares its ">>" caption with
			' the two selector buttons, so a search by caption alone will not single it out; go by
			' the property.
			Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
			Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
			' In the usual Windows Forms way, the ampersand marks the mnemonic letter. The
			' mnemonics on this screen are F for Filter, L for Clear, O for Refresh Client Stock
			' and X for Export to Excel. Keep them distinct when adding captions.
			Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
			' The ampersand sits before the l, so the text shown is "Clear" and its access key is
			' L. C is not taken as a mnemonic anywhere on this screen.
			Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
			' The validation label starts with an empty caption. FromArgb with three arguments
			' takes red, green and blue (255, 247, 91) at full opacity.
			Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

			' Only the filter labels and the validation label get a design permission type here.
			' The collapse, expand, filter and clear buttons get none.
			Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' ========================================================================================================
			' TABS
			' ========================================================================================================
			Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Client Stock Overview"}
			' "Investment Stock" is repeated as a literal on this tab, both command buttons, every
			' displayed column, three dropdown items and the grid. Nothing ties the copies
			' together, so renaming the group means changing every occurrence or the parts will
			' disagree.
			Me.GridTab.ControlPermissions.SecurityGroup = "Investment Stock"

			' ========================================================================================================
			' COMMAND BARS
			' ========================================================================================================
			Me.RefreshClientStockButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "Refresh Client St&ock", .Name = "RefreshClientStock", .Height = 29, .IsDataAction = True}
			' Both command buttons share height and security group. They differ in IsDataAction,
			' which is True here and False on the export button.
			Me.RefreshClientStockButton.ControlPermissions.SecurityGroup = "Investment Stock"
			' The Name strings of the two command buttons, "RefreshClientStock" and
			' "ExportReport", drop the "Button" suffix that their properties carry. Nothing here
			' ties a Name to its property. Anything that finds a control by Name must use these
			' exact strings, and renaming a property leaves its Name unchanged.
			Me.ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
			Me.ExportReportButton.ControlPermissions.SecurityGroup = "Investment Stock"

			' ========================================================================================================
			' FILTERS
			' ========================================================================================================
			Me.DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
			' The search box has no label of its own in its constructor; its "Search:" text comes
			' from the separate _Label control below.
			Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			' Each filter input is given a Name equal to its property name, but no label gets a
			' Name at all, only white text and a caption. A label and its input are paired only by
			' the "_Label" suffix on the property. Adding a filter therefore means creating both
			' objects and setting the permission type on each by hand. Unlike the two order-number
			' boxes, the search box has no placeholder text and no value limits.
			Me.DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Search:"}
			Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen


			' The label reads "Depot:" for a control named LocationID, matching the LocationName
			' column header.
			Me.LocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
			' Nothing in the constructor adds items to this combo box or selects a value, so it is
			' created empty of choices. The same holds for every combo box on this screen: Depot,
			' Product Type, Product Category, Product Sub Category, Producer, Region, Variety and
			' Colour.
			Me.LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.LocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Depot:"}
			Me.LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The client selector is spread over four members that share the ClientID stem: this
			' text box, ClientIDFilterSelector_Label, ClientIDFilterSelector_Button and the
			' ClientID property. None of them holds a reference to another. Any code that keeps
			' the shown text and the stored id in step has to touch them together. The product
			' selector follows the same layout.
			Me.ClientIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
			' The client and product selectors and their labels use
			' PermissionType.WrittenPermission, while every other filter uses AppScreen. The text
			' box holds no id; the chosen id goes in the separate ClientID property.
			Me.ClientIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.WrittenPermission
			Me.ClientIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Client:"}
			Me.ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.WrittenPermission
			' The >> selector buttons are given only a caption. Unlike the text box and label
			' beside them, they get no Name, Height or permission type here.
			Me.ClientIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>"}

			' The product selector is built like the client one. It has the same text box type,
			' height 23, IsFilter set, and WrittenPermission on both the box and its label. Its
			' chosen id belongs in ProductID, which this class never assigns, just as it never
			' assigns ClientID.
			Me.ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
			Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.WrittenPermission
			Me.ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Product:"}
			Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.WrittenPermission
			' As with the client selector, this ">>" button gets only a caption. Its height is
			' whatever the Button class gives when none is set, not the 29 used for the panel and
			' command buttons.
			Me.ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>"}

			' Product type, category and sub category are three separate combo boxes, and the
			' constructor does not link them. Choosing a category does nothing here to narrow the
			' sub categories. Each one pairs by stem with its own numeric id column in the grid:
			' ProductTypeID, ProductCategoryID and ProductSubCategoryID.
			Me.ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.ProductTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
			Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The category filter goes back to AppScreen permission for the box and its label,
			' like the type filter above. Only the two selectors between Depot and Product Type
			' use WrittenPermission.
			Me.ProductCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.ProductCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Product Category:"}
			Me.ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			Me.ProductSubCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProductSubCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.ProductSubCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Product Sub Category:"}
			Me.ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' Each flag filter from here to Vegan has a CheckBox grid column of the same Is...
			' name further down. Adding or removing a flag means changing both places as well as
			' the property list.
			Me.IsOrganicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsOrganicFilterCheckBox", .IsFilter = True, .Height = 23}
			' The flag filters are created in the order Organic, Biodynamic, Fine Wine, Sparkling,
			' Vegetarian, Vegan. Their grid columns are assigned alphabetically instead. Pairing a
			' checkbox with its column by position would mismatch them; the shared Is... stem is
			' the only link between the two.
			Me.IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsOrganicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Organic?:"}
			Me.IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' Each flag checkbox repeats the same settings: a Name equal to the property, IsFilter
			' True, height 23, and AppScreen permission on both the box and its label. Only the
			' Name and caption change from one flag to the next, and every caption ends in "?:".
			Me.IsBiodynamicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsBiodynamicFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsBiodynamicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Biodynamic?:"}
			Me.IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The caption splits the stem into "Fine Wine", while the Name, the property and the
			' grid column keep it as the single word FineWine.
			Me.IsFineWineFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsFineWineFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsFineWineFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Fine Wine?:"}
			Me.IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			Me.IsSparklingFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsSparklingFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsSparklingFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Sparkling?:"}
			Me.IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' Vegetarian and Vegan are separate checkboxes backed by separate grid columns.
			' Nothing in this class makes ticking one affect the other.
			Me.IsVegetarianFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsVegetarianFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsVegetarianFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Vegetarian?:"}
			Me.IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			Me.IsVeganFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsVeganFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsVeganFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Vegan?:"}
			Me.IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The Producer, Region, Variety and Colour filters each pair with a numeric id column
			' that is ReadOnly and has no header text. None of the columns that do carry header
			' text shows a producer, region, variety or colour name.
			Me.ProducerIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.ProducerIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Producer:"}
			Me.ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The Name "FilterRegionIDFilterComboBox" has Filter at both ends because the grid
			' column it pairs with is itself called FilterRegionID. Keep the inner prefix if
			' either is renamed, or the stem will no longer match the column's name.
			Me.FilterRegionIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "FilterRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.FilterRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.FilterRegionIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Region:"}
			Me.FilterRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The variety filter mirrors the region filter, with the same combo box settings, the
			' same AppScreen permission and the same doubled Filter in its Name, which matches the
			' FilterVarietyID column.
			Me.FilterVarietyIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "FilterVarietyIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.FilterVarietyIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.FilterVarietyIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Variety:"}
			Me.FilterVarietyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' Colour is spelled the British way in the property, the Name and the COLOURID column.
			' A search for "Color" finds only the System.Drawing colours used for label text, not
			' this filter.
			Me.ColourIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ColourIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.ColourIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.ColourIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Colour:"}
			Me.ColourIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The limits of plus or minus 2,000,000,000 sit inside the Integer range
			' (-2,147,483,648 to 2,147,483,647), so every accepted entry fits the Of Integer type
			' parameter. "d0" prints a plain whole number with no group separators, so 12345 stays
			' "12345".
			Me.SalesOrderNoFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {.Name = "SalesOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
			' Only the two order-number boxes carry PlaceholderText, and both use "Super Filter".
			' The search box and the client and product selectors have none. Entries are held as
			' Integer through the type parameter, so the box deals in whole numbers. Its stem
			' pairs it with the numeric SalesOrderNo grid column.
			Me.SalesOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			' The label "Sales Order No:" matches the header of the text column
			' SalesOrderLineNoText, which is what users read. By name, the box pairs with the
			' numeric SalesOrderNo column, so the label and the column it filters are not the same
			' one.
			Me.SalesOrderNoFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Sales Order No:"}
			Me.SalesOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' Uses the same range and format as the sales order box. If the type parameter changes
			' from Integer, the limits must still fit the new type.
			Me.PurchaseOrderNoFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {.Name = "PurchaseOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
			Me.PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			' As on the sales side, this caption matches the header of the text column
			' PurchaseOrderLineNoText. By name, the box pairs with the numeric PurchaseOrderNo
			' column.
			Me.PurchaseOrderNoFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Purchase Order No:"}
			Me.PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' This and the IsNotWWAgency checkbox below are separate controls backed by separate
			' grid columns, IsWWAgency and IsNotWWAgency. Nothing in this class ties one to the
			' other.
			Me.IsWWAgencyFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			' Only the caption uses this wording. The property, the Name and the grid column all
			' keep the WWAgency stem, so go by that stem when linking the checkbox to its column.
			Me.IsWWAgencyFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "QUAVIRA Agencies?:"}
			Me.IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			Me.IsNotWWAgencyFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsNotWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			' The negative partner inserts Not after Is in its names, as in
			' IsNotWWAgencyFilterCheckBox and the IsNotWWAgency column. Its caption puts "Non" at
			' the front instead, so caption and name word the negation differently.
			Me.IsNotWWAgencyFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Non QUAVIRA Agencies?:"}
			Me.IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' Like the agency pair, this and IsNotWooCommerce are independent controls with their
			' own grid columns, and this class does not link them.
			Me.IsWooCommerceFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsWooCommerceFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsWooCommerceFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			' The caption reads "Web Client?:", while the property, the Name and the grid column
			' keep the IsWooCommerce stem. As with the agency pair, the caption and the name do
			' not share wording.
			Me.IsWooCommerceFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Web Client?:"}
			Me.IsWooCommerceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' This mirrors IsNotWWAgency. Not comes after Is in the property, Name and column,
			' while the caption "Not Web Client?:" puts it first.
			Me.IsNotWooCommerceFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsNotWooCommerceFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsNotWooCommerceFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsNotWooCommerceFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Not Web Client?:"}
			Me.IsNotWooCommerceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' The caption reads "In Stock Only?" but the control and its grid column keep the name
			' IsNonZeroStock. Match on the name, not the caption.
			Me.IsNonZeroStockFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsNonZeroStockFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.IsNonZeroStockFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen
			Me.IsNonZeroStockFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "In Stock Only?:"}
			Me.IsNonZeroStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AppScreen

			' ========================================================================================================
			' GRID COLUMNS
			' ========================================================================================================
			Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Every Grid_Columns property is assigned in this block, before the grid is created
			' further down and before the tab strip that holds it. The grid receives the
			' structure's type, not its values, so an assignment moved below the grid constructor
			' would still be Nothing when the grid is built.
			Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The six COLUMN_ housekeeping columns are named by string literals, unlike every data
			' column below, which takes its name from a BondedStockSaleSummary_List.Fields
			' constant. All six are Text, ReadOnly, left aligned, with no header text and no
			' security group. COLUMN_ERRORBUTTON alone departs from that pattern.
			Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This is the only housekeeping column pinned Left and given a value (21) in the
			' fourth argument; the other COLUMN_ columns leave both unset.
			Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' COLUMN_ERRORTEXT stays unpinned like the other housekeeping columns. It scrolls with
			' the grid, while COLUMN_ERRORBUTTON stays pinned Left.
			Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The id and flag columns up to SalesOrderNo use PermissionType.ReadOnly, with no
			' header text and no security group. The displayed columns from ProductFullName on use
			' WrittenPermission and the "Investment Stock" group.
			Grid_Columns.ClientID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.CLIENTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Id columns use ColumnType.Numeric and flag columns use ColumnType.CheckBox. All of
			' them are ReadOnly, with no header text and no security group, and they leave the
			' fourth and eleventh arguments as Nothing. The block runs in alphabetical order of
			' property name, ignoring case, which is why ids and flags are mixed together.
			Grid_Columns.ColourID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.COLOURID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.FilterRegionID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.FILTERREGIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.FilterVarietyID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.FILTERVARIETYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' There are eleven CheckBox columns in this block: the six product flags,
			' IsNonZeroStock, and the agency and web client pairs. Each one has a filter checkbox
			' with the same Is... stem, and there are eleven of those too.
			Grid_Columns.IsBiodynamic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISBIODYNAMIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsFineWine = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISFINEWINE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsNonZeroStock = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISNONZEROSTOCK, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsNotWooCommerce = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISNOTWOOCOMMERCE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsNotWWAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISNOTWWAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsOrganic = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISORGANIC, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsSparkling = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISSPARKLING, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsVegan = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISVEGAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsVegetarian = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISVEGETARIAN, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsWooCommerce = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISWOOCOMMERCE, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsWWAgency = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ISWWAGENCY, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' LocationID is the numeric id that pairs with the Depot combo box by stem. The
			' readable depot is the separate LocationName text column further down, and each takes
			' its name from a different Fields constant.
			Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.LOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProducerID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PRODUCERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PRODUCTCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PRODUCTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductSubCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PRODUCTSUBCATEGORYID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PRODUCTTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.PurchaseOrderNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PURCHASEORDERNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Three sales order values sit side by side: SalesOrderID, SalesOrderLineID and
			' SalesOrderNo. Only SalesOrderLineID is passed to the Grid constructor, and only
			' SalesOrderNo has a filter box, so SalesOrderID has neither. The purchase side has
			' only PurchaseOrderNo.
			Grid_Columns.SalesOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.SALESORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The grid is constructed with SALESORDERLINEID, the same field that backs this
			' column. If either one is renamed or replaced, keep the two in step.
			Grid_Columns.SalesOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.SALESORDERLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The numeric SalesOrderNo and PurchaseOrderNo columns match the two numeric filter
			' boxes. The order numbers users read are the text columns SalesOrderLineNoText and
			' PurchaseOrderLineNoText further down.
			Grid_Columns.SalesOrderNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.SALESORDERNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The third argument is the header text. This column and CurrentStockQty are the only
			' data columns pinned Left.
			Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, 160, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf splits the header over two lines. This column, Product and the separator
			' after it are pinned Left, so they stay in view when the grid scrolls sideways. "n0"
			' rounds to a whole number with grouping, so 1234.6 shows as "1,235" under a
			' comma-grouping culture. The Sum footer uses the same format.
			Grid_Columns.CurrentStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.CURRENTSTOCKQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Stock" & vbCrLf & "Items", 60, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' All separators share the same settings apart from name and pin, and the numbers in
			' their names are just names. This first one is pinned Left so it stays with the
			' pinned Product and Stock Items columns. The rest are unpinned.
			Grid_Columns.PostSeparator5574 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5574", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Client and Email Address are unpinned Text columns that both have 100 in the
			' eleventh argument. Product uses 160 there and Depot 50, while Rotation No and the
			' two order number text columns use 25. The numeric columns leave that argument as
			' Nothing and set the fourth one instead.
			Grid_Columns.ClientName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.CLIENTNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, 100, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.KeyContactEmailAddress = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.KEYCONTACTEMAILADDRESS, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Email Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, 100, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The header "Depot" matches the "Depot:" label on LocationIDFilterComboBox; the
			' Location names are kept as they are.
			Grid_Columns.LocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.LOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Depot", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The two format strings give different text for the same value. The custom pattern
			' groups thousands and keeps up to three decimals, so 1234.5 shows as "1,234.5" and
			' 0.75 as "0.75". "g3" keeps three significant digits, so 0.75 stays "0.75" but 1234.5
			' becomes "1.23E+03". The redemption and duty quantity columns use the same pair.
			Grid_Columns.ProductVolume = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PRODUCTVOLUME, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Volume", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
			' The header reads "Case Size", but the property, the column and the Fields constant
			' keep the name BatchSize. It uses "n0" in both format slots with no summary, so 12
			' shows as "12" and 1200 as "1,200" under a comma-grouping culture.
			Grid_Columns.BatchSize = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.BATCHSIZE, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Case" & vbCrLf & "Size", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' ItemPrice uses "c2" in both format slots but has no Sum footer. A value of 12.5
			' shows as "12.50" after the culture's currency symbol. Values round to two decimals,
			' so 9.999 becomes "10.00".
			Grid_Columns.ItemPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ITEMPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Item Sale" & vbCrLf & "Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
			' This and CurrentStockQty are the only columns with a Sum summary; Item Sale Price,
			' Case Size and Volume have none. "c2" uses the current culture's currency symbol with
			' two decimals, so rows of 1234.5 and 100 total "1,334.50" after that symbol under an
			' English culture.
			Grid_Columns.CurrentStockPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.CURRENTSTOCKPRICE, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Total Stock" & vbCrLf & "Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
			' The separators split the unpinned columns into groups. This one closes the group of
			' client, email, depot, volume, case size and the two prices. Rotation No then stands
			' alone before the next separator.
			Grid_Columns.PostSeparator5573 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5573", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' RotationNo is a Text column with no format strings, so its values are shown as they
			' come. Like the two order number text columns, it has 25 in the eleventh argument.
			Grid_Columns.RotationNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ROTATIONNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Rotation No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, 25, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This separator opens the sale group, which holds Sale Date, Sales Order No and
			' Original Sale Order Qty in that order.
			Grid_Columns.PostSeparator5595 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5595", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This is a Text column but carries the pattern "dd MMM yyyy": two-digit day, the
			' culture's abbreviated month name and a four-digit year. The pattern has no time
			' part. PurchaseOrderDateTime uses the same settings.
			Grid_Columns.OrderDateTime = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ORDERDATETIME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Sale Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			' This is text, while the SalesOrderNo column and filter are numeric. The sales order
			' filter box is matched against SalesOrderNo, not against this column.
			Grid_Columns.SalesOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.SALESORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Sales" & vbCrLf & "Order No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, 25, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' "n0" shows whole numbers with grouping, and there is no summary on this column.
			' OriginalPurchaseQty and Case Size use the same settings.
			Grid_Columns.OriginalSaleQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ORIGINALSALEQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Original Sale" & vbCrLf & "Order Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' After the sale group, this separator opens the redemption pair, bonded first and
			' then duty paid.
			Grid_Columns.PostSeparator5581 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5581", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The bonded and duty-paid redemption columns share the volume formats, so large
			' values in these columns can show in exponent form under "g3".
			Grid_Columns.BondedSaleRedemptionQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.BONDEDSALEREDEMPTIONQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Redemptions" & vbCrLf & "Bonded Stock", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
			' Apart from its field and header, every argument here matches the bonded redemption
			' column above, including the width value 90 in the fourth argument and the right
			' alignment.
			Grid_Columns.DutyPaidSaleRedemptionQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.DUTYPAIDSALEREDEMPTIONQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Redemptions" & vbCrLf & "Duty Paid", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
			' This separator opens the client duty pair, Client Duty Paid and Client Duty Unpaid.
			Grid_Columns.PostSeparator5575 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5575", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Client Duty Paid and Client Duty Unpaid use the same format pair and width as the
			' redemption columns. Neither has a summary.
			Grid_Columns.CurrentSaleDutyPaidQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.CURRENTSALEDUTYPAIDQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Client" & vbCrLf & "Duty Paid", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
			' The property and constant here are SaleDutyUnpaidQty, without the Current prefix
			' that CurrentSaleDutyPaidQty carries, even though the two headers read as a matched
			' pair. Refer to each by its name as written.
			Grid_Columns.SaleDutyUnpaidQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.SALEDUTYUNPAIDQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Client" & vbCrLf & "Duty Unpaid", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
			' The last group, opened by this separator, is the purchase side: Purchase Date,
			' Purchase Order No and Original Order Qty. They run in the same date, number,
			' quantity order as the sale group.
			Grid_Columns.PostSeparator5597 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5597", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Under "dd MMM yyyy", a day below 10 gets a leading zero and the month appears as the
			' culture's short name, so the same value can read differently under different
			' cultures. The header breaks over two lines, "Purchase" and "Date", where Sale Date
			' stays on one.
			Grid_Columns.PurchaseOrderDateTime = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PURCHASEORDERDATETIME, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Purchase" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			' This is the purchase partner of SalesOrderLineNoText. It is a Text column with 25 in
			' the eleventh argument and no format strings, and it sits next to the numeric
			' PurchaseOrderNo column that has no header.
			Grid_Columns.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.PURCHASEORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Purchase" & vbCrLf & "Order No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, 25, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The header reads "Original Order Qty", without the word Purchase, unlike "Original
			' Sale Order Qty". Only its place after the purchase date and number marks it as the
			' purchase quantity in the grid.
			Grid_Columns.OriginalPurchaseQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.ORIGINALPURCHASEQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric, "Original" & vbCrLf & "Order Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' This is the last separator assigned. It is followed only by GridDropdownButton,
			' which is pinned Right, so it sits between the purchase group and the right-hand
			' button column.
			Grid_Columns.PostSeparator5580 = New CloudStreet.WinForms.Controls.Grids.GridColumn("PostSeparator5580", CloudStreet.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.WrittenPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' All four menu items name "GridDropdownButton" as their parent, matching this
			' column's name string, so renaming the column means changing all four. Item names
			' stay as written even where the caption differs, as with GRID_EDITCLIENTSTOCKBUTTON
			' for Stock Movement History. Three items use the "Investment Stock" group and the
			' Sales Order item uses "Sales". The column itself uses "Universal Full Access" with
			' PermissionType.AppScreen, and it is the only column pinned Right.
			Grid_Columns.GridDropdownButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GridDropdownButton", CloudStreet.WinForms.Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.AppScreen, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem) From {
				New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_VIEWBONDEDSTOCKBUTTON", "Bonded Stock Overview >>", Nothing, "GridDropdownButton", "Investment Stock", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing),
				New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITCLIENTSTOCKBUTTON", "Stock Movement History >>", Nothing, "GridDropdownButton", "Investment Stock", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing),
				New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITCLIENTSTOCK_DUTYONLYBUTTON", "Duty Payments >>", Nothing, "GridDropdownButton", "Investment Stock", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing),
				New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, False, CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItemType.Standard, Nothing, Nothing)
			}, Nothing, Nothing, Nothing)

			' ========================================================================================================
			' GRIDS
			' ========================================================================================================
			Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Fields.Grid_Columns), QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List.Fields.SALESORDERLINEID, CloudStreet.WinForms.Security.PermissionType.AppScreen, False, False, False, False, False, False, "Investment Stock", False, Nothing, Nothing, Nothing, False, False)

			' ========================================================================================================
			' SET THE TABSTRIP LAST TO AVOID ISSUES WITH NULL ROWS
			' ========================================================================================================
			Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {GridTab}, "Grid")

			' ========================================================================================================
			' USE CUSTOM KEYS
			' ========================================================================================================
			Me.Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

		' ========================================================================================================
		' HEADER PANEL AND TABS
		' ========================================================================================================
		Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
		''' <summary>
		''' Of all the properties in this class, only the three header labels carry an Implements
		''' clause naming an IFields member. The constructor gives them fonts of size 14, 12 and
		''' 8.25 from StyleHelper.GetFont.
		''' </summary>
		Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

		' ========================================================================================================
		' STANDARD FILTERS
		' ========================================================================================================
		Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
		Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
		Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
		Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
		Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
		Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
		''' <summary>
		''' The validation label is the only label created with True as the second GetFont argument,
		''' at size 8. Its colour comes from FromArgb rather than the Color.Yellow used by the
		''' subtitle, so the two yellows on the screen differ.
		''' </summary>
		Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

		''' <summary>
		''' This is Integer? in the interface, but the constructor always assigns it, so it is never
		''' Nothing once a Fields has been built.
		''' </summary>
		Public Property AppScreenID As Integer?
		''' <summary>
		''' The tab strip is created after the grid, and then UseCustomKeyHandlers is called on it
		''' with _cfg. Assigning a different TabStrip here later would replace the object that
		''' received those handlers, and nothing in this class calls UseCustomKeyHandlers again. The
		''' strip holds one tab, GridTab, and is passed "Grid", the same string as that tab's Name.
		''' </summary>
		Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
		''' <summary>
		''' GridTab and every property below it are not part of IFields. Code that holds only an
		''' IFields reference cannot reach them and must go through Fields.
		''' </summary>
		Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

		' ========================================================================================================
		' COMMAND BARS
		' ========================================================================================================
		Public Property RefreshClientStockButton As CloudStreet.WinForms.Controls.Buttons.Button
		Public Property ExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button

		' ========================================================================================================
		' FILTERS
		' ========================================================================================================
		Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
		Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label


		Public Property LocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property LocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property ClientIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
		''' <summary>
		''' This is Integer? and is never assigned in this class, so it starts as Nothing. It is a
		''' separate property from the shared ClientID grid column.
		''' </summary>
		Public Property ClientID As Integer?
		Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
		Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
		''' <summary>
		''' As with ClientID, this starts as Nothing because the constructor leaves it unset. It is
		''' separate from the ProductID grid column.
		''' </summary>
		Public Property ProductID As Integer?
		Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
		Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property ProductTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property ProductTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property ProductCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property ProductCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property ProductSubCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property ProductSubCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsOrganicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsOrganicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsBiodynamicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsBiodynamicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsFineWineFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsFineWineFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsSparklingFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsSparklingFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsVegetarianFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsVegetarianFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsVeganFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsVeganFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property ProducerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property ProducerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property FilterRegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property FilterRegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property FilterVarietyIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property FilterVarietyIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property ColourIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
		Public Property ColourIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		''' <summary>
		''' The property type must match the MaskedNumericTextBox(Of Integer) created in the
		''' constructor. The same applies to PurchaseOrderNoFilterTextBox.
		''' </summary>
		Public Property SalesOrderNoFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
		Public Property SalesOrderNoFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property PurchaseOrderNoFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
		Public Property PurchaseOrderNoFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsWWAgencyFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsWWAgencyFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsNotWWAgencyFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsNotWWAgencyFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsWooCommerceFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsWooCommerceFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsNotWooCommerceFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsNotWooCommerceFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
		Public Property IsNonZeroStockFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
		Public Property IsNonZeroStockFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

		' ========================================================================================================
		' GRIDS
		' ========================================================================================================
		Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

		''' <summary>
		''' Every property here is Shared, so each new Fields replaces the column objects for all
		''' instances, not just its own. The grid is handed GetType(Fields.Grid_Columns) rather than
		''' these values. Friend keeps the structure visible only inside this assembly.
		''' </summary>
		Friend Structure Grid_Columns

			''' <summary>
			''' The structure has no instance members, and this class never creates a Grid_Columns
			''' value. Every access goes through its Shared properties or through GetType. Each
			''' property stays Nothing until a Fields constructor runs, so reading one before any
			''' Fields has been built gives Nothing.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
			''' <summary>
			''' These declarations follow the order of assignment in the constructor. Housekeeping
			''' columns come first, then the id and flag columns alphabetically, then the displayed
			''' columns with their separators, and the dropdown button last.
			''' </summary>
			Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ColourID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property FilterRegionID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property FilterVarietyID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsBiodynamic As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsFineWine As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsNonZeroStock As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsNotWooCommerce As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsNotWWAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsOrganic As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsSparkling As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsVegan As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsVegetarian As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsWooCommerce As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsWWAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ProducerID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ProductCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ProductSubCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ProductTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PurchaseOrderNo As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property SalesOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property SalesOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property SalesOrderNo As CloudStreet.WinForms.Controls.Grids.GridColumn
			''' <summary>
			''' From here down, every column except the separators and GridDropdownButton has header
			''' text and the "Investment Stock" group. The separators have no group, and the
			''' dropdown uses "Universal Full Access".
			''' </summary>
			Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property CurrentStockQty As CloudStreet.WinForms.Controls.Grids.GridColumn
			''' <summary>
			''' All seven separators are ColumnType.Separator with 5 in the fourth argument, no
			''' header and no group. Only the digits after PostSeparator tell them apart, and those
			''' digits do not follow column order (5574, 5573, 5595, 5581, 5575, 5597, 5580), so
			''' refer to each by its full name.
			''' </summary>
			Public Shared Property PostSeparator5574 As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property KeyContactEmailAddress As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property LocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ProductVolume As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property BatchSize As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property ItemPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property CurrentStockPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PostSeparator5573 As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property RotationNo As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PostSeparator5595 As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property OrderDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property SalesOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property OriginalSaleQty As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PostSeparator5581 As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property BondedSaleRedemptionQty As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property DutyPaidSaleRedemptionQty As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PostSeparator5575 As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property CurrentSaleDutyPaidQty As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property SaleDutyUnpaidQty As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PostSeparator5597 As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PurchaseOrderDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PurchaseOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property OriginalPurchaseQty As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property PostSeparator5580 As CloudStreet.WinForms.Controls.Grids.GridColumn
			''' <summary>
			''' This is the only column with a menu. The list of four DropDownButtonMenuItem objects
			''' is its twenty-second constructor argument. A fifth item would need the same
			''' "GridDropdownButton" parent string as the others, and a security group chosen to
			''' match what it opens.
			''' </summary>
			Public Shared Property GridDropdownButton As CloudStreet.WinForms.Controls.Grids.GridColumn

		End Structure

	End Class

End Namespace
