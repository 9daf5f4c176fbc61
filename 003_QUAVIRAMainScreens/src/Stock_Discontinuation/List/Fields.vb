' Builds every control and grid column for a stock discontinuation list screen in a single
' constructor pass, and exposes them as public properties for other code to lay out and wire up.
' Nothing in it handles events or loads data. The constructor creates, in order: header labels,
' filter panel buttons, filter inputs with their caption labels, a tab with Save and Cancel
' buttons, and finally a grid and its tab strip. Grid columns live as shared properties of the
' nested Grid_Columns structure, and the grid receives that structure by type, so each one is
' assigned before the Grid is constructed. The configuration passed in is kept only so it can be
' handed to the tab strip's key handling at the very end.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.ButtonContainers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Stock_Discontinuation.List
''' <summary>
''' Controls are per-instance properties, but grid columns are Shared members of Grid_Columns. Every
''' Fields instance therefore writes to the same column set, and constructing a second Fields
''' replaces the column objects that anything reading Grid_Columns from an earlier instance would
''' see.
''' </summary>
Public Class Fields
  Implements IFields

#Region "Construtor"

  ''' <summary>
  ''' Set first in the constructor and read once, when the tab strip installs its custom key
  ''' handlers at the end of construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Assigns every property of the class except SupplierID, which stays Nothing, and AppScreenID,
  ''' which gets its value from its own initializer. Order matters in two places: GridTab must exist
  ''' before the TabStrip is built from it, and each Grid_Columns member must be set before the Grid
  ''' is created with GetType(Grid_Columns).
  ''' </summary>
  Sub New(configuration As Configuration)
    _cfg = configuration


    ' Fonts come from StyleHelper.GetFont with a size and two Boolean flags. The title and both
    ' filter captions use size 14 with both flags False, while the validation label further down
    ' is the only one passing True as the second flag.
    HeaderPanelTitleLabel = New Label With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "Discontinue Stock"}

    ' Unlike the title, no caption is assigned to the subtitle anywhere in this constructor.
    HeaderPanelSubTitleLabel = New Label With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow}

    ' The caption is composed once, at construction, from WFSV.CurrentUser: display name, a spaced
    ' hyphen, then role, so display name X with role Y reads "X - Y". A later change of current
    ' user is not picked up unless the caption is reassigned. The text is aligned to the top right
    ' of the label.
    HeaderPanelUserInfoLabel = New Label With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = StyleHelper.GetFont(8.25, False, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight}

    ' Two labels both read Filters: this one is horizontal, and the collapsed one is given
    ' vertical text orientation. The << and >> buttons below are built as the matching collapse
    ' and expand pair.
    FilterPanelExpandedFilterLabel = New Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White}

    FilterPanelCollapsedFilterLabel = New Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .TextOrientation = Orientation.Vertical}

    ' All six buttons given a height use 29: the four filter panel buttons plus the grid's Cancel
    ' and Save. The filter inputs below use 23.
    FilterPanelCollapseButton = New Button With {
      .Caption = "<<",
      .Height = 29}

    FilterPanelExpandButton = New Button With {
      .Caption = ">>",
      .Height = 29}

    ' The ampersands in Filter, Clear, Cancel and Save precede four different letters (F, L, C and
    ' S), following the usual WinForms access-key marking.
    FilterPanelFilterButton = New Button With {
      .Caption = "&Filter",
      .Height = 29}

    FilterPanelClearButton = New Button With {
      .Caption = "C&lear",
      .Height = 29}

    ' Created with a smaller font whose second GetFont flag is True, and a custom yellow fore
    ' colour instead of the white used by the other filter panel labels.
    Filter_ValidationLabel = New Label With {
      .Caption = "",
      .Font = StyleHelper.GetFont(8, True, False),
      .ForeColor = Color.FromArgb(255, 247, 91)}

    ' Design permissions are applied after creation through ControlPermissions rather than inside
    ' the object initializers. Most filter controls and labels below follow the same pattern.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    'Tabs - Grid
    GridTab = New Tab With {
      .Name = "Grid",
      .Caption = "Discontinue Stock"}
    ' The tab and the Save button share the security group "Discontinue Stock". The same literal
    ' is passed in one argument position of each captioned data column and of the Grid. These are
    ' separate string literals, so renaming the group means editing each occurrence.
    GridTab.ControlPermissions.SecurityGroup = "Discontinue Stock"

    ' Cancel is the only one of the two grid buttons given an explicit Name. Both have
    ' DefaultTabStop turned off.
    GridCancelButton = New Button With {
      .Name = "CancelButton",
      .Caption = "&Cancel",
      .Height = 29,
      .DefaultTabStop = False}

    ' IsDataAction is set on Save but not on Cancel. Save is also the only button in the class
    ' placed in a security group.
    GridSaveButton = New Button With {
      .IsDataAction = True,
      .Caption = "&Save",
      .Height = 29,
      .DefaultTabStop = False}
    GridSaveButton.ControlPermissions.SecurityGroup = "Discontinue Stock"

    'FILTERS
    DBSearchTextFilterTextBox = New NonMaskedTextBox With {
      .Name = "DBSearchTextFilterTextBox",
      .IsFilter = True,
      .Height = 23}
    ' The search box is a plain NonMaskedTextBox and, unlike the check box and combo filters, has
    ' no same-named column among Grid_Columns.
    DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    DBSearchTextFilterTextBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Search:"}
    DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ' Each filter follows the same shape: an input whose Name repeats its property name and whose
    ' IsFilter is True, then a white caption label ending in a colon, both set to
    ' Hidden_not_Chameleon. No combo box is given items or a data source in this file.
    ProductTypeIDFilterComboBox = New ComboBox With {
      .Name = "ProductTypeIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ProductTypeIDFilterComboBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Product Type:"}
    ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ' The three product classification combos (type, category, sub category) match the hidden
    ' ProductTypeID, ProductCategoryID and ProductSubCategoryID columns by name.
    ProductCategoryIDFilterComboBox = New ComboBox With {
      .Name = "ProductCategoryIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ProductCategoryIDFilterComboBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Product Category:"}
    ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ProductSubCategoryIDFilterComboBox = New ComboBox With {
      .Name = "ProductSubCategoryIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ProductSubCategoryIDFilterComboBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Product Sub Category:"}
    ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ' The seven check box filters are built identically. Six of them (Organic, Biodynamic, Fine
    ' Wine, Sparkling, Vegetarian, Vegan) match a same-named CheckBox column among the hidden data
    ' columns. IsWWBottlingFilterCheckBox has no same-named column in Grid_Columns.
    IsOrganicFilterCheckBox = New CheckBox With {
      .Name = "IsOrganicFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsOrganicFilterCheckBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Organic?:"}
    IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsBiodynamicFilterCheckBox = New CheckBox With {
      .Name = "IsBiodynamicFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsBiodynamicFilterCheckBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Biodynamic?:"}
    IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsWWBottlingFilterCheckBox = New CheckBox With {
      .Name = "IsWWBottlingFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsWWBottlingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsWWBottlingFilterCheckBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "QUAVIRA Bottling Only?:"}
    IsWWBottlingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsFineWineFilterCheckBox = New CheckBox With {
      .Name = "IsFineWineFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsFineWineFilterCheckBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Fine Wine?:"}
    IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsSparklingFilterCheckBox = New CheckBox With {
      .Name = "IsSparklingFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsSparklingFilterCheckBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Sparkling?:"}
    IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsVegetarianFilterCheckBox = New CheckBox With {
      .Name = "IsVegetarianFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsVegetarianFilterCheckBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Vegetarian?:"}
    IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsVeganFilterCheckBox = New CheckBox With {
      .Name = "IsVeganFilterCheckBox",
      .IsFilter = True,
      .Height = 23}
    IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    IsVeganFilterCheckBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Vegan?:"}
    IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ' ProducerIDFilterComboBox matches the hidden ProducerID column, while the visible
    ' ProducerName column shows the text for the same producer.
    ProducerIDFilterComboBox = New ComboBox With {
      .Name = "ProducerIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ProducerIDFilterComboBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Producer:"}
    ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ' The region filter is named after FilterRegionID, which matches the hidden FilterRegionID
    ' column rather than RegionID. Both ID columns are defined below.
    FilterRegionIDFilterComboBox = New ComboBox With {
      .Name = "FilterRegionIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    FilterRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    FilterRegionIDFilterComboBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Region:"}
    FilterRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ' Unlike the other filters, the supplier filter is a NonMaskedTextBox paired with a ">>"
    ' button and the separate nullable SupplierID property, which this file never assigns. Inside
    ' this class an unqualified SupplierID means that property; the grid column must be written as
    ' Grid_Columns.SupplierID.
    SupplierIDFilterSelector = New NonMaskedTextBox With {
      .Name = "SupplierIDFilterSelector",
      .IsFilter = True,
      .Height = 23}
    ' The selector and its label use Visible___Disabled where the other filters use
    ' Hidden_not_Chameleon. The button below receives no design permission at all.
    SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Visible___Disabled

    SupplierIDFilterSelector_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Supplier:"}
    SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible___Disabled

    ' Has neither a Name nor a Height, unlike every filter input in this section.
    SupplierIDFilterSelector_Button = New Button With {
      .Caption = ">>"}

    ' The variety and colour combos match the hidden ProductVarietyID and ColourID columns by
    ' name, and ColourID also has a visible ColourName partner.
    ProductVarietyIDFilterComboBox = New ComboBox With {
      .Name = "ProductVarietyIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    ProductVarietyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ProductVarietyIDFilterComboBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Variety:"}
    ProductVarietyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ColourIDFilterComboBox = New ComboBox With {
      .Name = "ColourIDFilterComboBox",
      .IsFilter = True,
      .Height = 23}
    ColourIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ColourIDFilterComboBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Colour:"}
    ColourIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    ' The bounds are Decimal literals (D suffix). Both -2,000,000,000 and 2,000,000,000 lie inside
    ' Integer's range of -2,147,483,648 to 2,147,483,647, so a value at either limit still fits
    ' the Of Integer type argument. Used as a .NET format string, "d0" prints whole numbers
    ' without group separators, so 1999 stays 1999 rather than 1,999.
    VintageFilterTextBox = New MaskedNumericTextBox(Of Integer) With {
      .Name = "VintageFilterTextBox",
      .FormatString = "d0",
      .MinValue = -2000000000D,
      .MaxValue = 2000000000D,
      .IsFilter = True,
      .Height = 23}
    ' The last filter set to Hidden_not_Chameleon. With its label, it closes the filter section
    ' before the grid columns begin.
    VintageFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    VintageFilterTextBox_Label = New Label With {
      .ForeColor = Color.White,
      .Caption = "Vintage:"}
    VintageFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden_not_Chameleon

    'Mandatory Columns
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Like COLUMN_ISVALID above, each of the six bookkeeping columns is keyed by a string literal
    ' equal to its property name rather than by a Movement_DiscontinuationStock field constant.
    ' Each is a TextBox column with PermissionType.Hidden, no caption and ColumnSummaryType.None.
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' COLUMN_ERRORBUTTON is the only bookkeeping column with a value in the fourth position (21)
    ' and a pin (Left). It is still Hidden like the other five.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Completes the six bookkeeping columns; the Structure declares them in the same order they
    ' are assigned here.
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    'Data Columns
    Grid_Columns.ColourID = New GridColumn(Movement_DiscontinuationStock.Fields.COLOURID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Every uncaptioned data column, from ColourID above to VATTypeID, takes its name from
    ' Movement_DiscontinuationStock.Fields and is Hidden and unpinned. Column type follows the
    ' data: Numeric for IDs and measurements, CheckBox for the Is flags, TextBox for ProductCode.
    Grid_Columns.FilterRegionID = New GridColumn(Movement_DiscontinuationStock.Fields.FILTERREGIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsBiodynamic = New GridColumn(Movement_DiscontinuationStock.Fields.ISBIODYNAMIC, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsFineWine = New GridColumn(Movement_DiscontinuationStock.Fields.ISFINEWINE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsOrganic = New GridColumn(Movement_DiscontinuationStock.Fields.ISORGANIC, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsSparkling = New GridColumn(Movement_DiscontinuationStock.Fields.ISSPARKLING, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVegan = New GridColumn(Movement_DiscontinuationStock.Fields.ISVEGAN, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVegetarian = New GridColumn(Movement_DiscontinuationStock.Fields.ISVEGETARIAN, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProducerID = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductCategoryID = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTCATEGORYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductCode = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTCODE, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Built on PRODUCTID, the same field constant later passed to the Grid constructor as its
    ' third argument.
    Grid_Columns.ProductID = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' ProductStrength, ProductVolume and ProductWeight are Numeric like the ID columns but have no
    ' matching filter control.
    Grid_Columns.ProductStrength = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTSTRENGTH, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductSubCategoryID = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTSUBCATEGORYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductTypeID = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductVarietyID = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTVARIETYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductVolume = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTVOLUME, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductWeight = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTWEIGHT, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.RegionID = New GridColumn(Movement_DiscontinuationStock.Fields.REGIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.SupplierID = New GridColumn(Movement_DiscontinuationStock.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Last of the hidden data columns; everything after this carries a caption and is
    ' Visible___Disabled, apart from the separators' missing captions and IsActive's permission.
    Grid_Columns.VATTypeID = New GridColumn(Movement_DiscontinuationStock.Fields.VATTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The captioned columns start here. ProducerName, ProductNoText and ProductName are pinned
    ' Left, in that order, ahead of PostSeparator18875. Text columns set the number after the four
    ' False flags (50, 5 and 100 here; 50, 15 and 25 further on) and leave the fourth argument
    ' Nothing. The numeric and check box columns do the reverse, putting 60 in the fourth
    ' position.
    Grid_Columns.ProducerName = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCERNAME, ColumnType.TextBox, "Producer", Nothing, PinnedColumnPosition.Left, PermissionType.Visible___Disabled,
      False, False, False, False, 50, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' ProductNoText takes the smallest value, 5, in the position after the four False flags.
    Grid_Columns.ProductNoText = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTNOTEXT, ColumnType.TextBox, "Product No", Nothing, PinnedColumnPosition.Left, PermissionType.Visible___Disabled,
      False, False, False, False, 5, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.ProductName = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTNAME, ColumnType.TextBox, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.Visible___Disabled,
      False, False, False, False, 100, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Separator columns take a literal name, ColumnType.Separator and 5 in the fourth position,
    ' with no caption and no argument in the position where data columns pass "Discontinue Stock".
    Grid_Columns.PostSeparator18875 = New GridColumn("PostSeparator18875", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Visible___Disabled,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The first unpinned column. It is right-aligned and passes two format strings in the trailing
    ' positions, the second being "d0", the same format VintageFilterTextBox uses.
    Grid_Columns.Vintage = New GridColumn(Movement_DiscontinuationStock.Fields.VINTAGE, ColumnType.Numeric, "Vintage", 60, PinnedColumnPosition.None, PermissionType.Visible___Disabled,
      False, False, False, False, Nothing, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)

    ' RegionName is the text column alongside the hidden RegionID, while the region filter is tied
    ' by name to FilterRegionID instead.
    Grid_Columns.RegionName = New GridColumn(Movement_DiscontinuationStock.Fields.REGIONNAME, ColumnType.TextBox, "Region", Nothing, PinnedColumnPosition.None, PermissionType.Visible___Disabled,
      False, False, False, False, 50, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.ColourName = New GridColumn(Movement_DiscontinuationStock.Fields.COLOURNAME, ColumnType.TextBox, "Colour", Nothing, PinnedColumnPosition.None, PermissionType.Visible___Disabled,
      False, False, False, False, 15, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' ProductTypeName, ProductCategoryName and ProductSubCategoryName all pass 25 after the four
    ' flags; only the sub category caption is shortened, to "Product Sub Cat".
    Grid_Columns.ProductTypeName = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTTYPENAME, ColumnType.TextBox, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.Visible___Disabled,
      False, False, False, False, 25, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.ProductCategoryName = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTCATEGORYNAME, ColumnType.TextBox, "Product Category", Nothing, PinnedColumnPosition.None, PermissionType.Visible___Disabled,
      False, False, False, False, 25, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.ProductSubCategoryName = New GridColumn(Movement_DiscontinuationStock.Fields.PRODUCTSUBCATEGORYNAME, ColumnType.TextBox, "Product Sub Cat", Nothing, PinnedColumnPosition.None, PermissionType.Visible___Disabled,
      False, False, False, False, 25, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' vbCrLf splits the header into two lines, "Days Since" over "Last Sale". Both format strings
    ' are "n0", which in .NET formatting gives whole numbers with the culture's group separator,
    ' for example 1234 as 1,234 under en-US. This column has no matching filter control.
    Grid_Columns.DaysSinceLastSale = New GridColumn(Movement_DiscontinuationStock.Fields.DAYSSINCELASTSALE, ColumnType.Numeric, "Days Since" & vbCrLf & "Last Sale", 60, PinnedColumnPosition.None, PermissionType.Visible___Disabled,
      False, False, False, False, Nothing, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

    ' PreSeparator18852 and IsActive are pinned Right, so they stay at the right edge while the
    ' unpinned columns from Vintage to DaysSinceLastSale scroll between the two pinned groups.
    Grid_Columns.PreSeparator18852 = New GridColumn("PreSeparator18852", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Visible___Disabled,
      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' IsActive is the only captioned data column using Hidden_not_Chameleon instead of
    ' Visible___Disabled, and the only one aligned MiddleCenter.
    Grid_Columns.IsActive = New GridColumn(Movement_DiscontinuationStock.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.Right, PermissionType.Hidden_not_Chameleon,
      False, False, False, False, Nothing, Nothing, Nothing, "Discontinue Stock", ColumnSummaryType.None, Nothing, False, Nothing,
      ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Created after every Grid_Columns property is assigned, since it receives the structure as a
    ' type rather than as column instances. Any reading of those shared properties through the
    ' type therefore finds them set. The third argument names the same PRODUCTID field the
    ' ProductID column is built on.
    Grid = New Grid("Grid",
      GetType(Grid_Columns),
      Movement_DiscontinuationStock.Fields.PRODUCTID,
      PermissionType.Hidden_not_Chameleon,
      False,
      False,
      False,
      False,
      True,
      False,
      "Discontinue Stock",
      False,
      Nothing,
      Nothing,
      Nothing,
      False,
      False)

    ' The list holds only GridTab, and the second argument "Grid" is the same string as
    ' GridTab.Name. Renaming the tab needs this literal changed too if the two are to keep
    ' matching.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    ' The only place the stored configuration is used. It runs after the TabStrip exists, so it
    ' has to stay after the assignment above.
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub

#End Region

#Region "Screen Level"

  ''' <summary>
  ''' VB runs this initializer when the instance is created, before the constructor body, so
  ''' AppScreenID already holds its value while the constructor runs. Because it is Integer?, it can
  ''' later be set to Nothing.
  ''' </summary>
  Public Property AppScreenID As Integer? = 649

