' Builds every control used by the product price list screen and exposes each one through a public
' property: header labels, a filter panel with collapse and expand buttons and its filter inputs,
' one grid tab with its action buttons, and the grid's column set. All of it is created in the
' constructor in a fixed order. Plain controls come first, then the column definitions are written
' into the shared properties of the nested Grid_Columns class, then the Grid is built and handed
' that class's type, and last the TabStrip wraps the existing GridTab. The stored configuration is
' used only to give the tab strip its custom key handling.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ProductPrice.List
''' <summary>
''' Each property is filled once by the constructor. The setters are public, so a caller can swap in
''' a different control later, but any code that already holds a reference to the old control keeps
''' using the old instance.
''' </summary>
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Read only once, when the constructor passes it to Tabs.UseCustomKeyHandlers; no other member
  ''' of this class reads it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' The order of steps matters in three places. _cfg is assigned before it is passed to the tab
  ''' strip. GridTab exists before the list given to TabStrip is built from it. All Grid_Columns
  ''' properties are set before Grid is constructed with that type. If GridTab or _cfg were assigned
  ''' after their use, the call would receive Nothing.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

#Region "Header Panel Fields"
    ' The title caption is fixed text. The subtitle label created next gets a font and colour but
    ' no caption, so it shows nothing until other code sets one.
    HeaderPanelTitleLabel = New Label() With
      {
        .Font = StyleHelper.GetFont(14.0F, False, False),
        .ForeColor = Color.White,
        .Caption = "Product Prices"
      }

    HeaderPanelSubTitleLabel = New Label() With
      {
        .Font = StyleHelper.GetFont(12.0F, False, False),
        .ForeColor = Color.Yellow
      }

    ' The caption is computed once, here, as display name, then " - ", then role; a user with name
    ' N and role R shows "N - R". A later change to the current user does not update it unless the
    ' label is rebuilt. AutoSize is off, so the text is drawn top-right inside whatever size the
    ' layout gives the label.
    HeaderPanelUserInfoLabel = New Label() With
      {
        .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25F, False, False),
        .ForeColor = Color.White,
        .TextAlignment = ContentAlignment.TopRight
      }

#End Region

#Region "Filter Panel Fields"
    ' The expanded and collapsed labels share caption, font and colour, and only the collapsed one
    ' sets vertical text orientation. A caption change must be made in both places or the two
    ' states will disagree.
    FilterPanelExpandedFilterLabel = New Label() With
      {
          .Caption = "Filters",
          .Font = StyleHelper.GetFont(14.0F, False, False),
          .ForeColor = Color.White
      }

    FilterPanelCollapsedFilterLabel = New Label() With
      {
          .Caption = "Filters",
          .Font = StyleHelper.GetFont(14.0F, False, False),
          .ForeColor = Color.White,
          .TextOrientation = Orientation.Vertical
      }

    FilterPanelCollapseButton = New Button With {
        .Caption = "<<",
        .Height = 29
      }

    FilterPanelExpandButton = New Button With {
        .Caption = ">>",
        .Height = 29
      }

    ' The ampersand marks the access-key letter, as in WinForms. Across the six buttons in this
    ' file that have one, the letters are F, L, C, S, E and O, all distinct. A new button should
    ' pick an unused letter so one key press does not match two buttons.
    FilterPanelFilterButton = New Button With {
        .Caption = "&Filter",
        .Height = 29
      }

    FilterPanelClearButton = New Button With {
        .Caption = "C&lear",
        .Height = 29
      }

    ' Starts with an empty caption, so it takes up its place but shows no message until code
    ' writes one into Caption.
    Filter_ValidationLabel = New Label() With
      {
          .Caption = "",
          .Font = StyleHelper.GetFont(8.0F, True, False),
          .ForeColor = Color.FromArgb(255, 247, 91)
      }

    ' Of the panel's own controls, only these three labels get an explicit design permission. The
    ' four panel buttons keep whatever default the Button class gives them.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
#End Region

#Region "GridTab"
    ' The Name "Grid" is the same string passed to the TabStrip at the end of the constructor; if
    ' one is renamed, the other must be renamed to match.
    GridTab = New Tab() With {
        .Name = "Grid",
        .Caption = "Product Prices"
      }
    ' "Product Prices" is repeated as the security group for this tab, the Save, Export and Import
    ' buttons, most visible grid columns and the Grid itself. Renaming the group in one place
    ' leaves the others out of step.
    GridTab.ControlPermissions.SecurityGroup = "Product Prices"
#End Region

#Region "Grid Buttons"
    ' Cancel is the only grid button with neither IsDataAction nor a SecurityGroup. Like Save, it
    ' has DefaultTabStop turned off.
    GridCancelButton = New Button() With {
        .Name = "CancelButton",
        .Caption = "&Cancel",
        .Height = 29,
        .DefaultTabStop = False
      }

    ' Save, Export and Import all set IsDataAction to True. Save is the only one of them created
    ' without a Name.
    GridSaveButton = New Button() With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False
      }
    GridSaveButton.ControlPermissions.SecurityGroup = "Product Prices"

    ' The Name drops the "Button" suffix used by the property, so code that looks the button up by
    ' name must use "EditExportPrices".
    EditExportPricesButton = New Button() With {
      .Caption = "&Export Prices",
      .Name = "EditExportPrices",
      .Height = 29,
      .IsDataAction = True
    }
    EditExportPricesButton.ControlPermissions.SecurityGroup = "Product Prices"

    ' The caption ends in ">>", like the two filter selector buttons. The Name again drops the
    ' property's "Button" suffix.
    ViewProductPriceImportButton = New Button() With {
      .Caption = "Imp&ort Prices >>",
      .Name = "ViewProductPriceImport",
      .Height = 29,
      .IsDataAction = True
    }
    ViewProductPriceImportButton.ControlPermissions.SecurityGroup = "Product Prices"

#End Region

#Region "Screen Fields"

#Region "Filter Panel Fields"

#Region "Simple Filters"

    ' Free-text search is the only filter input that has no grid column of the same name among the
    ' hidden columns defined further down.
    DBSearchTextFilterTextBox = New NonMaskedTextBox() With {
          .Name = "DBSearchTextFilterTextBox",
          .IsFilter = True,
          .Height = 23
      }
    ' Each filter input and its caption label is given the design permission ReadWrite right after
    ' it is created. The exceptions are the supplier and product selectors, which get ReadOnly.
    DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    DBSearchTextFilterTextBox_Label = New Label() With {
          .ForeColor = Color.White,
          .Caption = "Search:"
      }
    DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ' No items or data source are set on any filter combo box in this class. Each combo is created
    ' with only a name, the IsFilter flag and the shared height of 23.
    ClientTypeIDFilterComboBox = New ComboBox() With {
        .Name = "ClientTypeIDFilterComboBox",
        .IsFilter = True,
        .Height = 23
    }
    ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ClientTypeIDFilterComboBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Client Type:"
    }
    ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    StockTypeIDFilterComboBox = New ComboBox() With {
        .Name = "StockTypeIDFilterComboBox",
        .IsFilter = True,
        .Height = 23
    }
    StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    StockTypeIDFilterComboBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Stock Type:"
    }
    StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProductTypeIDFilterComboBox = New ComboBox() With {
        .Name = "ProductTypeIDFilterComboBox",
        .IsFilter = True,
        .Height = 23
    }
    ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProductTypeIDFilterComboBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Product Type:"
    }
    ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProductCategoryIDFilterComboBox = New ComboBox() With {
        .Name = "ProductCategoryIDFilterComboBox",
        .IsFilter = True,
        .Height = 23
    }
    ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProductCategoryIDFilterComboBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Product Category:"
    }
    ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProductSubCategoryIDFilterComboBox = New ComboBox() With {
        .Name = "ProductSubCategoryIDFilterComboBox",
        .IsFilter = True,
        .Height = 23
    }
    ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProductSubCategoryIDFilterComboBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Product Sub Category:"
    }
    ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ' Each filter check box is created with only name, IsFilter and height; no initial checked
    ' state is set, so it starts at the CheckBox class default.
    IsOrganicFilterCheckBox = New CheckBox() With {
        .Name = "IsOrganicFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsOrganicFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Organic?:"
    }
    IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsBiodynamicFilterCheckBox = New CheckBox() With {
        .Name = "IsBiodynamicFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsBiodynamicFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Biodynamic?:"
    }
    IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsFineWineFilterCheckBox = New CheckBox() With {
        .Name = "IsFineWineFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsFineWineFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Fine Wine?:"
    }
    IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsSparklingFilterCheckBox = New CheckBox() With {
        .Name = "IsSparklingFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsSparklingFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Sparkling?:"
    }
    IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsVegetarianFilterCheckBox = New CheckBox() With {
        .Name = "IsVegetarianFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsVegetarianFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Vegetarian?:"
    }
    IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsVeganFilterCheckBox = New CheckBox() With {
        .Name = "IsVeganFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsVeganFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Vegan?:"
    }
    IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProducerIDFilterComboBox = New ComboBox() With {
        .Name = "ProducerIDFilterComboBox",
        .IsFilter = True,
        .Height = 23
    }
    ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ProducerIDFilterComboBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Producer:"
    }
    ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ' Unlike the other filters, this text box is paired with a ">>" button and a separate nullable
    ' FilterSupplierID property. The box and its label are set ReadOnly, while the button gets no
    ' Name, height or permission.
    FilterSupplierIDFilterSelector = New NonMaskedTextBox() With {
        .Name = "FilterSupplierIDFilterSelector",
        .IsFilter = True,
        .Height = 23
    }
    FilterSupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    FilterSupplierIDFilterSelector_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Supplier:"
    }
    FilterSupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ' This is the only button in the constructor, besides the product selector's, that gets no
    ' Height of 29. It also carries no Name or permission settings.
    FilterSupplierIDFilterSelector_Button = New Button() With {
      .Caption = ">>"
    }

    IsAgencyFilterCheckBox = New CheckBox() With {
        .Name = "IsAgencyFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsAgencyFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Agency?:"
    }
    IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsVindiesFilterCheckBox = New CheckBox() With {
        .Name = "IsVindiesFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsVindiesFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Vindies?:"
    }
    IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ' The four Agency and Vindies check boxes are separate controls. Nothing here makes them
    ' exclusive or links their values to one another.
    IsAgencyOrVindiesFilterCheckBox = New CheckBox() With {
        .Name = "IsAgencyOrVindiesFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsAgencyOrVindiesFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Agency Or Vindies?:"
    }
    IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    IsNotAgencyAndNotVindiesFilterCheckBox = New CheckBox() With {
        .Name = "IsNotAgencyAndNotVindiesFilterCheckBox",
        .IsFilter = True,
        .Height = 23
    }
    IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ' The caption "Not Agency Or Vindies?", read as not (agency or vindies), means the same as the
    ' control name's "not agency and not vindies".
    IsNotAgencyAndNotVindiesFilterCheckBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Not Agency Or Vindies?:"
    }
    IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ' Built exactly like the supplier selector: a ReadOnly text box and label, an unnamed ">>"
    ' button, and a nullable ProductID property declared further down.
    ProductIDFilterSelector = New NonMaskedTextBox() With {
        .Name = "ProductIDFilterSelector",
        .IsFilter = True,
        .Height = 23
    }
    ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ProductIDFilterSelector_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Product:"
    }
    ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

    ProductIDFilterSelector_Button = New Button() With {
      .Caption = ">>"
    }

    ' "p2" is a standard .NET percent format, which multiplies by 100 and keeps two decimals, so a
    ' stored 0.125 displays as 12.50 %. The allowed range runs from minus to plus one hundred
    ' billion.
    MinProductStrengthFilterTextBox = New MaskedNumericTextBox(Of Decimal)() With {
      .Name = "MinProductStrengthFilterTextBox",
      .FormatString = "p2",
      .MinValue = -100000000000D,
      .MaxValue = 100000000000D,
      .IsFilter = True,
      .Height = 23
    }
    MinProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    MinProductStrengthFilterTextBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Min Strength (%):"
    }
    MinProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    ' Has the same format and range as the minimum box. Nothing here checks that the minimum is
    ' not greater than the maximum.
    MaxProductStrengthFilterTextBox = New MaskedNumericTextBox(Of Decimal)() With {
      .Name = "MaxProductStrengthFilterTextBox",
      .FormatString = "p2",
      .MinValue = -100000000000D,
      .MaxValue = 100000000000D,
      .IsFilter = True,
      .Height = 23
    }
    MaxProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    MaxProductStrengthFilterTextBox_Label = New Label() With {
        .ForeColor = Color.White,
        .Caption = "Max Strength (%):"
    }
    MaxProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
#End Region

#End Region

#Region "GridTab Fields"

#Region "Grid Columns"
    ' Six status columns use literal names rather than field constants from
    ' Silos.ProductPrice_List.Fields. All six are Text columns with Hidden permission.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The error button column, though Hidden, is the only status column given a number (21) in the
    ' fourth slot and pinned to the left.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The hidden columns from here to ProductTypeID use field constants. Together with the visible
    ' ClientTypeID, StockTypeID and ProductID columns, every filter control except the search box
    ' has a grid column of the same name.
    Grid_Columns.FilterSupplierID = New GridColumn(Silos.ProductPrice_List.Fields.FILTERSUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' IsActive and ProductPriceID are the two hidden data columns with no matching filter control.
    Grid_Columns.IsActive = New GridColumn(Silos.ProductPrice_List.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsAgency = New GridColumn(Silos.ProductPrice_List.Fields.ISAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsAgencyOrVindies = New GridColumn(Silos.ProductPrice_List.Fields.ISAGENCYORVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsBiodynamic = New GridColumn(Silos.ProductPrice_List.Fields.ISBIODYNAMIC, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsFineWine = New GridColumn(Silos.ProductPrice_List.Fields.ISFINEWINE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsNotAgencyAndNotVindies = New GridColumn(Silos.ProductPrice_List.Fields.ISNOTAGENCYANDNOTVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsOrganic = New GridColumn(Silos.ProductPrice_List.Fields.ISORGANIC, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsSparkling = New GridColumn(Silos.ProductPrice_List.Fields.ISSPARKLING, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVegan = New GridColumn(Silos.ProductPrice_List.Fields.ISVEGAN, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVegetarian = New GridColumn(Silos.ProductPrice_List.Fields.ISVEGETARIAN, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVindies = New GridColumn(Silos.ProductPrice_List.Fields.ISVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.MaxProductStrength = New GridColumn(Silos.ProductPrice_List.Fields.MAXPRODUCTSTRENGTH, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.MinProductStrength = New GridColumn(Silos.ProductPrice_List.Fields.MINPRODUCTSTRENGTH, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProducerID = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductCategoryID = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCTCATEGORYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The same ProductPriceID field constant is passed to the Grid constructor below.
    Grid_Columns.ProductPriceID = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCTPRICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductSubCategoryID = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCTSUBCATEGORYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductTypeID = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This is the first visible column. Pinned left with ReadWrite permission, its final named
    ' arguments pair an ID field with a name field from the ClientType lookup.
    Grid_Columns.ClientTypeID = New GridColumn(Silos.ProductPrice_List.Fields.CLIENTTYPEID, ColumnType.ComboBox, "Client Type", Nothing, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ClientType.Fields.CLIENTTYPEID, Silos.ClientType.Fields.CLIENTTYPENAME, Nothing, Nothing, Nothing, Nothing)
    ' Built the same way as ClientTypeID, but with the StockType ID and name fields.
    Grid_Columns.StockTypeID = New GridColumn(Silos.ProductPrice_List.Fields.STOCKTYPEID, ColumnType.ComboBox, "Stock Type", Nothing, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.StockType.Fields.STOCKTYPEID, Silos.StockType.Fields.STOCKTYPENAME, Nothing, Nothing, Nothing, Nothing)
    ' Draws its ID and display text from Product_SimpleList, using the product's full name rather
    ' than a short name.
    Grid_Columns.ProductID = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCTID, ColumnType.ComboBox, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.Product_SimpleList.Fields.PRODUCTID, Silos.Product_SimpleList.Fields.PRODUCTFULLNAME, Nothing, Nothing, Nothing, Nothing)
    ' The only editable numeric column, with its 0 and 1000000000000L arguments placed where the
    ' other columns pass Nothing. As a standard .NET format, "c4" shows currency with four
    ' decimals, so 12.5 appears as 12.5000 with the culture's currency sign.
    Grid_Columns.ItemPrice = New GridColumn(Silos.ProductPrice_List.Fields.ITEMPRICE, ColumnType.Numeric, "Quoted Price", 90, PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, True, Nothing, 0, 1000000000000L, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c4", "c4", Nothing)
    ' The name must match the Grid_Columns property name below. The ReadOnly separator, with 5 in
    ' the width slot, is the last column pinned left, closing the block of ID and price columns.
    Grid_Columns.PostSeparator100733 = New GridColumn("PostSeparator100733", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The only column with a value (25) in the eleventh argument slot. It is ReadOnly, unpinned
    ' and left-aligned.
    Grid_Columns.ProductTypeName = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' vbCrLf splits the header over two lines, "Strength" and "(%)". Like the strength filters it
    ' uses "p2", so 0.4 shows as 40.00 %.
    Grid_Columns.ProductStrength = New GridColumn(Silos.ProductPrice_List.Fields.PRODUCTSTRENGTH, ColumnType.Numeric, "Strength" & vbCrLf & "(%)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
    ' Uses "c4", the same format as ItemPrice, so the two columns show the same number of decimals
    ' side by side.
    Grid_Columns.ItemCostPrice = New GridColumn(Silos.ProductPrice_List.Fields.ITEMCOSTPRICE, ColumnType.Numeric, "Avg Cost Price", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c4", "c4", Nothing)
    ' "p1" keeps one decimal of the percentage, so 0.3 shows as 30.0 %.
    Grid_Columns.Margin = New GridColumn(Silos.ProductPrice_List.Fields.MARGIN, ColumnType.Numeric, "Margin", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
    ' This and the three price columns after it share "c2", two-decimal currency, ReadOnly
    ' permission and right alignment.
    Grid_Columns.RRP = New GridColumn(Silos.ProductPrice_List.Fields.RRP, ColumnType.Numeric, "RRP", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
    Grid_Columns.PriceExcVAT = New GridColumn(Silos.ProductPrice_List.Fields.PRICEEXCVAT, ColumnType.Numeric, "Price Exc VAT", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
    Grid_Columns.VAT = New GridColumn(Silos.ProductPrice_List.Fields.VAT, ColumnType.Numeric, "VAT", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
    Grid_Columns.PriceIncVAT = New GridColumn(Silos.ProductPrice_List.Fields.PRICEINCVAT, ColumnType.Numeric, "Price Inc VAT", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
    ' The column name "GRID_DELETEBUTTON" differs from the property name DeleteButton. It is the
    ' only column pinned right, and it has the header "X" and 22 in the width slot.
    Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, True, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
#End Region

#Region "Grid"
    ' Grid receives only the Grid_Columns type, not the column objects. Any column it reads from
    ' that type's shared properties must be assigned first, as the lines above do.
    Grid = New Grid("Grid", GetType(Grid_Columns), Silos.ProductPrice_List.Fields.PRODUCTPRICEID, PermissionType.ReadWrite, False, False, False, False, True, False, "Product Prices", True, Nothing, Nothing, Nothing, False, False)
#End Region

#End Region

#End Region

#Region "Tabs"
    ' The strip holds a single tab. The second argument "Grid" equals GridTab.Name set earlier.
    Tabs = New TabStrip(
      New System.Collections.Generic.List(Of Tab)({GridTab}),
                        "Grid")
    ' Runs after the strip exists and takes the configuration kept in _cfg.
    Tabs.UseCustomKeyHandlers(_cfg)
#End Region

  End Sub

#Region "Header Panel Fields"
  ''' <summary>
  ''' Of all the properties in this class, only these three header labels are bound to IFields
  ''' through Implements. Every other control is reached through the concrete Fields type.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Filter Panel Fields"
  ''' <summary>
  ''' These panel properties have no Implements clause, so code that holds only an IFields reference
  ''' cannot see them.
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
  ''' The auto-property initializer sets this before the constructor body runs. It is nullable, so a
  ''' caller can clear it to Nothing.
  ''' </summary>
  Public Property AppScreenID As Integer? = 259

  ''' <summary>
  ''' Assigned last in the constructor, after GridTab, which it contains.
  ''' </summary>
  Public Property Tabs As TabStrip

  Public Property GridTab As Tab

  Public Property GridSaveButton As Button

  Public Property GridCancelButton As Button

  Public Property EditExportPricesButton As Button

  Public Property ViewProductPriceImportButton As Button
#End Region

#Region "Screen Fields"

#Region "Filter Panel Fields"

#Region "Simple Filters"
  ''' <summary>
  ''' Each filter input below has a matching label property whose name adds the _Label suffix. The
  ''' selectors also add a _Button property.
  ''' </summary>
  Public Property DBSearchTextFilterTextBox As NonMaskedTextBox

  Public Property DBSearchTextFilterTextBox_Label As Label

  Public Property ClientTypeIDFilterComboBox As ComboBox

  Public Property ClientTypeIDFilterComboBox_Label As Label

  Public Property StockTypeIDFilterComboBox As ComboBox

  Public Property StockTypeIDFilterComboBox_Label As Label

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

  Public Property ProducerIDFilterComboBox As ComboBox

  Public Property ProducerIDFilterComboBox_Label As Label

  Public Property FilterSupplierIDFilterSelector As NonMaskedTextBox

  ''' <summary>
  ''' Nullable, with no link to FilterSupplierIDFilterSelector anywhere in this class. Its value
  ''' stays Nothing until other code sets it.
  ''' </summary>
  Public Property FilterSupplierID As Integer?

  Public Property FilterSupplierIDFilterSelector_Button As Button

  Public Property FilterSupplierIDFilterSelector_Label As Label

  Public Property IsAgencyFilterCheckBox As CheckBox

  Public Property IsAgencyFilterCheckBox_Label As Label

  Public Property IsVindiesFilterCheckBox As CheckBox

  Public Property IsVindiesFilterCheckBox_Label As Label

  Public Property IsAgencyOrVindiesFilterCheckBox As CheckBox

  Public Property IsAgencyOrVindiesFilterCheckBox_Label As Label

  Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBox

  Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Label

  Public Property ProductIDFilterSelector As NonMaskedTextBox

  ''' <summary>
  ''' This instance property is separate from the shared Grid_Columns.ProductID column definition of
  ''' the same name.
  ''' </summary>
  Public Property ProductID As Integer?

  Public Property ProductIDFilterSelector_Button As Button

  Public Property ProductIDFilterSelector_Label As Label

  ''' <summary>
  ''' Typed as Decimal, matching the Decimal MinValue and MaxValue given in the constructor.
  ''' </summary>
  Public Property MinProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)

  Public Property MinProductStrengthFilterTextBox_Label As Label

  Public Property MaxProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)

  Public Property MaxProductStrengthFilterTextBox_Label As Label

