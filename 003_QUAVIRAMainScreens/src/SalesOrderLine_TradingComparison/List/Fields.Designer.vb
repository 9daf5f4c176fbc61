#Region "Imports"

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Common
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports TradingComparisonSilo = QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison

#End Region

Namespace SalesOrderLine_TradingComparison.List

	Public Class Fields
		Implements IFields

#Region "Custom Header"

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel"

		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		Public Property Filter_ValidationLabel As Label

#End Region

#Region "General Controls"

		Public Property AppScreenID As Integer? = 315

#End Region

#Region "Tabs"

		Public Property Tabs As TabStrip
		Public Property MainTab As Tab

#End Region

#Region "Buttons"

		Public Property ExportExcelReportButton As Button
		Public Property ExportReportButton As Button

#End Region

#Region "ComboBoxes"

		Public Property FromDate1FilterDatePicker As DatePicker
		Public Property FromDate1FilterDatePicker_Label As Label
		Public Property ToDate1FilterDatePicker As DatePicker
		Public Property ToDate1FilterDatePicker_Label As Label
		Public Property FromDate2FilterDatePicker As DatePicker
		Public Property FromDate2FilterDatePicker_Label As Label
		Public Property ToDate2FilterDatePicker As DatePicker
		Public Property ToDate2FilterDatePicker_Label As Label
		Public Property ClientTypeIDFilterComboBox As ComboBox
		Public Property ClientTypeIDFilterComboBox_Label As Label
		Public Property ClientIDFilterSelector As NonMaskedTextBox
		Public Property ClientID As Integer?
		Public Property ClientIDFilterSelector_Button As Button
		Public Property ClientIDFilterSelector_Label As Label
		Public Property AccountManagerUIDFilterComboBox As ComboBox
		Public Property AccountManagerUIDFilterComboBox_Label As Label
		Public Property FilterSaleLocationIDFilterComboBox As ComboBox
		Public Property FilterSaleLocationIDFilterComboBox_Label As Label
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
		Public Property IsAgencyFilterCheckBox As CheckBox
		Public Property IsAgencyFilterCheckBox_Label As Label
		Public Property IsVindiesFilterCheckBox As CheckBox
		Public Property IsVindiesFilterCheckBox_Label As Label
		Public Property IsAgencyOrVindiesFilterCheckBox As CheckBox
		Public Property IsAgencyOrVindiesFilterCheckBox_Label As Label
		Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBox
		Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Label
		Public Property ProductTagIDFilterComboBox As ComboBox
		Public Property ProductTagIDFilterComboBox_Label As Label
		Public Property ProducerIDFilterComboBox As ComboBox
		Public Property ProducerIDFilterComboBox_Label As Label

#End Region

#Region "FilterSelectors"

		Public Property ProductIDFilterSelector As NonMaskedTextBox
		Public Property ProductID As Integer?
		Public Property ProductIDFilterSelector_Button As Button
		Public Property ProductIDFilterSelector_Label As Label

#End Region

#Region "Grid"

		Public Property Grid As Grid

		Friend Structure Grid_Columns

			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property AccountManagerUID As GridColumn
			Public Shared Property ClientID As GridColumn
			Public Shared Property ClientTypeID As GridColumn
			Public Shared Property FilterSaleLocationID As GridColumn
			Public Shared Property IsAgency As GridColumn
			Public Shared Property IsAgencyOrVindies As GridColumn
			Public Shared Property IsBiodynamic As GridColumn
			Public Shared Property IsFineWine As GridColumn
			Public Shared Property IsNotAgencyAndNotVindies As GridColumn
			Public Shared Property IsOrganic As GridColumn
			Public Shared Property IsSparkling As GridColumn
			Public Shared Property IsVegan As GridColumn
			Public Shared Property IsVegetarian As GridColumn
			Public Shared Property IsVindies As GridColumn
			Public Shared Property ProducerID As GridColumn
			Public Shared Property ProductCategoryID As GridColumn
			Public Shared Property ProductID As GridColumn
			Public Shared Property ProductSubCategoryID As GridColumn
			Public Shared Property ProductTagID As GridColumn
			Public Shared Property ProductTypeID As GridColumn

			Public Shared Property ProductFullName As GridColumn
			Public Shared Property PostSeparator8675 As GridColumn
			Public Shared Property ClientTypeName As GridColumn
			Public Shared Property ClientName As GridColumn
			Public Shared Property SaleLocationName As GridColumn
			Public Shared Property StockTypeName As GridColumn

			Public Shared Property Date1TotalQty As GridColumn
			Public Shared Property Date2TotalQty As GridColumn
			Public Shared Property Date1TotalSales As GridColumn
			Public Shared Property Date2TotalSales As GridColumn
			Public Shared Property Date1TotalMargin As GridColumn
			Public Shared Property Date2TotalMargin As GridColumn

		End Structure

