' Builds every control, grid column and tab for a grid of depot stock rows in one constructor, and
' exposes them as properties for the screen code to place and wire up. The header and filter-panel
' labels and buttons come first, then the two action buttons, then a labelled input for each
' filter field, then the grid columns, the grid itself and finally the tab strip holding the
' single grid tab. Column definitions live in Shared properties of a nested structure, so each
' construction replaces them for every user of that type. The grid receives that structure's type
' only after all of its columns are set.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Base

Namespace Stock_Location.List
''' <summary>
''' Holds every control as a public auto-property and configures it in the constructor. The class
''' attaches no event handlers and loads no data, so the controls only gain behaviour from whatever
''' code reads these properties.
''' </summary>
Public Class Fields

  Implements CloudStreet.WinForms.Interfaces.IFields

#Region " Properties "
  ''' <summary>
  ''' Set once in the constructor because it is ReadOnly. Its only use is being handed to the tab
  ''' strip's custom key handlers as the last step of construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Only the three header labels implement IFields members. The filter, grid and tab properties
  ''' are plain public properties, reached through this concrete type rather than the interface.
  ''' </summary>
  Property HeaderPanelTitleLabel As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  Property HeaderPanelSubTitleLabel As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  Property HeaderPanelUserInfoLabel As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' The four filter-panel buttons are all created 29 high, taller than the 23 used for the filter
  ''' inputs. Clear and Filter get access-key captions, while Collapse and Expand use arrow
  ''' captions.
  ''' </summary>
  Property FilterPanelClearButton As Buttons.Button
  Property FilterPanelFilterButton As Buttons.Button
  Property FilterPanelExpandedFilterLabel As Labels.Label
  ''' <summary>
  ''' The collapsed label differs from the expanded one only in drawing its text vertically; both
  ''' carry the same caption.
  ''' </summary>
  Property FilterPanelCollapsedFilterLabel As Labels.Label
  Property FilterPanelCollapseButton As Buttons.Button
  Property FilterPanelExpandButton As Buttons.Button
  ''' <summary>
  ''' Starts with an empty caption in the constructor. No code in this class writes to it
  ''' afterwards.
  ''' </summary>
  Property Filter_ValidationLabel As Labels.Label

  ''' <summary>
  ''' Initialised to 215 for each new instance. Being nullable and settable, it can be changed or
  ''' cleared by a caller, and the constructor never reads it.
  ''' </summary>
  Property AppScreenID As Integer? = 215

  ''' <summary>
  ''' Built last in the constructor, wrapping GridTab as its only tab.
  ''' </summary>
  Property Tabs As TabStrip
  Property GridTab As Tab

  ''' <summary>
  ''' Both action buttons share the Stock Control security group with the grid tab. They differ in
  ''' IsDataAction, which is True for refresh and False for export.
  ''' </summary>
  Property RefreshCurrentStockButton As Buttons.Button
  Property ExportReportButton As Buttons.Button

  ''' <summary>
  ''' Each filter is a control plus a caption label whose name adds a _Label suffix. The product and
  ''' supplier selectors also add a &gt;&gt; button and a separate nullable ID property.
  ''' </summary>
  Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox
  Property DBSearchTextFilterTextBox_Label As Labels.Label
  Property LocationIDFilterComboBox As ComboBoxes.ComboBox
  Property LocationIDFilterComboBox_Label As Labels.Label
  Property ProductTypeIDFilterComboBox As ComboBoxes.ComboBox
  Property ProductTypeIDFilterComboBox_Label As Labels.Label
  Property ProductCategoryIDFilterComboBox As ComboBoxes.ComboBox
  Property ProductCategoryIDFilterComboBox_Label As Labels.Label
  Property ProductSubCategoryIDFilterComboBox As ComboBoxes.ComboBox
  Property ProductSubCategoryIDFilterComboBox_Label As Labels.Label
  Property ProductTagIDFilterComboBox As ComboBoxes.ComboBox
  Property ProductTagIDFilterComboBox_Label As Labels.Label
  Property IsOrganicFilterCheckBox As CheckBoxes.CheckBox
  Property IsOrganicFilterCheckBox_Label As Labels.Label
  Property IsBiodynamicFilterCheckBox As CheckBoxes.CheckBox
  Property IsBiodynamicFilterCheckBox_Label As Labels.Label
  Property IsFineWineFilterCheckBox As CheckBoxes.CheckBox
  Property IsFineWineFilterCheckBox_Label As Labels.Label
  Property IsSparklingFilterCheckBox As CheckBoxes.CheckBox
  Property IsSparklingFilterCheckBox_Label As Labels.Label
  Property IsVegetarianFilterCheckBox As CheckBoxes.CheckBox
  Property IsVegetarianFilterCheckBox_Label As Labels.Label
  Property IsVeganFilterCheckBox As CheckBoxes.CheckBox
  Property IsVeganFilterCheckBox_Label As Labels.Label
  ''' <summary>
  ''' A plain text box is used here rather than a combo box, unlike most other ID filters, and it
  ''' has a separate ID property beside it.
  ''' </summary>
  Property ProductIDFilterSelector As TextBoxes.NonMaskedTextBox
  ''' <summary>
  ''' Keeps the product ID apart from the selector's text. Nothing in this class assigns it, so it
  ''' starts as Nothing, and no code here keeps it in step with the text box.
  ''' </summary>
  Property ProductID As Integer?
  Property ProductIDFilterSelector_Button As Buttons.Button
  Property ProductIDFilterSelector_Label As Labels.Label
  Property ProducerIDFilterComboBox As ComboBoxes.ComboBox
  Property ProducerIDFilterComboBox_Label As Labels.Label
  Property RegionIDFilterComboBox As ComboBoxes.ComboBox
  Property RegionIDFilterComboBox_Label As Labels.Label
  Property SupplierIDFilterSelector As TextBoxes.NonMaskedTextBox
  ''' <summary>
  ''' Pairs with the supplier selector in the same way ProductID pairs with the product selector. It
  ''' is Nothing until something assigns it.
  ''' </summary>
  Property SupplierID As Integer?
  Property SupplierIDFilterSelector_Button As Buttons.Button
  Property SupplierIDFilterSelector_Label As Labels.Label
  Property IsAgencyFilterCheckBox As CheckBoxes.CheckBox
  Property IsAgencyFilterCheckBox_Label As Labels.Label
  Property IsVindiesFilterCheckBox As CheckBoxes.CheckBox
  Property IsVindiesFilterCheckBox_Label As Labels.Label
  Property IsAgencyOrVindiesFilterCheckBox As CheckBoxes.CheckBox
  Property IsAgencyOrVindiesFilterCheckBox_Label As Labels.Label
  Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBoxes.CheckBox
  Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Labels.Label
  Property ProductVarietyIDFilterComboBox As ComboBoxes.ComboBox
  Property ProductVarietyIDFilterComboBox_Label As Labels.Label
  Property ColourIDFilterComboBox As ComboBoxes.ComboBox
  Property ColourIDFilterComboBox_Label As Labels.Label
  Property HasStockFilterCheckBox As CheckBoxes.CheckBox
  Property HasStockFilterCheckBox_Label As Labels.Label
  Property IsActiveFilterCheckBox As CheckBoxes.CheckBox
  Property IsActiveFilterCheckBox_Label As Labels.Label
  ''' <summary>
  ''' Created only after every Grid_Columns property has been assigned, because its constructor is
  ''' given the Grid_Columns type.
  ''' </summary>
  Property Grid As Grids.Grid