#End Region

#End Region

#Region "GridTab Fields"

#Region "Grid"
  ''' <summary>
  ''' Built only after every Grid_Columns property has been set.
  ''' </summary>
  Public Property Grid As Grid

  ''' <summary>
  ''' Friend limits use to this assembly. Because the properties are Shared, every Fields instance
  ''' writes into the same slots, so after a second screen is built, both instances see the column
  ''' objects from the latest constructor call.
  ''' </summary>
  Friend Class Grid_Columns
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property FilterSupplierID As GridColumn
    Public Shared Property IsActive As GridColumn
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
    Public Shared Property MaxProductStrength As GridColumn
    Public Shared Property MinProductStrength As GridColumn
    Public Shared Property ProducerID As GridColumn
    Public Shared Property ProductCategoryID As GridColumn
    Public Shared Property ProductPriceID As GridColumn
    Public Shared Property ProductSubCategoryID As GridColumn
    Public Shared Property ProductTypeID As GridColumn
    Public Shared Property ClientTypeID As GridColumn
    Public Shared Property StockTypeID As GridColumn
    Public Shared Property ProductID As GridColumn
    Public Shared Property ItemPrice As GridColumn
    ''' <summary>
    ''' The property name must stay equal to the literal "PostSeparator100733" passed when the
    ''' column is created.
    ''' </summary>
    Public Shared Property PostSeparator100733 As GridColumn
    Public Shared Property ProductTypeName As GridColumn
    Public Shared Property ProductStrength As GridColumn
    Public Shared Property ItemCostPrice As GridColumn
    Public Shared Property Margin As GridColumn
    Public Shared Property RRP As GridColumn
    Public Shared Property PriceExcVAT As GridColumn
    Public Shared Property VAT As GridColumn
    Public Shared Property PriceIncVAT As GridColumn
    ''' <summary>
    ''' Its column was created with the name "GRID_DELETEBUTTON", not "DeleteButton", so lookups by
    ''' column name must use that string.
    ''' </summary>
    Public Shared Property DeleteButton As GridColumn
  End Class

#End Region

#End Region

#End Region
End Class
End Namespace