#End Region

		Private ReadOnly _cfg As Configuration

		Public Sub New(configuration As Configuration)
			_cfg = configuration

#Region "Header Panel"

			HeaderPanelTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Trading Comparison"
			}

			HeaderPanelSubTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			HeaderPanelUserInfoLabel = New Label() With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25F, False, False),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight
			}

#End Region

#Region "Filter Panel"

			FilterPanelExpandedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White
			}

			FilterPanelCollapsedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.TextOrientation = Orientation.Vertical
			}

			FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
			FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

			Filter_ValidationLabel = New Label() With {
				.Caption = "",
				.Font = StyleHelper.GetFont(8, True, False),
				.ForeColor = Color.FromArgb(255, 247, 91)
			}

			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Illegal
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Illegal
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Illegal

#End Region

#Region "Tabs"

			'**************** MAIN ****************

			MainTab = New Tab() With {
				.Name = "Main",
				.Caption = "Trading Comparison"
			}
			MainTab.ControlPermissions.SecurityGroup = "Sales"

#End Region

#Region "Buttons"

			ExportExcelReportButton = New Button() With {
				.Caption = "E&xport Excel Report",
				.Name = "ExportExcelReport",
				.Height = 29,
				.IsDataAction = False
			}
			ExportExcelReportButton.ControlPermissions.SecurityGroup = "Sales"

			ExportReportButton = New Button() With {
				.Caption = "Ex&port to PDF",
				.Name = "ExportReport",
				.Height = 29,
				.IsDataAction = False
			}
			ExportReportButton.ControlPermissions.SecurityGroup = "Sales"

#End Region

#Region "Filter Controls"

			'**************** DATE PICKERS ****************

			FromDate1FilterDatePicker = New DatePicker() With {
				.Name = "FromDate1FilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050"),
				.IsFilter = True,
				.Height = 23
			}
			FromDate1FilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			FromDate1FilterDatePicker_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "1st From Date: *"
			}
			FromDate1FilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ToDate1FilterDatePicker = New DatePicker() With {
				.Name = "ToDate1FilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050"),
				.IsFilter = True,
				.Height = 23
			}
			ToDate1FilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ToDate1FilterDatePicker_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "1st To Date: *"
			}
			ToDate1FilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			FromDate2FilterDatePicker = New DatePicker() With {
				.Name = "FromDate2FilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050"),
				.IsFilter = True,
				.Height = 23
			}
			FromDate2FilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			FromDate2FilterDatePicker_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "2nd From Date: *"
			}
			FromDate2FilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ToDate2FilterDatePicker = New DatePicker() With {
				.Name = "ToDate2FilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900"),
				.MaxValue = CDate("01/01/2050"),
				.IsFilter = True,
				.Height = 23
			}
			ToDate2FilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ToDate2FilterDatePicker_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "2nd To Date: *"
			}
			ToDate2FilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal


			'**************** COMBO BOXES ****************

			ClientTypeIDFilterComboBox = New ComboBox() With {
				.Name = "ClientTypeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ClientTypeIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Client Type:"
			}
			ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ClientIDFilterSelector = New NonMaskedTextBox() With {
				.Name = "ClientIDFilterSelector",
				.IsFilter = True,
				.Height = 23
			}
			ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.EnabledIfPOSTDataExists

			ClientIDFilterSelector_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Client:"
			}
			ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.EnabledIfPOSTDataExists

			ClientIDFilterSelector_Button = New Button() With {
				.Caption = ">>"
			}

			AccountManagerUIDFilterComboBox = New ComboBox() With {
				.Name = "AccountManagerUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			AccountManagerUIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Account Manager:"
			}
			AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			FilterSaleLocationIDFilterComboBox = New ComboBox() With {
				.Name = "FilterSaleLocationIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			FilterSaleLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			FilterSaleLocationIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Sale Depot:"
			}
			FilterSaleLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductTypeIDFilterComboBox = New ComboBox() With {
				.Name = "ProductTypeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductTypeIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Product Type:"
			}
			ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductCategoryIDFilterComboBox = New ComboBox() With {
				.Name = "ProductCategoryIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductCategoryIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Product Category:"
			}
			ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductSubCategoryIDFilterComboBox = New ComboBox() With {
				.Name = "ProductSubCategoryIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductSubCategoryIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Product Sub Category:"
			}
			ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			'**************** CHECK BOXES ****************

			IsOrganicFilterCheckBox = New CheckBox() With {
				.Name = "IsOrganicFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsOrganicFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Organic?:"
			}
			IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsBiodynamicFilterCheckBox = New CheckBox() With {
				.Name = "IsBiodynamicFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsBiodynamicFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Biodynamic?:"
			}
			IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsFineWineFilterCheckBox = New CheckBox() With {
				.Name = "IsFineWineFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsFineWineFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Fine Wine?:"
			}
			IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsSparklingFilterCheckBox = New CheckBox() With {
				.Name = "IsSparklingFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsSparklingFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Sparkling?:"
			}
			IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsVegetarianFilterCheckBox = New CheckBox() With {
				.Name = "IsVegetarianFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsVegetarianFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Vegetarian?:"
			}
			IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsVeganFilterCheckBox = New CheckBox() With {
				.Name = "IsVeganFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsVeganFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Vegan?:"
			}
			IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsAgencyFilterCheckBox = New CheckBox() With {
				.Name = "IsAgencyFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsAgencyFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Agency?:"
			}
			IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsVindiesFilterCheckBox = New CheckBox() With {
				.Name = "IsVindiesFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsVindiesFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Vindies?:"
			}
			IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsAgencyOrVindiesFilterCheckBox = New CheckBox() With {
				.Name = "IsAgencyOrVindiesFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsAgencyOrVindiesFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Agency Or Vindies?:"
			}
			IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsNotAgencyAndNotVindiesFilterCheckBox = New CheckBox() With {
				.Name = "IsNotAgencyAndNotVindiesFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}
			IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			IsNotAgencyAndNotVindiesFilterCheckBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Not Agency Or Vindies?:"
			}
			IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductTagIDFilterComboBox = New ComboBox() With {
				.Name = "ProductTagIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ProductTagIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProductTagIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Product Tag:"
			}
			ProductTagIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProducerIDFilterComboBox = New ComboBox() With {
				.Name = "ProducerIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			ProducerIDFilterComboBox_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Producer:"
			}
			ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Illegal

			'**************** FILTER SELECTORS ****************

			ProductIDFilterSelector = New NonMaskedTextBox() With {
				.Name = "ProductIDFilterSelector",
				.IsFilter = True,
				.Height = 23
			}
			ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.EnabledIfPOSTDataExists

			ProductIDFilterSelector_Label = New Label() With {
				.ForeColor = Color.White,
				.Caption = "Product:"
			}
			ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.EnabledIfPOSTDataExists

			ProductIDFilterSelector_Button = New Button() With {
				.Caption = ">>"
			}

