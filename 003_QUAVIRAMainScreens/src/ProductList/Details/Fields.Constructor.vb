' Builds every control the product list screen uses, in one constructor of the partial Fields
' class: header and filter-panel labels and buttons, a set of filter inputs, two tabs with their
' action buttons, the column definitions and Grid objects for a products grid and a labels grid,
' and a TabStrip holding both tabs. Nothing here loads data or wires events; it only creates and
' configures objects kept on Fields and on Grid_Columns and Product_LabelGrid_Columns. The order
' of steps matters: the configuration is stored first because the last line hands it to the tab
' strip, Grid_Columns.IsNotSelection must be assigned before the dropdown menu items that read it,
' each grid is created only after its columns, and both tabs exist before the TabStrip is built.
Imports System.Drawing
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.RichTextBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ProductList.Details
	Partial Public Class Fields
		Implements IFields

		''' <summary>
		''' Takes the configuration object the screen runs under. It is stored in _cfg straight away
		''' but is read again only by the final call that sets up key handling on the tab strip.
		''' Every label, button, input, tab, column and grid below is created with New on each call,
		''' so each Fields instance gets its own control objects.
		''' </summary>
		Public Sub New(configuration As CloudStreet.WinForms.Base.Configuration)
			AppScreenID = 231
			' Must stay above the TabStrip setup at the end, which passes _cfg to
			' UseCustomKeyHandlers; moving it lower would hand that call Nothing.
			_cfg = configuration

			' Header labels get their fonts from StyleHelper.GetFont with the size as the first
			' argument (14 for the title, 12 for the subtitle, 8.25 for the user line). The title
			' caption is fixed to "Products" in white.
			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False),
													.ForeColor = Color.White,
													.Caption = "Products"}

			' The subtitle gets yellow text but no Caption, so as constructed it shows nothing.
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False),
													.ForeColor = Color.Yellow}

			' The user line joins WFSV.CurrentUser's display name, a spaced hyphen and the role,
			' so a display name "Sales Desk" with role "Manager" gives "Sales Desk - Manager".
			' Caption receives a finished string, so a later change of current user is not
			' reflected. AutoSize is off and alignment is top-right, so the text hugs the right
			' edge of whatever bounds the label is given instead of resizing the label.
			HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
													.AutoSize = False,
													.Font = StyleHelper.GetFont(8.25F, False, False),
													.ForeColor = Color.White,
													.TextAlignment = ContentAlignment.TopRight}

			' Two labels carry the same "Filters" text: one for the expanded filter panel and one
			' for the collapsed panel. Only the collapsed one sets TextOrientation to Vertical,
			' which is the sole difference between them.
			FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters",
						.Font = StyleHelper.GetFont(14, False, False),
						.ForeColor = Color.White}

			FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters",
						.Font = StyleHelper.GetFont(14, False, False),
						.ForeColor = Color.White,
						.TextOrientation = Orientation.Vertical}

			' Collapse and expand are separate buttons with "<<" and ">>" captions rather than one
			' toggling button. Every action button in this constructor uses Height 29, while
			' filter inputs use 23; keep those two values if adding controls so rows line up.
			FilterPanelCollapseButton = New Button With {.Caption = "<<",
						.Height = 29}

			FilterPanelExpandButton = New Button With {.Caption = ">>",
						.Height = 29}

			' Ampersands in the button captions mark one letter each: F in Filter, l in Clear, C
			' in Cancel, S in Save, A in Add Product, E in Export Product Report, o in Export
			' Label Report and r in Clear Label Report Selections. No two buttons share a letter,
			' so if they act as access keys, a new caption should pick a letter outside that set.
			FilterPanelFilterButton = New Button With {.Caption = "&Filter",
						.Height = 29}

			FilterPanelClearButton = New Button With {.Caption = "C&lear",
						.Height = 29}

			' Starts with an empty caption so no message shows until one is assigned. Its GetFont
			' call differs from the other labels only in its second flag being True, and the
			' three-argument Color.FromArgb gives red, green and blue with full opacity.
			Filter_ValidationLabel = New Label With {.Caption = "",
						.Font = StyleHelper.GetFont(8, True, False),
						.ForeColor = Color.FromArgb(255, 247, 91)}

			' The two filter headings and the validation label get DesignPermissionType None, like
			' almost every filter input and label below. The filter, clear, collapse and expand
			' buttons are not given a value here.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

			' The Name "Grid" is the string later passed to the TabStrip as its second argument,
			' so renaming this tab means changing that argument too.
			GridTab = New Tab With {.Name = "Grid",
						.Caption = "Products"}
			' This tab, the Save, Add, both Export and the Clear Label Report buttons, and the
			' label tab all use the security group "Products". Cancel is the only action button
			' with no group set.
			GridTab.ControlPermissions.SecurityGroup = "Products"

			' Written with the fully qualified type name, but it is the same Button type the other
			' buttons use through the Imports. Unlike Save, it gets a Name, no IsDataAction and no
			' security group; both it and Save set DefaultTabStop to False.
			GridCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton",
						.Caption = "&Cancel",
						.Height = 29,
						.DefaultTabStop = False}

			' Marked IsDataAction True, like Add Product and Clear Label Report Selections, while
			' both export buttons are set to False. It is the only action button here that gets no
			' Name.
			GridSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True,
						.Caption = "&Save",
						.Height = 29,
						.DefaultTabStop = False}
			GridSaveButton.ControlPermissions.SecurityGroup = "Products"

			' Second tab, named "Product_Label" and captioned "Labels"; it is listed after GridTab
			' in the TabStrip, so it comes second in that list.
			Product_LabelTab = New Tab With {.Name = "Product_Label",
						.Caption = "Labels"}
			Product_LabelTab.ControlPermissions.SecurityGroup = "Products"

			' Adds a product and is marked as a data action in the Products group. Its Name drops
			' the "Button" suffix, the same pattern the two export buttons and the clear button
			' follow.
			AddProductButton = New Button With {.Caption = "&Add Product",
						.Name = "AddProduct",
						.Height = 29,
						.IsDataAction = True}

			AddProductButton.ControlPermissions.SecurityGroup = "Products"

			' The two export buttons differ only in caption, Name and access letter, and both are
			' IsDataAction False, unlike Add, Save and Clear.
			ExportReportButton = New Button With {.Caption = "&Export Product Report",
						.Name = "ExportReport",
						.Height = 29,
						.IsDataAction = False}
			ExportReportButton.ControlPermissions.SecurityGroup = "Products"

			' Its caption puts the ampersand before "o" because E is already taken by the product
			' report button.
			ExportLabelReportButton = New Button With {.Caption = "Exp&ort Label Report",
						.Name = "ExportLabelReport",
						.Height = 29,
						.IsDataAction = False}
			ExportLabelReportButton.ControlPermissions.SecurityGroup = "Products"

			' Clears label report selections and counts as a data action. Its Name
			' "DBUserProduct_Clear" keeps the DBUserProduct prefix used in the field name.
			DBUserProduct_ClearButton = New Button With {.Caption = "Clea&r Label Report Selections",
						.Name = "DBUserProduct_Clear",
						.Height = 29,
						.IsDataAction = True}
			DBUserProduct_ClearButton.ControlPermissions.SecurityGroup = "Products"


			' Free-text search box. Each filter input below follows one pattern: Name equal to the
			' field name, IsFilter True, Height 23, DesignPermissionType None, then a white label
			' whose caption ends in a colon and which also gets None.
			DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox",
						.IsFilter = True,
						.Height = 23}

			DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Search:"}
			DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Filter checkbox for the label report flag; the grid column IsUserProduct further
			' down shows the same flag in each row.
			IsUserProductFilterCheckBox = New CheckBox With {.Name = "IsUserProductFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsUserProductFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsUserProductFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Label Report?:"}
			IsUserProductFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Product type, category and sub category each get a combo box, named after the ID
			' they filter on. No items or data source are given to any combo box here.
			ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductTypeIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Product Type:"}
			ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			ProductCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductCategoryIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			ProductCategoryIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Product Category:"}
			ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			ProductSubCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductSubCategoryIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			ProductSubCategoryIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Product Sub Category:"}
			ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Organic, biodynamic, fine wine, sparkling, vegetarian and vegan each get an
			' independent filter checkbox; this constructor sets no initial checked state and no
			' link between any of them.
			IsOrganicFilterCheckBox = New CheckBox With {.Name = "IsOrganicFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

			IsOrganicFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Organic?:"}
			IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsBiodynamicFilterCheckBox = New CheckBox With {.Name = "IsBiodynamicFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

			IsBiodynamicFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Biodynamic?:"}
			IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsFineWineFilterCheckBox = New CheckBox With {.Name = "IsFineWineFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

			IsFineWineFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Fine Wine?:"}
			IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsSparklingFilterCheckBox = New CheckBox With {.Name = "IsSparklingFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

			IsSparklingFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Sparkling?:"}
			IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsVegetarianFilterCheckBox = New CheckBox With {.Name = "IsVegetarianFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

			IsVegetarianFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Vegetarian?:"}
			IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsVeganFilterCheckBox = New CheckBox With {.Name = "IsVeganFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None

			IsVeganFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Vegan?:"}
			IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Producer and region filters are combo boxes like the product type ones. The region
			' control's name uses SearchRegionID, matching the SearchRegionID grid column, while
			' the grid's visible column is RegionName.
			ProducerIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProducerIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			ProducerIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Producer:"}
			ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			SearchRegionIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SearchRegionIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			SearchRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			SearchRegionIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Region:"}
			SearchRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Supplier is the only filter made of a text box plus a separate ">>" button; despite
			' "Selector" in its name it is a plain NonMaskedTextBox. It and its label get
			' DesignPermissionType Read, while every other filter control and label gets None.
			SupplierIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierIDFilterSelector",
						.IsFilter = True,
						.Height = 23}
			SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Read

			SupplierIDFilterSelector_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Supplier:"}
			SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

			' Created with only a caption: no Name, no Height and no permission setting, unlike
			' the action buttons above.
			SupplierIDFilterSelector_Button = New Button With {.Caption = ">>"}

			' Agency, Vindies, "Agency Or Vindies" and "Not Agency And Not Vindies" are four
			' separate checkboxes. Nothing here makes them exclusive, so ticking one leaves the
			' others as they are, and matching grid columns exist for all four.
			IsAgencyFilterCheckBox = New CheckBox With {.Name = "IsAgencyFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Agency?:"}
			IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsVindiesFilterCheckBox = New CheckBox With {.Name = "IsVindiesFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsVindiesFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Vindies?:"}
			IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsAgencyOrVindiesFilterCheckBox = New CheckBox With {.Name = "IsAgencyOrVindiesFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsAgencyOrVindiesFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Agency Or Vindies?:"}
			IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsNotAgencyAndNotVindiesFilterCheckBox = New CheckBox With {.Name = "IsNotAgencyAndNotVindiesFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsNotAgencyAndNotVindiesFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Not Agency Or Vindies?:"}
			IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Tag, variety and colour follow the same combo box pattern as the product type
			' filters.
			ProductTagIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductTagIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ProductTagIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			ProductTagIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Tag:"}
			ProductTagIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			ProductVarietyIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProductVarietyIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ProductVarietyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			ProductVarietyIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Variety:"}
			ProductVarietyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			ColourIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ColourIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ColourIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			ColourIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Colour:"}
			ColourIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None


			' Integer mask with format "d0", so values display as whole numbers with no decimals.
			' The bounds are written as Decimal literals and both lie within the Int32 range of
			' about plus or minus 2,147,483,647.
			VintageFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VintageFilterTextBox",
						.FormatString = "d0",
						.MinValue = -2000000000D,
						.MaxValue = 2000000000D,
						.IsFilter = True,
						.Height = 23}
			VintageFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

			VintageFilterTextBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Vintage:"}
			VintageFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Strength bounds use the .NET "p2" percent format, which multiplies by 100 and shows
			' two decimals, so a stored 0.135 displays as 13.50 % in the current culture's percent
			' style. The Min and Max boxes share the same limits and nothing here requires Min to
			' be no greater than Max.
			MinProductStrengthFilterTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "MinProductStrengthFilterTextBox",
						.FormatString = "p2",
						.MinValue = -100000000000D,
						.MaxValue = 100000000000D,
						.IsFilter = True,
						.Height = 23}
			MinProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

			MinProductStrengthFilterTextBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Min Strength (%):"}
			MinProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Mirrors the Min box exactly except for Name and caption; a change to the format or
			' limits of one should be made to both.
			MaxProductStrengthFilterTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "MaxProductStrengthFilterTextBox",
						.FormatString = "p2",
						.MinValue = -100000000000D,
						.MaxValue = 100000000000D,
						.IsFilter = True,
						.Height = 23}
			MaxProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

			MaxProductStrengthFilterTextBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Max Strength (%):"}
			MaxProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Filter on excise code ID; the grid carries both an ExciseCodeID number column and an
			' ExciseCode text column, and neither is given a caption.
			ExciseCodeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ExciseCodeIDFilterComboBox",
						.IsFilter = True,
						.Height = 23}
			ExciseCodeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

			ExciseCodeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Excise Code:"}
			ExciseCodeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' The display format puts a two-digit day, then a two-digit month, then a four-digit
			' year. The bounds go through CDate, which reads the current culture, but both strings
			' use 01 for day and month, so they give the same date whether the culture reads day
			' or month first.
			AddedDateFromFilterDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "AddedDateFromFilterDatePicker",
						.FormatString = "dd/MM/yyyy",
						.MinValue = CDate("01/01/1900"),
						.MaxValue = CDate("01/01/2050"),
						.IsFilter = True,
						.Height = 23}
			AddedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None

			AddedDateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Added Since Date:"}
			AddedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Pending and the four web list flags (always, if in stock, bonded, duty paid) are
			' independent filter checkboxes, each with a matching checkbox column in Grid_Columns.
			IsPendingFilterCheckBox = New CheckBox With {.Name = "IsPendingFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsPendingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsPendingFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Pending?:"}
			IsPendingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsWebAlwaysFilterCheckBox = New CheckBox With {.Name = "IsWebAlwaysFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsWebAlwaysFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsWebAlwaysFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Web List Always?:"}
			IsWebAlwaysFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsWebIfStockFilterCheckBox = New CheckBox With {.Name = "IsWebIfStockFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsWebIfStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsWebIfStockFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Web List if in Stock?:"}
			IsWebIfStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsWebBondedFilterCheckBox = New CheckBox With {.Name = "IsWebBondedFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsWebBondedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsWebBondedFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Bonded Web List?:"}
			IsWebBondedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			IsWebDutyPaidFilterCheckBox = New CheckBox With {.Name = "IsWebDutyPaidFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsWebDutyPaidFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsWebDutyPaidFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Duty Paid Web List?:"}
			IsWebDutyPaidFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Last filter control; its caption says "Active Only?" while the Name and field are
			' plain IsActive.
			IsActiveFilterCheckBox = New CheckBox With {.Name = "IsActiveFilterCheckBox",
						.IsFilter = True,
						.Height = 23}
			IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsActiveFilterCheckBox_Label = New Label With {.ForeColor = Color.White,
						.Caption = "Active Only?:"}
			IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' The six COLUMN_ columns here are defined by plain string names rather than
			' Product_List.Fields constants, and each passes Nothing for the caption string and
			' for the later group-name string. Product_LabelGrid_Columns repeats the same six
			' definitions.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Differs from the other five bookkeeping columns in two arguments: a width value of
			' 21 and PinnedColumnPosition.Left, so it is the only column here pinned to the left
			' side.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' ID columns use ColumnType.Number with Write permission and no caption or group
			' string, the same argument pattern as the bookkeeping columns; they differ from those
			' only in taking their name from Product_List.Fields.
			Grid_Columns.ColourID = New GridColumn(Product_List.Fields.COLOURID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ExciseCodeID = New GridColumn(Product_List.Fields.EXCISECODEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Each product flag gets a CheckBox column with the same Write, no-caption pattern as
			' the ID columns. IsUserProduct, defined further down, is the one checkbox column
			' given a caption, width and group.
			Grid_Columns.IsActive = New GridColumn(Product_List.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsAgency = New GridColumn(Product_List.Fields.ISAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsAgencyOrVindies = New GridColumn(Product_List.Fields.ISAGENCYORVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsBiodynamic = New GridColumn(Product_List.Fields.ISBIODYNAMIC, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsFineWine = New GridColumn(Product_List.Fields.ISFINEWINE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsNotAgencyAndNotVindies = New GridColumn(Product_List.Fields.ISNOTAGENCYANDNOTVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' IsNotSelection must be assigned before GridDropdownButton is built, because seven of
			' that column's menu items are created with Grid_Columns.IsNotSelection as their last
			' argument and read the field at construction time; moving this line below would pass
			' them Nothing.
			Grid_Columns.IsNotSelection = New GridColumn(Product_List.Fields.ISNOTSELECTION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsOrganic = New GridColumn(Product_List.Fields.ISORGANIC, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsPending = New GridColumn(Product_List.Fields.ISPENDING, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsSelection = New GridColumn(Product_List.Fields.ISSELECTION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsSparkling = New GridColumn(Product_List.Fields.ISSPARKLING, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsVegan = New GridColumn(Product_List.Fields.ISVEGAN, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsVegetarian = New GridColumn(Product_List.Fields.ISVEGETARIAN, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsVindies = New GridColumn(Product_List.Fields.ISVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsWebAlways = New GridColumn(Product_List.Fields.ISWEBALWAYS, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsWebBonded = New GridColumn(Product_List.Fields.ISWEBBONDED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsWebDutyPaid = New GridColumn(Product_List.Fields.ISWEBDUTYPAID, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsWebIfStock = New GridColumn(Product_List.Fields.ISWEBIFSTOCK, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Min and max strength columns hold the same Number, no-caption pattern; the column
			' given a caption and "p2" format for strength is ProductStrength.
			Grid_Columns.MaxProductStrength = New GridColumn(Product_List.Fields.MAXPRODUCTSTRENGTH, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.MinProductStrength = New GridColumn(Product_List.Fields.MINPRODUCTSTRENGTH, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProducerID = New GridColumn(Product_List.Fields.PRODUCERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductCategoryID = New GridColumn(Product_List.Fields.PRODUCTCATEGORYID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductID = New GridColumn(Product_List.Fields.PRODUCTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductSubCategoryID = New GridColumn(Product_List.Fields.PRODUCTSUBCATEGORYID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductTagID = New GridColumn(Product_List.Fields.PRODUCTTAGID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductTypeID = New GridColumn(Product_List.Fields.PRODUCTTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductVarietyID = New GridColumn(Product_List.Fields.PRODUCTVARIETYID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.SearchRegionID = New GridColumn(Product_List.Fields.SEARCHREGIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.SupplierID = New GridColumn(Product_List.Fields.SUPPLIERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' From here the columns that carry a caption start: each is Read permission in the
			' "Products" group. The number after the four False flags differs by column (50 here,
			' 5 for product number, 100 for product name, 25 for type and category, 15 for
			' colour).
			Grid_Columns.ProducerName = New GridColumn(Product_List.Fields.PRODUCERNAME, ColumnType.Text, "Producer", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 50, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' vbNewLine inside the caption splits it over two lines, "Product" above "No"; type,
			' category, sub category, strength, retail price, cost price and label report captions
			' use the same split.
			Grid_Columns.ProductNoText = New GridColumn(Product_List.Fields.PRODUCTNOTEXT, ColumnType.Text, "Product" & vbNewLine & "No", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 5, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductName = New GridColumn(Product_List.Fields.PRODUCTNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 100, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Captioned numeric columns pass a width (60 here) and align MiddleRight, unlike the
			' text columns' MiddleLeft. Vintage pairs the custom format "#################" with
			' "d0"; under .NET custom formatting, "#" places drop insignificant zeros, so a value
			' of zero would render as an empty string.
			Grid_Columns.Vintage = New GridColumn(Product_List.Fields.VINTAGE, ColumnType.Number, "Vintage", 60, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)

			' Uses "p2" for both format strings, the same format as the strength filter boxes, so
			' a stored 0.125 shows as 12.50 % in the current culture's percent style.
			Grid_Columns.ProductStrength = New GridColumn(Product_List.Fields.PRODUCTSTRENGTH, ColumnType.Number, "Strength" & vbNewLine & "(%)", 90, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)

			Grid_Columns.RegionName = New GridColumn(Product_List.Fields.REGIONNAME, ColumnType.Text, "Region", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 50, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ColourName = New GridColumn(Product_List.Fields.COLOURNAME, ColumnType.Text, "Colour", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 15, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductTypeName = New GridColumn(Product_List.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product" & vbNewLine & "Type", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 25, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductCategoryName = New GridColumn(Product_List.Fields.PRODUCTCATEGORYNAME, ColumnType.Text, "Product" & vbNewLine & "Category", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 25, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ProductSubCategoryName = New GridColumn(Product_List.Fields.PRODUCTSUBCATEGORYNAME, ColumnType.Text, "Product" & vbNewLine & "Sub Cat", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 25, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Although it holds excise code text, this column keeps the hidden-style pattern of
			' the ID columns: Write permission, no caption, no group string.
			Grid_Columns.ExciseCode = New GridColumn(Product_List.Fields.EXCISECODE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Retail and average cost prices use "c2", the .NET currency format with two decimals
			' and the current culture's currency symbol, so 12.5 displays as the symbol followed
			' by 12.50 in a culture that puts the symbol first.
			Grid_Columns.RetailPrice = New GridColumn(Product_List.Fields.RETAILPRICE, ColumnType.Number, "Retail" & vbNewLine & "Price", 90, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

			Grid_Columns.ItemCostPrice = New GridColumn(Product_List.Fields.ITEMCOSTPRICE, ColumnType.Number, "Avg" & vbNewLine & "Cost Price", 90, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

			' The only captioned column with PermissionType.None and MiddleCenter alignment; it
			' shows the same flag that IsUserProductFilterCheckBox filters on and that
			' DBUserProduct_ClearButton's caption refers to.
			Grid_Columns.IsUserProduct = New GridColumn(Product_List.Fields.ISUSERPRODUCT, ColumnType.CheckBox, "Label" & vbNewLine & "Report?", 60, PinnedColumnPosition.None, PermissionType.None,
							False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' A button column pinned Right with caption ">>" and width 29, matching the action
			' buttons' 29. It is the only column whose first flag after the permission is True,
			' and its group string is "Product Selection" rather than "Products".
			Grid_Columns.EditProductSelectionButton = New GridColumn("GRID_EDITPRODUCTSELECTIONBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.None,
							True, False, False, False, Nothing, Nothing, Nothing, "Product Selection", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Dropdown column pinned Right, width 100, under the "Universal Full Access" group,
			' holding nine menu items. Seven are in "Stock Control" and pass
			' Grid_Columns.IsNotSelection as the last argument; "Product Prices" also sits in
			' "Stock Control" but passes Nothing there, as does "Purchase Analysis", the only item
			' in "Purchases". Each item names "GridDropdownButton" as its parent, matching this
			' column's name.
			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropdownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.None,
							False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing,
							New List(Of DropDownButtonMenuItem) From {
								New DropDownButtonMenuItem("GRID_VIEWSTOCK_TOTALBUTTON", "Total Stock >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotSelection),
								New DropDownButtonMenuItem("GRID_VIEWSTOCK_LOCATIONBUTTON", "Depot Stock >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotSelection),
								New DropDownButtonMenuItem("GRID_VIEWSTOCK_MANAGEBUTTON", "Manage Stock >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotSelection),
								New DropDownButtonMenuItem("GRID_VIEWBONDEDSTOCKBUTTON", "Bonded Stock >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotSelection),
								New DropDownButtonMenuItem("GRID_VIEWPRODUCTPRICEBUTTON", "Product Prices >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
								New DropDownButtonMenuItem("GRID_VIEWSUPPLIERPRICEBUTTON", "Supplier Prices >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotSelection),
								New DropDownButtonMenuItem("GRID_VIEWSTOCKTARGETBUTTON", "Stock Targets >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotSelection),
								New DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", Nothing, "GridDropdownButton", "Stock Control",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotSelection),
								New DropDownButtonMenuItem("GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON", "Purchase Analysis >>", Nothing, "GridDropdownButton", "Purchases",
									False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
							},
							Nothing, Nothing, Nothing)

			' Grid receives the Grid_Columns type, not the column objects, and
			' Product_List.Fields.PRODUCTID as its key field, so every Grid_Columns assignment
			' above has to be complete before this line for the grid to find them through that
			' type. The "Grid" name matches GridTab's Name.
			Grid = New Grid("Grid",
							GetType(Grid_Columns),
							Product_List.Fields.PRODUCTID,
							PermissionType.None, False, False, False, False, True, False,
							"Products", False, Nothing, Nothing, Nothing, False, False)

			' The label grid repeats the six bookkeeping columns exactly as the products grid
			' defines them, including the left-pinned error button of width 21.
			Product_LabelGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The label grid's key column comes from Product_LabelList.Fields rather than
			' Product_List.Fields, and that same PRODUCTID constant is passed to Product_LabelGrid
			' as its key field.
			Product_LabelGrid_Columns.ProductID = New GridColumn(Product_LabelList.Fields.PRODUCTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write,
							False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Visible label columns follow the products grid's Read, "Products" group pattern. The
			' product name caption here reads "Product Name" instead of "Product", with the same
			' 100 after the flags.
			Product_LabelGrid_Columns.ProductName = New GridColumn(Product_LabelList.Fields.PRODUCTNAME, ColumnType.Text, "Product Name", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 100, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.ProducerName = New GridColumn(Product_LabelList.Fields.PRODUCERNAME, ColumnType.Text, "Producer", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 50, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.Vintage = New GridColumn(Product_LabelList.Fields.VINTAGE, ColumnType.Number, "Vintage", 60, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)

			Product_LabelGrid_Columns.RegionName = New GridColumn(Product_LabelList.Fields.REGIONNAME, ColumnType.Text, "Region", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 50, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Country and the short tasting note (120 after the flags, the largest such value in
			' either grid) appear only in the label grid.
			Product_LabelGrid_Columns.CountryName = New GridColumn(Product_LabelList.Fields.COUNTRYNAME, ColumnType.Text, "Country", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 50, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Product_LabelGrid_Columns.ShortTastingNote = New GridColumn(Product_LabelList.Fields.SHORTTASTINGNOTE, ColumnType.Text, "Short Tasting Note", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 120, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Price arrives here as text, so it has no "c2" format like the products grid's
			' RetailPrice. It is still aligned MiddleRight, like the numeric columns, and has 11
			' after the flags.
			Product_LabelGrid_Columns.RetailPriceText = New GridColumn(Product_LabelList.Fields.RETAILPRICETEXT, ColumnType.Text, "Price", Nothing, PinnedColumnPosition.None, PermissionType.Read,
							False, False, False, False, 11, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing,
							ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Built with the same argument list as Grid apart from its name, its columns type, its
			' key field and the fifth Boolean, which is False here and True for the products grid.
			Product_LabelGrid = New Grid("Product_LabelGrid",
							GetType(Product_LabelGrid_Columns),
							Product_LabelList.Fields.PRODUCTID,
							PermissionType.None, False, False, False, False, False, False,
							"Products", False, Nothing, Nothing, Nothing, False, False)

			' Wraps the two tabs in the order GridTab then Product_LabelTab. The "Grid" argument
			' matches GridTab's Name, so renaming that tab without changing this string breaks the
			' match.
			Tabs = New TabStrip(New List(Of Tab)({GridTab, Product_LabelTab}), "Grid")
			' Runs last because it needs both the finished TabStrip and the _cfg value stored at
			' the top of the constructor.
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

	End Class

End Namespace