#End Region

#Region " Grid Columns "

  ''' <summary>
  ''' Column holder passed to the Grid by type. Every member is Shared, so an instance of the
  ''' structure carries no data. All Fields instances see one shared set of columns, and each run of
  ''' the constructor replaces the previous set. Friend limits it to this assembly.
  ''' </summary>
  Friend Structure Grid_Columns
#Region " Grid Columns "
    ''' <summary>
    ''' Row-state columns, named with string literals rather than data-source field constants. All
    ''' are created hidden.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

    ''' <summary>
    ''' One hidden column per filter: these 23 names match, stem for stem, the 23 filter controls
    ''' other than the search box. They are listed alphabetically rather than in the order the
    ''' filters are built.
    ''' </summary>
    Public Shared Property ColourID As Grids.GridColumn
    Public Shared Property HasStock As Grids.GridColumn
    Public Shared Property IsActive As Grids.GridColumn
    Public Shared Property IsAgency As Grids.GridColumn
    Public Shared Property IsAgencyOrVindies As Grids.GridColumn
    Public Shared Property IsBiodynamic As Grids.GridColumn
    Public Shared Property IsFineWine As Grids.GridColumn
    Public Shared Property IsNotAgencyAndNotVindies As Grids.GridColumn
    Public Shared Property IsOrganic As Grids.GridColumn
    Public Shared Property IsSparkling As Grids.GridColumn
    Public Shared Property IsVegan As Grids.GridColumn
    Public Shared Property IsVegetarian As Grids.GridColumn
    Public Shared Property IsVindies As Grids.GridColumn
    Public Shared Property LocationID As Grids.GridColumn
    Public Shared Property ProducerID As Grids.GridColumn
    Public Shared Property ProductCategoryID As Grids.GridColumn
    Public Shared Property ProductID As Grids.GridColumn
    Public Shared Property ProductSubCategoryID As Grids.GridColumn
    Public Shared Property ProductTagID As Grids.GridColumn
    Public Shared Property ProductTypeID As Grids.GridColumn
    Public Shared Property ProductVarietyID As Grids.GridColumn
    Public Shared Property RegionID As Grids.GridColumn
    Public Shared Property SupplierID As Grids.GridColumn

    ''' <summary>
    ''' Display columns. All except ProducerName are created with the ControlDisabled permission.
    ''' ProducerName sits in this group but is created hidden.
    ''' </summary>
    Public Shared Property LocationName As Grids.GridColumn
    Public Shared Property ProductFullName As Grids.GridColumn
    Public Shared Property ProducerName As Grids.GridColumn
    Public Shared Property ProductNoText As Grids.GridColumn
    Public Shared Property DefaultStockLocationName As Grids.GridColumn
    Public Shared Property SupplierName As Grids.GridColumn
    Public Shared Property RetailPrice As Grids.GridColumn
    Public Shared Property ItemCostPrice As Grids.GridColumn
    Public Shared Property Margin As Grids.GridColumn
    Public Shared Property StockQty As Grids.GridColumn
    Public Shared Property StockValue As Grids.GridColumn
    Public Shared Property DaysSinceLastSale As Grids.GridColumn

    ''' <summary>
    ''' Pinned to the right, with a dropdown listing seven related-screen items. Its name is not a
    ''' data field, so it has no matching value in the data source.
    ''' </summary>
    Public Shared Property GridDropdownButton As Grids.GridColumn
#End Region
  End Structure

#End Region

  ''' <summary>
  ''' The steps run in dependency order. GridTab must exist before the tab strip that lists it, or
  ''' the list would hold Nothing. Every Grid_Columns property must be set before the Grid is given
  ''' that type, or any read of the columns during grid construction could find Nothing.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' Header labels come first. Every font in this constructor comes from StyleHelper.GetFont with
    ' the size as the first argument.
    HeaderPanelTitleLabel = New Labels.Label()
    ' The two False flags are shared by all the header and filter-panel labels. Only the
    ' validation label further down passes True as the second flag.
    HeaderPanelTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
    HeaderPanelTitleLabel.ForeColor = Drawing.Color.White
    HeaderPanelTitleLabel.Caption = "Depot Stock"

    ' Gets a font and a yellow colour but no caption in this class, so it shows nothing unless its
    ' Caption is assigned elsewhere.
    HeaderPanelSubTitleLabel = New Labels.Label()
    HeaderPanelSubTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False)
    HeaderPanelSubTitleLabel.ForeColor = Drawing.Color.Yellow

    HeaderPanelUserInfoLabel = New Labels.Label()
    ' The caption is built once, at construction, as "DisplayName - UserRole". VB's & operator
    ' treats Nothing as an empty string, so a missing role yields a trailing " - " rather than an
    ' exception. A later change of the current user is not reflected, because the string is never
    ' rebuilt here.
    HeaderPanelUserInfoLabel.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole
    ' With AutoSize off, the label keeps the size its layout gives it. The TopRight alignment then
    ' puts the text in the top right-hand corner of that area.
    HeaderPanelUserInfoLabel.AutoSize = False
    ' 8.25F is a Single literal, the same point size as the standard Windows Forms default font.
    ' It is smaller than the 14 and 12 used for the title and subtitle.
    HeaderPanelUserInfoLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False)
    HeaderPanelUserInfoLabel.ForeColor = Drawing.Color.White
    HeaderPanelUserInfoLabel.TextAlignment = System.Drawing.ContentAlignment.TopRight

    ' Two labels carry the same "Filters" caption, one for each state of the filter panel. Only
    ' the collapsed one changes orientation.
    FilterPanelExpandedFilterLabel = New Labels.Label()
    FilterPanelExpandedFilterLabel.Caption = "Filters"
    FilterPanelExpandedFilterLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
    FilterPanelExpandedFilterLabel.ForeColor = Drawing.Color.White

    FilterPanelCollapsedFilterLabel = New Labels.Label()
    FilterPanelCollapsedFilterLabel.Caption = "Filters"
    FilterPanelCollapsedFilterLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
    FilterPanelCollapsedFilterLabel.ForeColor = Drawing.Color.White
    FilterPanelCollapsedFilterLabel.TextOrientation = System.Windows.Forms.Orientation.Vertical

    ' Collapse and expand are two separate buttons rather than one toggle. Each gets its own arrow
    ' caption and the shared height of 29.
    FilterPanelCollapseButton = New Buttons.Button()
    FilterPanelCollapseButton.Caption = "<<"
    FilterPanelCollapseButton.Height = 29

    FilterPanelExpandButton = New Buttons.Button()
    FilterPanelExpandButton.Caption = ">>"
    FilterPanelExpandButton.Height = 29

    ' By the Windows Forms convention, an ampersand marks the following letter as an access key.
    ' The letters F, L, U and X chosen across this constructor's buttons all differ, so no two of
    ' them share one.
    FilterPanelFilterButton = New Buttons.Button()
    FilterPanelFilterButton.Caption = "&Filter"
    FilterPanelFilterButton.Height = 29

    FilterPanelClearButton = New Buttons.Button()
    FilterPanelClearButton.Caption = "C&lear"
    FilterPanelClearButton.Height = 29

    ' Starts with an empty caption. Its colour uses the three-argument FromArgb overload, so it is
    ' opaque with red 255, green 247 and blue 91.
    Filter_ValidationLabel = New Labels.Label()
    Filter_ValidationLabel.Caption = ""
    ' The only GetFont call in this class that passes True as the second argument.
    Filter_ValidationLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False)
    Filter_ValidationLabel.ForeColor = Drawing.Color.FromArgb(255, 247, 91)

    ' Of the panel chrome, only these three labels get an explicit design permission. The header
    ' labels and the four panel buttons keep whatever default their control types provide.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess

    ' The tab's Name, "Grid", is repeated as a literal in the TabStrip constructor at the end, so
    ' renaming one means renaming the other.
    GridTab = New Tab() With {.Name = "Grid", .Caption = "Depot Stock"}
    ' "Stock Control" is typed as a separate string literal on the tab, the buttons, the grid
    ' columns, the grid and most dropdown items. Changing the group name means changing each
    ' occurrence.
    With GridTab.ControlPermissions
      .SecurityGroup = "Stock Control"
    End With

    ' Its Name is set explicitly and drops the Button suffix, unlike the filter controls, whose
    ' names repeat their property names in full.
    RefreshCurrentStockButton = New Buttons.Button()
    RefreshCurrentStockButton.Caption = "Refresh C&urrent Stock"
    RefreshCurrentStockButton.Name = "RefreshCurrentStock"
    RefreshCurrentStockButton.Height = 29
    ' This is the only button here with IsDataAction set to True.
    RefreshCurrentStockButton.IsDataAction = True

    With RefreshCurrentStockButton.ControlPermissions
      .SecurityGroup = "Stock Control"
    End With

    ' Shares the refresh button's height and security group, but sets IsDataAction to False.
    ExportReportButton = New Buttons.Button()
    ExportReportButton.Caption = "E&xport to Excel"
    ExportReportButton.Name = "ExportReport"
    ExportReportButton.Height = 29
    ExportReportButton.IsDataAction = False

    With ExportReportButton.ControlPermissions
      .SecurityGroup = "Stock Control"
    End With

    ' Pattern used by every filter below: Name equals the property name, IsFilter is True, height
    ' is 23, label text is white, and the control and its label get the same design permission.
    ' The search box is the only text filter without a matching hidden grid column.
    DBSearchTextFilterTextBox = New TextBoxes.NonMaskedTextBox()
    DBSearchTextFilterTextBox.Name = "DBSearchTextFilterTextBox"
    DBSearchTextFilterTextBox.IsFilter = True
    DBSearchTextFilterTextBox.Height = 23
    DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    DBSearchTextFilterTextBox_Label = New Labels.Label()
    DBSearchTextFilterTextBox_Label.ForeColor = Drawing.Color.White
    DBSearchTextFilterTextBox_Label.Caption = "Search:"
    DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' Captioned "Depot", although its property and hidden grid column are named LocationID.
    LocationIDFilterComboBox = New ComboBoxes.ComboBox()
    LocationIDFilterComboBox.Name = "LocationIDFilterComboBox"
    LocationIDFilterComboBox.IsFilter = True
    LocationIDFilterComboBox.Height = 23
    LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    LocationIDFilterComboBox_Label = New Labels.Label()
    LocationIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    LocationIDFilterComboBox_Label.Caption = "Depot:"
    LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' The product type, category, sub-category and tag combo boxes are each set up independently.
    ' No code in this class links their contents or makes one depend on another.
    ProductTypeIDFilterComboBox = New ComboBoxes.ComboBox()
    ProductTypeIDFilterComboBox.Name = "ProductTypeIDFilterComboBox"
    ProductTypeIDFilterComboBox.IsFilter = True
    ProductTypeIDFilterComboBox.Height = 23
    ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    ProductTypeIDFilterComboBox_Label = New Labels.Label()
    ProductTypeIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    ProductTypeIDFilterComboBox_Label.Caption = "Product Type:"
    ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ProductCategoryIDFilterComboBox = New ComboBoxes.ComboBox()
    ProductCategoryIDFilterComboBox.Name = "ProductCategoryIDFilterComboBox"
    ProductCategoryIDFilterComboBox.IsFilter = True
    ProductCategoryIDFilterComboBox.Height = 23
    ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    ProductCategoryIDFilterComboBox_Label = New Labels.Label()
    ProductCategoryIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    ProductCategoryIDFilterComboBox_Label.Caption = "Product Category:"
    ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ProductSubCategoryIDFilterComboBox = New ComboBoxes.ComboBox()
    ProductSubCategoryIDFilterComboBox.Name = "ProductSubCategoryIDFilterComboBox"
    ProductSubCategoryIDFilterComboBox.IsFilter = True
    ProductSubCategoryIDFilterComboBox.Height = 23
    ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    ProductSubCategoryIDFilterComboBox_Label = New Labels.Label()
    ProductSubCategoryIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    ProductSubCategoryIDFilterComboBox_Label.Caption = "Product Sub Category:"
    ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ProductTagIDFilterComboBox = New ComboBoxes.ComboBox()
    ProductTagIDFilterComboBox.Name = "ProductTagIDFilterComboBox"
    ProductTagIDFilterComboBox.IsFilter = True
    ProductTagIDFilterComboBox.Height = 23
    ProductTagIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    ProductTagIDFilterComboBox_Label = New Labels.Label()
    ProductTagIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    ProductTagIDFilterComboBox_Label.Caption = "Product Tag:"
    ProductTagIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' Yes/no filters use check boxes, and their label captions end in "?:", unlike the combo-box
    ' captions.
    IsOrganicFilterCheckBox = New CheckBoxes.CheckBox()
    IsOrganicFilterCheckBox.Name = "IsOrganicFilterCheckBox"
    IsOrganicFilterCheckBox.IsFilter = True
    IsOrganicFilterCheckBox.Height = 23
    IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsOrganicFilterCheckBox_Label = New Labels.Label()
    IsOrganicFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsOrganicFilterCheckBox_Label.Caption = "Organic?:"
    IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    IsBiodynamicFilterCheckBox = New CheckBoxes.CheckBox()
    IsBiodynamicFilterCheckBox.Name = "IsBiodynamicFilterCheckBox"
    IsBiodynamicFilterCheckBox.IsFilter = True
    IsBiodynamicFilterCheckBox.Height = 23
    IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsBiodynamicFilterCheckBox_Label = New Labels.Label()
    IsBiodynamicFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsBiodynamicFilterCheckBox_Label.Caption = "Biodynamic?:"
    IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    IsFineWineFilterCheckBox = New CheckBoxes.CheckBox()
    IsFineWineFilterCheckBox.Name = "IsFineWineFilterCheckBox"
    IsFineWineFilterCheckBox.IsFilter = True
    IsFineWineFilterCheckBox.Height = 23
    IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsFineWineFilterCheckBox_Label = New Labels.Label()
    IsFineWineFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsFineWineFilterCheckBox_Label.Caption = "Fine Wine?:"
    IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    IsSparklingFilterCheckBox = New CheckBoxes.CheckBox()
    IsSparklingFilterCheckBox.Name = "IsSparklingFilterCheckBox"
    IsSparklingFilterCheckBox.IsFilter = True
    IsSparklingFilterCheckBox.Height = 23
    IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsSparklingFilterCheckBox_Label = New Labels.Label()
    IsSparklingFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsSparklingFilterCheckBox_Label.Caption = "Sparkling?:"
    IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    IsVegetarianFilterCheckBox = New CheckBoxes.CheckBox()
    IsVegetarianFilterCheckBox.Name = "IsVegetarianFilterCheckBox"
    IsVegetarianFilterCheckBox.IsFilter = True
    IsVegetarianFilterCheckBox.Height = 23
    IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsVegetarianFilterCheckBox_Label = New Labels.Label()
    IsVegetarianFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsVegetarianFilterCheckBox_Label.Caption = "Vegetarian?:"
    IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    IsVeganFilterCheckBox = New CheckBoxes.CheckBox()
    IsVeganFilterCheckBox.Name = "IsVeganFilterCheckBox"
    IsVeganFilterCheckBox.IsFilter = True
    IsVeganFilterCheckBox.Height = 23
    IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsVeganFilterCheckBox_Label = New Labels.Label()
    IsVeganFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsVeganFilterCheckBox_Label.Caption = "Vegan?:"
    IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' Unlike the combo boxes, the product selector and its label get the ControlDisabled
    ' permission rather than FullAccess.
    ProductIDFilterSelector = New TextBoxes.NonMaskedTextBox()
    ProductIDFilterSelector.Name = "ProductIDFilterSelector"
    ProductIDFilterSelector.IsFilter = True
    ProductIDFilterSelector.Height = 23
    ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled
    ProductIDFilterSelector_Label = New Labels.Label()
    ProductIDFilterSelector_Label.ForeColor = Drawing.Color.White
    ProductIDFilterSelector_Label.Caption = "Product:"
    ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled
    ' The >> button gets only a caption. No name, height or permission is set on it here, unlike
    ' the filter inputs.
    ProductIDFilterSelector_Button = New Buttons.Button()
    ProductIDFilterSelector_Button.Caption = ">>"


    ' The producer filter is a combo box with full access, while the hidden ProducerName display
    ' column is the only producer column in the grid besides ProducerID.
    ProducerIDFilterComboBox = New ComboBoxes.ComboBox()
    ProducerIDFilterComboBox.Name = "ProducerIDFilterComboBox"
    ProducerIDFilterComboBox.IsFilter = True
    ProducerIDFilterComboBox.Height = 23
    ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    ProducerIDFilterComboBox_Label = New Labels.Label()
    ProducerIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    ProducerIDFilterComboBox_Label.Caption = "Producer:"
    ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    RegionIDFilterComboBox = New ComboBoxes.ComboBox()
    RegionIDFilterComboBox.Name = "RegionIDFilterComboBox"
    RegionIDFilterComboBox.IsFilter = True
    RegionIDFilterComboBox.Height = 23
    RegionIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    RegionIDFilterComboBox_Label = New Labels.Label()
    RegionIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    RegionIDFilterComboBox_Label.Caption = "Region:"
    RegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' Set up the same way as the product selector: ControlDisabled on the text box and its label,
    ' and a bare >> button.
    SupplierIDFilterSelector = New TextBoxes.NonMaskedTextBox()
    SupplierIDFilterSelector.Name = "SupplierIDFilterSelector"
    SupplierIDFilterSelector.IsFilter = True
    SupplierIDFilterSelector.Height = 23
    SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled
    SupplierIDFilterSelector_Label = New Labels.Label()
    SupplierIDFilterSelector_Label.ForeColor = Drawing.Color.White
    SupplierIDFilterSelector_Label.Caption = "Supplier:"
    SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled
    SupplierIDFilterSelector_Button = New Buttons.Button()
    SupplierIDFilterSelector_Button.Caption = ">>"


    ' Four agency-related flags follow, each its own check box with a matching hidden column. No
    ' code here stops several of them from being ticked together.
    IsAgencyFilterCheckBox = New CheckBoxes.CheckBox()
    IsAgencyFilterCheckBox.Name = "IsAgencyFilterCheckBox"
    IsAgencyFilterCheckBox.IsFilter = True
    IsAgencyFilterCheckBox.Height = 23
    IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsAgencyFilterCheckBox_Label = New Labels.Label()
    IsAgencyFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsAgencyFilterCheckBox_Label.Caption = "Agency?:"
    IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    IsVindiesFilterCheckBox = New CheckBoxes.CheckBox()
    IsVindiesFilterCheckBox.Name = "IsVindiesFilterCheckBox"
    IsVindiesFilterCheckBox.IsFilter = True
    IsVindiesFilterCheckBox.Height = 23
    IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsVindiesFilterCheckBox_Label = New Labels.Label()
    IsVindiesFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsVindiesFilterCheckBox_Label.Caption = "Vindies?:"
    IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    IsAgencyOrVindiesFilterCheckBox = New CheckBoxes.CheckBox()
    IsAgencyOrVindiesFilterCheckBox.Name = "IsAgencyOrVindiesFilterCheckBox"
    IsAgencyOrVindiesFilterCheckBox.IsFilter = True
    IsAgencyOrVindiesFilterCheckBox.Height = 23
    IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsAgencyOrVindiesFilterCheckBox_Label = New Labels.Label()
    IsAgencyOrVindiesFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsAgencyOrVindiesFilterCheckBox_Label.Caption = "Agency Or Vindies?:"
    IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' The property name says "Not Agency And Not Vindies", while the caption reads "Not Agency Or
    ' Vindies?:". Both phrasings describe rows that are neither.
    IsNotAgencyAndNotVindiesFilterCheckBox = New CheckBoxes.CheckBox()
    IsNotAgencyAndNotVindiesFilterCheckBox.Name = "IsNotAgencyAndNotVindiesFilterCheckBox"
    IsNotAgencyAndNotVindiesFilterCheckBox.IsFilter = True
    IsNotAgencyAndNotVindiesFilterCheckBox.Height = 23
    IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsNotAgencyAndNotVindiesFilterCheckBox_Label = New Labels.Label()
    IsNotAgencyAndNotVindiesFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsNotAgencyAndNotVindiesFilterCheckBox_Label.Caption = "Not Agency Or Vindies?:"
    IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' The variety and colour combo boxes follow the same pattern as the other ID filters.
    ProductVarietyIDFilterComboBox = New ComboBoxes.ComboBox()
    ProductVarietyIDFilterComboBox.Name = "ProductVarietyIDFilterComboBox"
    ProductVarietyIDFilterComboBox.IsFilter = True
    ProductVarietyIDFilterComboBox.Height = 23
    ProductVarietyIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    ProductVarietyIDFilterComboBox_Label = New Labels.Label()
    ProductVarietyIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    ProductVarietyIDFilterComboBox_Label.Caption = "Variety:"
    ProductVarietyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ColourIDFilterComboBox = New ComboBoxes.ComboBox()
    ColourIDFilterComboBox.Name = "ColourIDFilterComboBox"
    ColourIDFilterComboBox.IsFilter = True
    ColourIDFilterComboBox.Height = 23
    ColourIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    ColourIDFilterComboBox_Label = New Labels.Label()
    ColourIDFilterComboBox_Label.ForeColor = Drawing.Color.White
    ColourIDFilterComboBox_Label.Caption = "Colour:"
    ColourIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' The label caption does not repeat the property name, which is HasStock, and neither does the
    ' matching hidden column.
    HasStockFilterCheckBox = New CheckBoxes.CheckBox()
    HasStockFilterCheckBox.Name = "HasStockFilterCheckBox"
    HasStockFilterCheckBox.IsFilter = True
    HasStockFilterCheckBox.Height = 23
    HasStockFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    HasStockFilterCheckBox_Label = New Labels.Label()
    HasStockFilterCheckBox_Label.ForeColor = Drawing.Color.White
    HasStockFilterCheckBox_Label.Caption = "DP In Stock Only?:"
    HasStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    ' The last filter built. Together with HasStock, it is one of the two flags whose captions end
    ' in "Only?:".
    IsActiveFilterCheckBox = New CheckBoxes.CheckBox()
    IsActiveFilterCheckBox.Name = "IsActiveFilterCheckBox"
    IsActiveFilterCheckBox.IsFilter = True
    IsActiveFilterCheckBox.Height = 23
    IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess
    IsActiveFilterCheckBox_Label = New Labels.Label()
    IsActiveFilterCheckBox_Label.ForeColor = Drawing.Color.White
    IsActiveFilterCheckBox_Label.Caption = "Active Only?:"
    IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess


    'hidden
    Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Textbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    ' These columns all pass Nothing as the caption and leave the following slots empty, so those
    ' slots take the constructor's optional defaults.
    Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Textbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Textbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Textbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    ' The only row-state column that fills the slots after the caption, with 21 and left pinning,
    ' although it is still created hidden like the rest.
    Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Textbox_, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Textbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)

    ' Names come from the Movement_LocationStock_DutyPaidList.Fields constants, so they always
    ' match that type's field names. IDs use Numeric_ and the yes/no flags use Checkbox_.
    Grid_Columns.ColourID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.COLOURID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.HasStock = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.HASSTOCK, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsActive = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISACTIVE, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsAgency = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISAGENCY, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsAgencyOrVindies = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISAGENCYORVINDIES, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsBiodynamic = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISBIODYNAMIC, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsFineWine = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISFINEWINE, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsNotAgencyAndNotVindies = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISNOTAGENCYANDNOTVINDIES, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsOrganic = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISORGANIC, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsSparkling = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISSPARKLING, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsVegan = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISVEGAN, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsVegetarian = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISVEGETARIAN, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.IsVindies = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ISVINDIES, Grids.ColumnType.Checkbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    ' LocationID backs the "Depot" filter, and LocationName below is its visible counterpart.
    Grid_Columns.LocationID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.LOCATIONID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.ProducerID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCERID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.ProductCategoryID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTCATEGORYID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.ProductID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.ProductSubCategoryID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTSUBCATEGORYID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.ProductTagID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTTAGID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.ProductTypeID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTTYPEID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.ProductVarietyID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTVARIETYID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.RegionID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.REGIONID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    Grid_Columns.SupplierID = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.SUPPLIERID, Grids.ColumnType.Numeric_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)

    'non-updatable
    Grid_Columns.LocationName = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.LOCATIONNAME, Grids.ColumnType.Textbox_, "Depot",, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False, 50,,, "Stock Control")
    Grid_Columns.ProductFullName = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTFULLNAME, Grids.ColumnType.Textbox_, "Product",, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False, 156,,, "Stock Control")
    ' Built with the short hidden-column form, even though it sits among the display columns.
    Grid_Columns.ProducerName = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCERNAME, Grids.ColumnType.Textbox_, Nothing,,, CloudStreet.WinForms.Security.PermissionType.Universal_ControlHidden)
    ' vbCrLf splits the header text across two lines, here "Product" and "No". The same technique
    ' is used for the other two-word headers below.
    Grid_Columns.ProductNoText = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTNOTEXT, Grids.ColumnType.Textbox_, "Product" & vbCrLf & "No",, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False, 5,,, "Stock Control")
    Grid_Columns.DefaultStockLocationName = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.DEFAULTSTOCKLOCATIONNAME, Grids.ColumnType.Textbox_, "Default" & vbCrLf & "Product Location",, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False, 50,,, "Stock Control")
    Grid_Columns.SupplierName = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.SUPPLIERNAME, Grids.ColumnType.Textbox_, "Supplier",, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False, 50,,, "Stock Control")
    ' The two trailing "c2" strings use .NET currency formatting with two decimals, so 12.5 shows
    ' as 12.50 with the current culture's currency symbol.
    Grid_Columns.RetailPrice = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.RETAILPRICE, Grids.ColumnType.Numeric_, "Retail Duty" & vbCrLf & "Paid Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False,,,, "Stock Control", Grids.ColumnSummaryType.None_, Nothing, False,, System.Drawing.ContentAlignment.MiddleRight,,,, "c2", "c2")
    Grid_Columns.ItemCostPrice = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.ITEMCOSTPRICE, Grids.ColumnType.Numeric_, "Item Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False,,,, "Stock Control", Grids.ColumnSummaryType.None_, Nothing, False,, System.Drawing.ContentAlignment.MiddleRight,,,, "c2", "c2")
    ' .NET's "p1" multiplies by 100 and shows one decimal. A stored 0.256 therefore displays as
    ' 25.6%, while a stored 25.6 would display as 2,560.0%. The field must hold a fraction for the
    ' display to read correctly.
    Grid_Columns.Margin = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.MARGIN, Grids.ColumnType.Numeric_, "Retail" & vbCrLf & "Margin", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False,,,, "Stock Control", Grids.ColumnSummaryType.None_, Nothing, False,, System.Drawing.ContentAlignment.MiddleRight,,,, "p1", "p1")
    ' One of only two columns with Sum_. Its trailing formats differ: the custom pattern shows
    ' 1234.5 as 1,234.5, while .NET's "g3" shows the same value as 1.23E+03 because the exponent
    ' reaches the three-digit precision.
    Grid_Columns.StockQty = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.STOCKQTY, Grids.ColumnType.Numeric_, "Stock" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False,,,, "Stock Control", Grids.ColumnSummaryType.Sum_, "#####,###,###,###,##0.###", False,, System.Drawing.ContentAlignment.MiddleRight,,,, "#####,###,###,###,##0.###", "g3")
    ' The other Sum_ column. It uses "c2" for the summary and for both trailing formats, matching
    ' the price columns.
    Grid_Columns.StockValue = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.STOCKVALUE, Grids.ColumnType.Numeric_, "Total" & vbCrLf & "Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False,,,, "Stock Control", Grids.ColumnSummaryType.Sum_, "c2", False,, System.Drawing.ContentAlignment.MiddleRight,,,, "c2", "c2")
    ' "n0" shows whole numbers with group separators, so 1234 displays as 1,234 and 12.7 rounds to
    ' 13. Its number is 60, where the other numeric display columns use 90.
    Grid_Columns.DaysSinceLastSale = New Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.DAYSSINCELASTSALE, Grids.ColumnType.Numeric_, "Days Since" & vbCrLf & "Last Sale", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Universal_ControlDisabled, False, False, False, False,,,, "Stock Control", Grids.ColumnSummaryType.None_, Nothing, False,, System.Drawing.ContentAlignment.MiddleRight,,,, "n0", "n0")

    ' Each menu item passes an ID, a caption, Nothing, the parent column's name and its own
    ' security group. Four items use Stock Control, and the others use Product Prices, Supplier
    ' Prices and Products. In the group slot, the column itself passes "Universal Full Access"
    ' rather than "Stock Control".
    Grid_Columns.GridDropdownButton = New Grids.GridColumn("GridDropdownButton", Grids.ColumnType.DropDown_Button_,
              "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess, False, False, False, False, Nothing,
            Nothing, Nothing, "Universal Full Access", Grids.ColumnSummaryType.None_, Nothing, False, Nothing,
            System.Drawing.ContentAlignment.MiddleLeft,
              Nothing, Nothing,
              New System.Collections.Generic.List(Of Grids.DropDownButtonMenuItem)(New Grids.DropDownButtonMenuItem() {
                New Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_TOTALBUTTON", "Total Stock >>", Nothing, "GridDropdownButton", "Stock Control", False, False),
                New Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_MANAGEBUTTON", "Manage Stock >>", Nothing, "GridDropdownButton", "Stock Control", False, False),
                New Grids.DropDownButtonMenuItem("GRID_VIEWPRODUCTPRICEBUTTON", "Product Prices >>", Nothing, "GridDropdownButton", "Product Prices", False, False),
                New Grids.DropDownButtonMenuItem("GRID_VIEWSUPPLIERPRICEBUTTON", "Supplier Prices >>", Nothing, "GridDropdownButton", "Supplier Prices", False, False),
                New Grids.DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product Details >>", Nothing, "GridDropdownButton", "Products", False, False),
                New Grids.DropDownButtonMenuItem("GRID_VIEWSTOCKTARGETBUTTON", "Stock Targets >>", Nothing, "GridDropdownButton", "Stock Control", False, False),
                New Grids.DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", Nothing, "GridDropdownButton", "Stock Control", False, False)
                              }),,, Nothing
            )

    ' Receives the column holder by type, the ProductID field name and the Stock Control group.
    ' ProductID is the only data field named directly in this call.
    Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList.Fields.PRODUCTID,
                                                       CloudStreet.WinForms.Security.PermissionType.Universal_FullAccess, False, False, False, False, True, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

    ' The list holds GridTab alone, and the "Grid" argument repeats GridTab.Name.
    Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New System.Collections.Generic.List(Of CloudStreet.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")
    ' The only place _cfg is used. It is called once the strip exists, as the constructor's final
    ' step.
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub

End Class
End Namespace