#End Region

#Region "Header"

  ''' <summary>
  ''' Only these three header labels carry Implements IFields clauses; every other property in the
  ''' class is a plain public property.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel"

  ''' <summary>
  ''' Each of these is assigned once in the constructor, but the setters are public. A control
  ''' swapped in later would not carry the ControlPermissions the constructor applied to the
  ''' original.
  ''' </summary>
  Public Property FilterPanelClearButton As Button
  Public Property FilterPanelFilterButton As Button
  Public Property FilterPanelExpandedFilterLabel As Label
  Public Property FilterPanelCollapsedFilterLabel As Label
  Public Property FilterPanelCollapseButton As Button
  Public Property FilterPanelExpandButton As Button
  Public Property Filter_ValidationLabel As Label

#End Region

#Region "Tabs"

  ''' <summary>
  ''' Tabs is built from the GridTab instance, so assigning a new GridTab after construction leaves
  ''' Tabs still holding the original tab.
  ''' </summary>
  Public Property Tabs As TabStrip
  Public Property GridTab As Tab
  ''' <summary>
  ''' Save and Cancel are created under the grid tab section of the constructor but are exposed as
  ''' standalone properties; nothing in this file adds them to GridTab.
  ''' </summary>
  Public Property GridSaveButton As Button
  Public Property GridCancelButton As Button