#End Region

#Region "Grid"

			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.LabelColumn)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.LabelColumn)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.LabelColumn)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.LabelColumn)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.LabelColumn, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.LabelColumn)

			Grid_Columns.AccountManagerUID = New GridColumn(TradingComparisonSilo.Fields.ACCOUNTMANAGERUID, ColumnType.Hidden)
			Grid_Columns.ClientID = New GridColumn(TradingComparisonSilo.Fields.CLIENTID, ColumnType.Hidden)
			Grid_Columns.ClientTypeID = New GridColumn(TradingComparisonSilo.Fields.CLIENTTYPEID, ColumnType.Hidden)
			Grid_Columns.FilterSaleLocationID = New GridColumn(TradingComparisonSilo.Fields.FILTERSALELOCATIONID, ColumnType.Hidden)
			Grid_Columns.IsAgency = New GridColumn(TradingComparisonSilo.Fields.ISAGENCY, ColumnType.CheckBox)
			Grid_Columns.IsAgencyOrVindies = New GridColumn(TradingComparisonSilo.Fields.ISAGENCYORVINDIES, ColumnType.CheckBox)
			Grid_Columns.IsBiodynamic = New GridColumn(TradingComparisonSilo.Fields.ISBIODYNAMIC, ColumnType.CheckBox)
			Grid_Columns.IsFineWine = New GridColumn(TradingComparisonSilo.Fields.ISFINEWINE, ColumnType.CheckBox)
			Grid_Columns.IsNotAgencyAndNotVindies = New GridColumn(TradingComparisonSilo.Fields.ISNOTAGENCYANDNOTVINDIES, ColumnType.CheckBox)
			Grid_Columns.IsOrganic = New GridColumn(TradingComparisonSilo.Fields.ISORGANIC, ColumnType.CheckBox)
			Grid_Columns.IsSparkling = New GridColumn(TradingComparisonSilo.Fields.ISSPARKLING, ColumnType.CheckBox)
			Grid_Columns.IsVegan = New GridColumn(TradingComparisonSilo.Fields.ISVEGAN, ColumnType.CheckBox)
			Grid_Columns.IsVegetarian = New GridColumn(TradingComparisonSilo.Fields.ISVEGETARIAN, ColumnType.CheckBox)
			Grid_Columns.IsVindies = New GridColumn(TradingComparisonSilo.Fields.ISVINDIES, ColumnType.CheckBox)
			Grid_Columns.ProducerID = New GridColumn(TradingComparisonSilo.Fields.PRODUCERID, ColumnType.Hidden)
			Grid_Columns.ProductCategoryID = New GridColumn(TradingComparisonSilo.Fields.PRODUCTCATEGORYID, ColumnType.Hidden)
			Grid_Columns.ProductID = New GridColumn(TradingComparisonSilo.Fields.PRODUCTID, ColumnType.Hidden)
			Grid_Columns.ProductSubCategoryID = New GridColumn(TradingComparisonSilo.Fields.PRODUCTSUBCATEGORYID, ColumnType.Hidden)
			Grid_Columns.ProductTagID = New GridColumn(TradingComparisonSilo.Fields.PRODUCTTAGID, ColumnType.Hidden)
			Grid_Columns.ProductTypeID = New GridColumn(TradingComparisonSilo.Fields.PRODUCTTYPEID, ColumnType.Hidden)

			Grid_Columns.ProductFullName = New GridColumn(TradingComparisonSilo.Fields.PRODUCTFULLNAME, ColumnType.LabelColumn, "Product", , Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.EnabledIfPOSTDataExists, , , , , 165, , , "Sales")
			Grid_Columns.PostSeparator8675 = New GridColumn("PostSeparator8675", ColumnType.SeparatorColumn, , 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.EnabledIfPOSTDataExists)
			Grid_Columns.ClientTypeName = New GridColumn(TradingComparisonSilo.Fields.CLIENTTYPENAME, ColumnType.LabelColumn, "Client Type", , , PermissionType.EnabledIfPOSTDataExists, , , , , 15, , , "Sales")
			Grid_Columns.ClientName = New GridColumn(TradingComparisonSilo.Fields.CLIENTNAME, ColumnType.LabelColumn, "Buying Client", , , PermissionType.EnabledIfPOSTDataExists, , , , , 100, , , "Sales")
			Grid_Columns.SaleLocationName = New GridColumn(TradingComparisonSilo.Fields.SALELOCATIONNAME, ColumnType.LabelColumn, "Sale Depot", , , PermissionType.EnabledIfPOSTDataExists, , , , , 50, , , "Sales")
			Grid_Columns.StockTypeName = New GridColumn(TradingComparisonSilo.Fields.STOCKTYPENAME, ColumnType.LabelColumn, "Stock Type", , , PermissionType.EnabledIfPOSTDataExists, , , , , 20, , , "Sales")

			Grid_Columns.Date1TotalQty = New GridColumn(TradingComparisonSilo.Fields.DATE1TOTALQTY, ColumnType.Number, "Qty 1", 90, , PermissionType.EnabledIfPOSTDataExists, , , , , , , , "Sales", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
			Grid_Columns.Date2TotalQty = New GridColumn(TradingComparisonSilo.Fields.DATE2TOTALQTY, ColumnType.Number, "Qty 2", 90, , PermissionType.EnabledIfPOSTDataExists, , , , , , , , "Sales", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
			Grid_Columns.Date1TotalSales = New GridColumn(TradingComparisonSilo.Fields.DATE1TOTALSALES, ColumnType.Number, "Sales 1" & vbNewLine & "Exc VAT", 90, , PermissionType.EnabledIfPOSTDataExists, , , , , , , , "Sales", ColumnSummaryType.Sum, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
			Grid_Columns.Date2TotalSales = New GridColumn(TradingComparisonSilo.Fields.DATE2TOTALSALES, ColumnType.Number, "Sales 2" & vbNewLine & "Exc VAT", 90, , PermissionType.EnabledIfPOSTDataExists, , , , , , , , "Sales", ColumnSummaryType.Sum, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
			Grid_Columns.Date1TotalMargin = New GridColumn(TradingComparisonSilo.Fields.DATE1TOTALMARGIN, ColumnType.Number, "Margin 1", 90, , PermissionType.EnabledIfPOSTDataExists, , , , , , , , "Sales", ColumnSummaryType.Sum, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
			Grid_Columns.Date2TotalMargin = New GridColumn(TradingComparisonSilo.Fields.DATE2TOTALMARGIN, ColumnType.Number, "Margin 2", 90, , PermissionType.EnabledIfPOSTDataExists, , , , , , , , "Sales", ColumnSummaryType.Sum, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")

			Grid = New Grid(
				"Grid",
				GetType(Grid_Columns),
				TradingComparisonSilo.Fields.PRODUCTID,
				PermissionType.Illegal,
				False,
				False,
				False,
				False,
				False,
				False,
				"Sales",
				False,
				Nothing,
				Nothing,
				Nothing,
				False,
				False
			)

#End Region

			Tabs = New TabStrip(New List(Of Tab)(New Tab() {MainTab}), "Main")
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

	End Class

End Namespace