#End Region

#Region "Filters"

  ''' <summary>
  ''' Each filter input and its _Label partner are paired by name only; no code here links a label
  ''' to its input.
  ''' </summary>
  Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
  Public Property DBSearchTextFilterTextBox_Label As Label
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
  Public Property IsWWBottlingFilterCheckBox As CheckBox
  Public Property IsWWBottlingFilterCheckBox_Label As Label
  Public Property IsFineWineFilterCheckBox As CheckBox
  Public Property IsFineWineFilterCheckBox_Label As Label
  Public Property IsSparklingFilterCheckBox As CheckBox
  Public Property IsSparklingFilterCheckBox_Label As Label
  Public Property IsVegetarianFilterCheckBox As CheckBox
  Public Property IsVegetarianFilterCheckBox_Label As Label
  Public Property IsVeganFilterCheckBox As CheckBox
  Public Property IsVeganFilterCheckBox_Label As Label
  Public Property ProducerIDFilterComboBox As ComboBox
  Public Property ProducerIDFilterComboBox_Label As Label
  Public Property FilterRegionIDFilterComboBox As ComboBox
  Public Property FilterRegionIDFilterComboBox_Label As Label
  Public Property SupplierIDFilterSelector As NonMaskedTextBox
  ''' <summary>
  ''' Never assigned in this file, so it stays Nothing until other code sets it. It is distinct from
  ''' the Grid_Columns.SupplierID column.
  ''' </summary>
  Public Property SupplierID As Integer?
  Public Property SupplierIDFilterSelector_Button As Button
  Public Property SupplierIDFilterSelector_Label As Label
  Public Property ProductVarietyIDFilterComboBox As ComboBox
  Public Property ProductVarietyIDFilterComboBox_Label As Label
  Public Property ColourIDFilterComboBox As ComboBox
  Public Property ColourIDFilterComboBox_Label As Label
  ''' <summary>
  ''' The Of Integer type argument matches the bounds and "d0" format set in the constructor.
  ''' </summary>
  Public Property VintageFilterTextBox As MaskedNumericTextBox(Of Integer)
  Public Property VintageFilterTextBox_Label As Label

#End Region

#Region "Grid"

  ''' <summary>
  ''' A Friend structure used only as a holder of Shared GridColumn properties, with no instance
  ''' members. The Grid is handed GetType(Grid_Columns) rather than a column list, so a new column
  ''' is declared here and assigned in the constructor before the Grid is built.
  ''' </summary>
  Friend Structure Grid_Columns


#Region "Mandatory Columns"

    ''' <summary>
    ''' Assigned in the constructor with string-literal names identical to these property names.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

#End Region

#Region "Data Columns"

    ''' <summary>
    ''' Declared in alphabetical order, matching the order of assignment in the constructor. The
    ''' captioned columns after VATTypeID are listed instead in constructor order: left-pinned
    ''' first, then unpinned, then right-pinned.
    ''' </summary>
    Public Shared Property ColourID As GridColumn
    Public Shared Property FilterRegionID As GridColumn
    Public Shared Property IsBiodynamic As GridColumn
    Public Shared Property IsFineWine As GridColumn
    Public Shared Property IsOrganic As GridColumn
    Public Shared Property IsSparkling As GridColumn
    Public Shared Property IsVegan As GridColumn
    Public Shared Property IsVegetarian As GridColumn
    Public Shared Property ProducerID As GridColumn
    Public Shared Property ProductCategoryID As GridColumn
    Public Shared Property ProductCode As GridColumn
    Public Shared Property ProductID As GridColumn
    Public Shared Property ProductStrength As GridColumn
    Public Shared Property ProductSubCategoryID As GridColumn
    Public Shared Property ProductTypeID As GridColumn
    Public Shared Property ProductVarietyID As GridColumn
    Public Shared Property ProductVolume As GridColumn
    Public Shared Property ProductWeight As GridColumn
    Public Shared Property RegionID As GridColumn
    Public Shared Property SupplierID As GridColumn
    Public Shared Property VATTypeID As GridColumn

    ''' <summary>
    ''' The first of the three left-pinned captioned columns.
    ''' </summary>
    Public Shared Property ProducerName As GridColumn

    Public Shared Property ProductNoText As GridColumn

    Public Shared Property ProductName As GridColumn

    ''' <summary>
    ''' Separates the left-pinned group from the unpinned columns that follow.
    ''' </summary>
    Public Shared Property PostSeparator18875 As GridColumn

    ''' <summary>
    ''' First of the unpinned captioned columns, which run through DaysSinceLastSale.
    ''' </summary>
    Public Shared Property Vintage As GridColumn

    Public Shared Property RegionName As GridColumn

    Public Shared Property ColourName As GridColumn

    Public Shared Property ProductTypeName As GridColumn

    Public Shared Property ProductCategoryName As GridColumn

    Public Shared Property ProductSubCategoryName As GridColumn

    ''' <summary>
    ''' Last unpinned column, with a two-line header.
    ''' </summary>
    Public Shared Property DaysSinceLastSale As GridColumn

    ''' <summary>
    ''' Separates the unpinned columns from the right-pinned IsActive.
    ''' </summary>
    Public Shared Property PreSeparator18852 As GridColumn

    ''' <summary>
    ''' The last column, pinned Right and the only captioned column with Hidden_not_Chameleon.
    ''' </summary>
    Public Shared Property IsActive As GridColumn

#End Region

  End Structure
  ''' <summary>
  ''' Assigned near the end of the constructor, just before Tabs. Because it takes the Grid_Columns
  ''' type, the columns it can see are whichever shared objects that structure holds when they are
  ''' read.
  ''' </summary>
  Public Property Grid As Grid

#End Region

End Class
End Namespace
