' Builds, in one constructor, every control and grid column for a total-stock list screen and
' exposes them as public properties for other screen code to lay out and wire up. The constructor
' runs in a fixed order: header labels first, then filter-panel labels and buttons, then the grid
' tab and its three action buttons, then one input and caption label per filter, then the grid
' columns. The Grid and TabStrip come last because they take the objects built before them. Column
' definitions are Shared properties of the nested Grid_Columns structure, so all Fields instances
' share them and each new construction overwrites them. The stored configuration is read once, at
' the very end, to give the tab strip its key handlers.
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Containers
Imports CloudStreet.WinForms.Containers.Menus
Imports CloudStreet.WinForms.Containers.StatusStrip
Imports CloudStreet.WinForms.Containers.ToolStrip
Imports CloudStreet.WinForms.Containers.TitleBar
Imports CloudStreet.WinForms.Containers.InfoBar
Imports CloudStreet.WinForms.Containers.Sidebar
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Helpers


Namespace Stock_Total.List


''' <summary>
''' Holds the screen's controls and column definitions as auto-implemented properties. Only the
''' three header labels are bound to IFields members, so the other properties are reached through
''' this class itself. No event handling happens here: the class creates and configures objects, and
''' whatever reads its properties after construction does the layout, loading and filtering.
''' </summary>
Public Class Fields
  Implements IFields

#Region "Private Members"


  ''' <summary>
  ''' Set from the constructor argument and, being ReadOnly, assignable only there. Its single use
  ''' in this class is the call to Tabs.UseCustomKeyHandlers at the end of construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration


#End Region

#Region "HeaderPanel" 'controls

  ''' <summary>
  ''' These three header labels are the members that satisfy IFields. The title and user text are
  ''' fixed at construction. The subtitle gets styling but no caption, so it stays blank until other
  ''' code assigns one.
  ''' </summary>
  Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "FilterPanel" 'controls

  ''' <summary>
  ''' Both an expanded and a collapsed caption label are created, along with separate collapse and
  ''' expand buttons, so the objects for both panel states exist from construction onward.
  ''' </summary>
  Public Property FilterPanelClearButton() As Button
  Public Property FilterPanelFilterButton() As Button
  Public Property FilterPanelExpandedFilterLabel() As Label
  Public Property FilterPanelCollapsedFilterLabel() As Label
  Public Property FilterPanelCollapseButton() As Button
  Public Property FilterPanelExpandButton() As Button
  ''' <summary>
  ''' Starts with an empty caption, so it shows nothing until other code writes to it. Its font and
  ''' colour are set apart from the white filter captions.
  ''' </summary>
  Public Property Filter_ValidationLabel() As Label

#End Region

  ''' <summary>
  ''' Nullable and set to 220 by the property initializer, which runs before the constructor body.
  ''' The constructor never touches it, so callers may replace it or set it to Nothing afterwards.
  ''' </summary>
  Public Property AppScreenID() As Integer? = 220
  ''' <summary>
  ''' Assigned as the last object in the constructor, so it is Nothing while every earlier step
  ''' runs; GridTab is its only tab.
  ''' </summary>
  Public Property Tabs() As TabStrip
  Public Property GridTab() As Tab

  ''' <summary>
  ''' Action buttons for the grid tab. Two are created with IsDataAction True and the export button
  ''' with False, and each gets its own security group.
  ''' </summary>
  Public Property AddPurchaseOrderButton() As Button
  Public Property RefreshCurrentStockButton() As Button
  Public Property ExportReportButton() As Button


#Region "Filter Controls" 'controls

  'Allow FILTERS for (controls) on SCREENS (dynamically disable filter controls if dataaction not allowed) 
  '(in BaseScreenControl.RefreshHeaderPanel() underneath the indicator text update
#Region "DBSearchTextFilterTextBox" 'filter_control

  ''' <summary>
  ''' Free-text search input and its caption. Unlike the two selector inputs, both carry FullAccess
  ''' design permission.
  ''' </summary>
  Public Property DBSearchTextFilterTextBox() As NonMaskedTextBox
  Public Property DBSearchTextFilterTextBox_Label() As Label

#End Region

#Region "FilterSupplierIDFilterSelector" 'filter_control

  ''' <summary>
  ''' Supplier selector: a text box given ReadOnly design permission, paired with a '&gt;&gt;'
  ''' button and a caption label. The chosen supplier ID is held apart from the displayed text, in
  ''' the nullable property that follows.
  ''' </summary>
  Public Property FilterSupplierIDFilterSelector As NonMaskedTextBox
  ''' <summary>
  ''' Never set in the constructor, so it is Nothing until other code stores a supplier ID. The
  ''' selector's text and this ID are separate values, and code that fills one must also update the
  ''' other.
  ''' </summary>
  Public Property FilterSupplierID() As Nullable(Of Integer)
  Public Property FilterSupplierIDFilterSelector_Button() As Button
  Public Property FilterSupplierIDFilterSelector_Label() As Label

#End Region

#Region "FilterSupplierQuoteIDFilterComboBox" 'filter_control

  ''' <summary>
  ''' Each combo-box filter pairs a ComboBox with a white caption label. The constructor adds no
  ''' items or data source, so these lists are empty until other code fills them.
  ''' </summary>
  Public Property FilterSupplierQuoteIDFilterComboBox() As ComboBox
  Public Property FilterSupplierQuoteIDFilterComboBox_Label() As Label

#End Region

#Region "ProductTypeIDFilterComboBox" 'filter_control

  Public Property ProductTypeIDFilterComboBox() As ComboBox
  Public Property ProductTypeIDFilterComboBox_Label() As Label

#End Region

#Region "ProductCategoryIDFilterComboBox" 'filter_control

  Public Property ProductCategoryIDFilterComboBox() As ComboBox
  Public Property ProductCategoryIDFilterComboBox_Label() As Label

#End Region

#Region "ProductSubCategoryIDFilterComboBox" 'filter_control

  Public Property ProductSubCategoryIDFilterComboBox() As ComboBox
  Public Property ProductSubCategoryIDFilterComboBox_Label() As Label

#End Region

#Region "ProductTagIDFilterComboBox" 'filter_control

  Public Property ProductTagIDFilterComboBox() As ComboBox
  Public Property ProductTagIDFilterComboBox_Label() As Label

#End Region

#Region "IsOrganicFilterCheckBox" 'filter_control

  ''' <summary>
  ''' Each checkbox filter follows one pattern: a CheckBox marked IsFilter at height 23, plus a
  ''' white caption label ending in '?:'.
  ''' </summary>
  Public Property IsOrganicFilterCheckBox() As CheckBox
  Public Property IsOrganicFilterCheckBox_Label() As Label

#End Region

#Region "IsBiodynamicFilterCheckBox" 'filter_control

  Public Property IsBiodynamicFilterCheckBox() As CheckBox
  Public Property IsBiodynamicFilterCheckBox_Label() As Label

#End Region

#Region "IsFineWineFilterCheckBox" 'filter_control

  Public Property IsFineWineFilterCheckBox() As CheckBox
  Public Property IsFineWineFilterCheckBox_Label() As Label

#End Region

#Region "IsSparklingFilterCheckBox" 'filter_control

  Public Property IsSparklingFilterCheckBox() As CheckBox
  Public Property IsSparklingFilterCheckBox_Label() As Label

#End Region

#Region "IsVegetarianFilterCheckBox" 'filter_control

  Public Property IsVegetarianFilterCheckBox() As CheckBox
  Public Property IsVegetarianFilterCheckBox_Label() As Label

#End Region

#Region "IsVeganFilterCheckBox" 'filter_control

  Public Property IsVeganFilterCheckBox() As CheckBox
  Public Property IsVeganFilterCheckBox_Label() As Label

#End Region

#Region "IsAgencyFilterCheckBox" 'filter_control

  Public Property IsAgencyFilterCheckBox() As CheckBox
  Public Property IsAgencyFilterCheckBox_Label() As Label

#End Region

#Region "IsVindiesFilterCheckBox" 'filter_control

  Public Property IsVindiesFilterCheckBox() As CheckBox
  Public Property IsVindiesFilterCheckBox_Label() As Label

#End Region

#Region "ProducerIDFilterComboBox" 'filter_control

  Public Property ProducerIDFilterComboBox() As ComboBox
  Public Property ProducerIDFilterComboBox_Label() As Label

#End Region

#Region "ProductIDFilterSelector" 'filter_control

  ''' <summary>
  ''' Product selector built like the supplier one: a ReadOnly-permission text box, a '&gt;&gt;'
  ''' button, a caption label, and a separate nullable ProductID that starts as Nothing.
  ''' </summary>
  Public Property ProductIDFilterSelector As NonMaskedTextBox
  Public Property ProductID() As Nullable(Of Integer)
  Public Property ProductIDFilterSelector_Button() As Button
  Public Property ProductIDFilterSelector_Label() As Label

#End Region

#Region "VintageFilterTextBox" 'filter_control

  ''' <summary>
  ''' Typed as MaskedNumericTextBox(Of Integer), so vintage entry is numeric and bounded, unlike the
  ''' free-text search box.
  ''' </summary>
  Public Property VintageFilterTextBox() As MaskedNumericTextBox(Of Integer)
  Public Property VintageFilterTextBox_Label() As Label

#End Region

#Region "IsDutyPaidStockRequiredFilterCheckBox" 'filter_control

  ''' <summary>
  ''' These four checkbox filters line up by subject with the IsDutyPaidStockRequired,
  ''' HasDutyPaidStock, IsRecentLowDutyPaidStock and IsActive grid columns.
  ''' </summary>
  Public Property IsDutyPaidStockRequiredFilterCheckBox() As CheckBox
  Public Property IsDutyPaidStockRequiredFilterCheckBox_Label() As Label

#End Region

#Region "HasDutyPaidStockFilterCheckBox" 'filter_control

  Public Property HasDutyPaidStockFilterCheckBox() As CheckBox
  Public Property HasDutyPaidStockFilterCheckBox_Label() As Label

#End Region

#Region "IsRecentLowDutyPaidStockFilterCheckBox" 'filter_control

  Public Property IsRecentLowDutyPaidStockFilterCheckBox() As CheckBox
  Public Property IsRecentLowDutyPaidStockFilterCheckBox_Label() As Label

#End Region

#Region "IsActiveFilterCheckBox" 'filter_control

  Public Property IsActiveFilterCheckBox() As CheckBox
  Public Property IsActiveFilterCheckBox_Label() As Label

#End Region
#End Region

#Region "Private Filter Controls" 'controls

  ''' <summary>
  ''' A plain Boolean rather than a control, so it has no label or input. The constructor leaves it
  ''' at False, the Boolean default. It matches the IsStockItem grid column, which has no filter
  ''' control of its own.
  ''' </summary>
  Public Property IsStockItemFilter() As Boolean

#End Region


  ''' <summary>
  ''' Created near the end of the constructor, after every Grid_Columns property is assigned. It is
  ''' given the structure's type, not an instance.
  ''' </summary>
  Public Property Grid() As Grid

  ''' <summary>
  ''' Serves only as a holder for Shared column properties. No instance is created in this file, and
  ''' the Grid receives GetType(Grid_Columns). Because the properties are Shared they belong to the
  ''' type, so constructing a second Fields replaces the columns seen through the first one as well.
  ''' </summary>
  Friend Structure Grid_Columns

#Region "Auto-Generated System Columns"

    ''' <summary>
    ''' System columns are named by literal strings rather than by Movement_TotalStockList.Fields
    ''' members. All six are Text columns with no caption.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID() As GridColumn
    Public Shared Property COLUMN_HASCHANGED() As GridColumn
    Public Shared Property COLUMN_ISDELETED() As GridColumn
    Public Shared Property COLUMN_ERRORFLAG() As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON() As GridColumn
    Public Shared Property COLUMN_ERRORTEXT() As GridColumn

#End Region
#Region "Dropdown Filter Columns"

    ''' <summary>
    ''' Named after the fields the filter controls cover, plus IsStockItem and TrafficLightID. All
    ''' are created with Nothing captions and PermissionType.None, unlike the captioned ReadOnly
    ''' columns further down.
    ''' </summary>
    Public Shared Property FilterSupplierID() As GridColumn
    Public Shared Property FilterSupplierQuoteID() As GridColumn
    Public Shared Property HasDutyPaidStock() As GridColumn
    Public Shared Property IsActive() As GridColumn
    Public Shared Property IsAgency() As GridColumn
    Public Shared Property IsBiodynamic() As GridColumn
    Public Shared Property IsDutyPaidStockRequired() As GridColumn
    Public Shared Property IsFineWine() As GridColumn
    Public Shared Property IsOrganic() As GridColumn
    Public Shared Property IsRecentLowDutyPaidStock() As GridColumn
    Public Shared Property IsSparkling() As GridColumn
    Public Shared Property IsStockItem() As GridColumn
    Public Shared Property IsVegan() As GridColumn
    Public Shared Property IsVegetarian() As GridColumn
    Public Shared Property IsVindies() As GridColumn
    Public Shared Property ProducerID() As GridColumn
    Public Shared Property ProductCategoryID() As GridColumn
    Public Shared Property ProductID() As GridColumn
    Public Shared Property ProductSubCategoryID() As GridColumn
    Public Shared Property ProductTagID() As GridColumn
    Public Shared Property ProductTypeID() As GridColumn
    Public Shared Property TrafficLightID() As GridColumn

#End Region
#Region "Product Info"

    ''' <summary>
    ''' Product identity columns. ProductFullName and the separator after it are both pinned left,
    ''' so they stay together at the left edge when the grid scrolls sideways.
    ''' </summary>
    Public Shared Property ProductFullName As GridColumn
    ''' <summary>
    ''' The numeric suffixes in the separator names also appear in the literal name strings passed
    ''' to GridColumn. Renaming a separator property does not change its grid name, so both must be
    ''' edited together to stay matched.
    ''' </summary>
    Public Shared Property PostSeparator114590 As GridColumn
    Public Shared Property ProducerName As GridColumn
    Public Shared Property ProductNoText As GridColumn
    Public Shared Property Vintage As GridColumn

#End Region
#Region "Stock Calcs"

    ''' <summary>
    ''' Of the quantity and sales columns, the stock, pending, projected, required and 30/90-day
    ''' sales quantities get a Sum summary. The trigger and max targets, SalesDays,
    ''' DaysSinceLastSale and ItemCostPrice get None.
    ''' </summary>
    Public Shared Property CurrentDutyPaidStockQty As GridColumn
    Public Shared Property CurrentBondedStockQty As GridColumn
    Public Shared Property PendingDutyPaidPurchaseQty As GridColumn
    Public Shared Property PendingDutyPaidSaleQty As GridColumn
    Public Shared Property ProjectedDutyPaidStockQty As GridColumn
    Public Shared Property MinDutyPaidTargetQty As GridColumn
    Public Shared Property MaxDutyPaidTargetQty As GridColumn
    Public Shared Property DutyPaidRequiredQty As GridColumn
    Public Shared Property PostSeparator5961 As GridColumn
    Public Shared Property Last30DaySalesQty As GridColumn
    Public Shared Property Last90DaySalesQty As GridColumn
    Public Shared Property SalesDays As GridColumn
    Public Shared Property DaysSinceLastSale As GridColumn
    Public Shared Property PostSeparator5949 As GridColumn
    Public Shared Property ItemCostPrice As GridColumn

#End Region
#Region "View Related Dropdown menu"

    ''' <summary>
    ''' Right-pinned drop-down button column. Its menu items are built inline in the constructor.
    ''' </summary>
    Public Shared Property GridDropdownButton As GridColumn

#End Region

  End Structure

  ''' <summary>
  ''' Builds everything in dependency order, so that the Grid and TabStrip constructed at the end
  ''' receive objects that already exist. No input is checked. The user label reads the current
  ''' user's DisplayName and UserRole from settings here, so that user must already be available
  ''' when a Fields is constructed.
  ''' </summary>
  Public Sub New(ByVal configuration As Configuration)

    ' Stored first, though it is read only at the very end, when the tab strip's key handlers are
    ' set up.
    _cfg = configuration

    '*****************
    '*****HeaderBar***
    '*****************

    Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Total Stock"}
    Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
    ' The caption is built once from the current user's display name and role joined by ' - ', so
    ' a display name A with role B shows 'A - B'. A later change of user or role is not reflected
    ' unless the caption is reassigned. AutoSize is off and the text aligns top-right within
    ' whatever bounds the label is given.
    Me.HeaderPanelUserInfoLabel = New Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = System.Drawing.Color.White, _
      .TextAlignment = System.Drawing.ContentAlignment.TopRight}

    '*****************
    '*****FilterBar***
    '*****************

    Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White}
    ' Repeats the 'Filters' caption but is the only label here with vertical text orientation.
    Me.FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .TextOrientation = Orientation.Vertical}
    ' Collapse, expand, filter and clear buttons all use height 29, the same height as the three
    ' tab action buttons.
    Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
    Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
    ' By the ampersand access-key convention, '&Filter' and 'C&lear' take F and l, and the tab
    ' buttons take a, R and x, so no two buttons built here share an access letter.
    Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
    Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

    ' Starts with an empty caption and uses an explicit opaque RGB colour instead of the white
    ' used by the other filter labels.
    Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

    ' Only the filter-panel captions and the validation label get explicit FullAccess design
    ' permission here. The collapse, expand, filter and clear buttons keep whatever permission the
    ' Button type starts with.
    Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess

    Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess

    '*****************
    '*****Main Tabs***
    '*****************

    Me.GridTab = New Tab With {.Name = "Grid", .Caption = "Total Stock"}
    ' The grid tab belongs to the Stock Control security group, which also guards the refresh and
    ' export buttons. Generating a purchase order instead belongs to the Purchases group.
    Me.GridTab.ControlPermissions.SecurityGroup = "Stock Control"
    Me.AddPurchaseOrderButton = New Button With {.Caption = "Gener&ate Purchase Order", .Name = "AddPurchaseOrder", .Height = 29, _
      .IsDataAction = True}
    Me.AddPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchases"
    Me.RefreshCurrentStockButton = New Button With {.Caption = "&Refresh Current Stock", .Name = "RefreshCurrentStock", .Height = 29, _
      .IsDataAction = True}
    Me.RefreshCurrentStockButton.ControlPermissions.SecurityGroup = "Stock Control"
    ' Export is the one tab button created with IsDataAction False.
    Me.ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, _
      .IsDataAction = False}
    Me.ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"

#Region "Filter Controls" 'controls

    ' Each filter input is marked IsFilter and sized 23 high, and its Name repeats the property
    ' name as a string. Renaming a property does not change that string, so the two drift apart
    ' unless both are edited.
    Me.DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
    Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Search:"}
    Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess

    ' The supplier and product selector text boxes, together with their labels, are the only
    ' filter controls given ReadOnly design permission. Every other filter input and label gets
    ' FullAccess.
    Me.FilterSupplierIDFilterSelector = New NonMaskedTextBox With {.Name = "FilterSupplierIDFilterSelector", .IsFilter = True, .Height = 23}
    Me.FilterSupplierIDFilterSelector.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
    Me.FilterSupplierIDFilterSelector_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Supplier:"}
    Me.FilterSupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
    ' Created with only a caption: no Name, no height and no permission setting, unlike the input
    ' it sits beside.
    Me.FilterSupplierIDFilterSelector_Button = New Button With {.Caption = ">>"}
    Me.FilterSupplierQuoteIDFilterComboBox = New ComboBox With {.Name = "FilterSupplierQuoteIDFilterComboBox", .IsFilter = True, .Height = 23}
    Me.FilterSupplierQuoteIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.FilterSupplierQuoteIDFilterComboBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Supplier Quote:"}
    Me.FilterSupplierQuoteIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
    Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Product Type:"}
    Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductCategoryIDFilterComboBox = New ComboBox With {.Name = "ProductCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
    Me.ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductCategoryIDFilterComboBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Product Category:"}
    Me.ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductSubCategoryIDFilterComboBox = New ComboBox With {.Name = "ProductSubCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
    Me.ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductSubCategoryIDFilterComboBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Product Sub Category:"}
    Me.ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductTagIDFilterComboBox = New ComboBox With {.Name = "ProductTagIDFilterComboBox", .IsFilter = True, .Height = 23}
    Me.ProductTagIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductTagIDFilterComboBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Product Tag:"}
    Me.ProductTagIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    ' Checkbox filters differ only in Name and caption; each is created unchecked, with no state
    ' set beyond what the CheckBox type starts with.
    Me.IsOrganicFilterCheckBox = New CheckBox With {.Name = "IsOrganicFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsOrganicFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Organic?:"}
    Me.IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsBiodynamicFilterCheckBox = New CheckBox With {.Name = "IsBiodynamicFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsBiodynamicFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Biodynamic?:"}
    Me.IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsFineWineFilterCheckBox = New CheckBox With {.Name = "IsFineWineFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsFineWineFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Fine Wine?:"}
    Me.IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsSparklingFilterCheckBox = New CheckBox With {.Name = "IsSparklingFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsSparklingFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Sparkling?:"}
    Me.IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsVegetarianFilterCheckBox = New CheckBox With {.Name = "IsVegetarianFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsVegetarianFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Vegetarian?:"}
    Me.IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsVeganFilterCheckBox = New CheckBox With {.Name = "IsVeganFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsVeganFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Vegan?:"}
    Me.IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsAgencyFilterCheckBox = New CheckBox With {.Name = "IsAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsAgencyFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Agency?:"}
    Me.IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsVindiesFilterCheckBox = New CheckBox With {.Name = "IsVindiesFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsVindiesFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Vindies?:"}
    Me.IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    ' Producer is picked from a combo box, while product uses a selector with its own nullable ID,
    ' like supplier.
    Me.ProducerIDFilterComboBox = New ComboBox With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
    Me.ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProducerIDFilterComboBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Producer:"}
    Me.ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.ProductIDFilterSelector = New NonMaskedTextBox With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
    Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
    Me.ProductIDFilterSelector_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Product:"}
    Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
    Me.ProductIDFilterSelector_Button = New Button With {.Caption = ">>"}
    ' Accepts whole numbers from -2,000,000,000 to 2,000,000,000, a range inside Int32's limits of
    ' about ±2,147,483,647, so a value within the bounds cannot overflow Integer. 'd0' is the .NET
    ' decimal format with no minimum digit count, so 2015 shows as 2015 and -5 as -5.
    Me.VintageFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VintageFilterTextBox",
                                                                         .FormatString = "d0",
                                                                         .MinValue = -2000000000, .MaxValue = 2000000000,
                                                                         .IsFilter = True, .Height = 23}
    Me.VintageFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.VintageFilterTextBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Vintage:"}
    Me.VintageFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    ' The captions of these last four checkboxes, such as 'Show Required Qty Only?:' and 'Active
    ' Only?:', word each filter as a narrowing to a subset of rows.
    Me.IsDutyPaidStockRequiredFilterCheckBox = New CheckBox With {.Name = "IsDutyPaidStockRequiredFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsDutyPaidStockRequiredFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsDutyPaidStockRequiredFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Show Required Qty Only?:"}
    Me.IsDutyPaidStockRequiredFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.HasDutyPaidStockFilterCheckBox = New CheckBox With {.Name = "HasDutyPaidStockFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.HasDutyPaidStockFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.HasDutyPaidStockFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "DP In Stock Only?:"}
    Me.HasDutyPaidStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsRecentLowDutyPaidStockFilterCheckBox = New CheckBox With {.Name = "IsRecentLowDutyPaidStockFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsRecentLowDutyPaidStockFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsRecentLowDutyPaidStockFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Recent Low DP Stock?:"}
    Me.IsRecentLowDutyPaidStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsActiveFilterCheckBox = New CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
    Me.IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess
    Me.IsActiveFilterCheckBox_Label = New Label With {.ForeColor = System.Drawing.Color.White, .Caption = "Active Only?:"}
    Me.IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.FullAccess

#End Region

    '*****************
    '*****Grid****
    '*****************

    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Differs from the other system columns only in passing 21 as its fourth argument and being
    ' pinned left, so it stays at the left edge during horizontal scrolling.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' From here on, column names come from Movement_TotalStockList.Fields rather than literals, so
    ' a renamed field carries into these columns on recompile. ID columns are created as Numeric
    ' and flag columns as Boolean, and every column in this group passes Nothing for its caption
    ' and PermissionType.None.
    Grid_Columns.FilterSupplierID = New GridColumn(Movement_TotalStockList.Fields.FilterSupplierID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.FilterSupplierQuoteID = New GridColumn(Movement_TotalStockList.Fields.FilterSupplierQuoteID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.HasDutyPaidStock = New GridColumn(Movement_TotalStockList.Fields.HasDutyPaidStock, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.IsActive = New GridColumn(Movement_TotalStockList.Fields.IsActive, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsAgency = New GridColumn(Movement_TotalStockList.Fields.IsAgency, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsBiodynamic = New GridColumn(Movement_TotalStockList.Fields.IsBiodynamic, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsDutyPaidStockRequired = New GridColumn(Movement_TotalStockList.Fields.IsDutyPaidStockRequired, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsFineWine = New GridColumn(Movement_TotalStockList.Fields.IsFineWine, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsOrganic = New GridColumn(Movement_TotalStockList.Fields.IsOrganic, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsRecentLowDutyPaidStock = New GridColumn(Movement_TotalStockList.Fields.IsRecentLowDutyPaidStock, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsSparkling = New GridColumn(Movement_TotalStockList.Fields.IsSparkling, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' IsStockItem has no filter checkbox; the related member is the IsStockItemFilter Boolean.
    Grid_Columns.IsStockItem = New GridColumn(Movement_TotalStockList.Fields.IsStockItem, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVegan = New GridColumn(Movement_TotalStockList.Fields.IsVegan, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVegetarian = New GridColumn(Movement_TotalStockList.Fields.IsVegetarian, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsVindies = New GridColumn(Movement_TotalStockList.Fields.IsVindies, ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    Grid_Columns.ProducerID = New GridColumn(Movement_TotalStockList.Fields.ProducerID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductCategoryID = New GridColumn(Movement_TotalStockList.Fields.ProductCategoryID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductID = New GridColumn(Movement_TotalStockList.Fields.ProductID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductSubCategoryID = New GridColumn(Movement_TotalStockList.Fields.ProductSubCategoryID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductTagID = New GridColumn(Movement_TotalStockList.Fields.ProductTagID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductTypeID = New GridColumn(Movement_TotalStockList.Fields.ProductTypeID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' TrafficLightID is the only column in this group with no filter control or filter value on
    ' the same subject.
    Grid_Columns.TrafficLightID = New GridColumn(Movement_TotalStockList.Fields.TrafficLightID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

#Region "Product Info"
    ' The first captioned column, so every column assigned above it has no header text. It is
    ' ReadOnly under the Stock Control group and pinned left together with the separator that
    ' follows.
    Grid_Columns.ProductFullName = New GridColumn(Movement_TotalStockList.Fields.ProductFullName, ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.ReadOnly, False, False, False, False, 156, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.PostSeparator114590 = New GridColumn("PostSeparator114590", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Created like the uncaptioned ID columns, with a Nothing caption and PermissionType.None,
    ' unlike its neighbours in this region.
    Grid_Columns.ProducerName = New GridColumn(Movement_TotalStockList.Fields.ProducerName, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Passes 5 in the same argument position where ProductFullName passes 156 and most other
    ' columns pass Nothing.
    Grid_Columns.ProductNoText = New GridColumn(Movement_TotalStockList.Fields.ProductNoText, ColumnType.Text, "Product No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Numeric, right-aligned and captioned 'Vintage', with '#################' and 'd0' as its
    ' trailing format strings. As a .NET custom format, '#' prints only significant digits, so
    ' 2015 renders as '2015' and 0 renders as an empty string.
    Grid_Columns.Vintage = New GridColumn(Movement_TotalStockList.Fields.Vintage, ColumnType.Numeric, "Vintage", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
#End Region
#Region "Stock Calcs"
    ' ControlChars.CrLf splits the caption over two lines, here 'Current' above 'DP Stock'. The
    ' pattern '#####,###,###,###,##0.###' groups thousands and allows up to three optional
    ' decimals, so 12345.6789 becomes '12,345.679' and 5 stays '5'. 'g3' is the .NET general
    ' format with three significant digits, under which 12345.6789 shows as '1.23E+04'.
    Grid_Columns.CurrentDutyPaidStockQty = New GridColumn(Movement_TotalStockList.Fields.CurrentDutyPaidStockQty, ColumnType.Numeric, "Current" & ControlChars.CrLf & "DP Stock", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    Grid_Columns.CurrentBondedStockQty = New GridColumn(Movement_TotalStockList.Fields.CurrentBondedStockQty, ColumnType.Numeric, "Current" & ControlChars.CrLf & "Bonded Stock", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    Grid_Columns.PendingDutyPaidPurchaseQty = New GridColumn(Movement_TotalStockList.Fields.PendingDutyPaidPurchaseQty, ColumnType.Numeric, "Pending" & ControlChars.CrLf & "DP Purchase Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    Grid_Columns.PendingDutyPaidSaleQty = New GridColumn(Movement_TotalStockList.Fields.PendingDutyPaidSaleQty, ColumnType.Numeric, "Pending" & ControlChars.CrLf & "DP Sale Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    Grid_Columns.ProjectedDutyPaidStockQty = New GridColumn(Movement_TotalStockList.Fields.ProjectedDutyPaidStockQty, ColumnType.Numeric, "Projected" & ControlChars.CrLf & "DP Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' The trigger and max target columns pass ColumnSummaryType.None and Nothing for the summary
    ' format, so unlike the quantity columns around them they get no total.
    Grid_Columns.MinDutyPaidTargetQty = New GridColumn(Movement_TotalStockList.Fields.MinDutyPaidTargetQty, ColumnType.Numeric, "Trigger" & ControlChars.CrLf & "DP Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    Grid_Columns.MaxDutyPaidTargetQty = New GridColumn(Movement_TotalStockList.Fields.MaxDutyPaidTargetQty, ColumnType.Numeric, "Max Target" & ControlChars.CrLf & "DP Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    ' Goes back to a Sum summary with the same thousands pattern as the current-stock columns.
    Grid_Columns.DutyPaidRequiredQty = New GridColumn(Movement_TotalStockList.Fields.DutyPaidRequiredQty, ColumnType.Numeric, "Required" & ControlChars.CrLf & "DP Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' Separates the target and required quantities from the sales figures. It is not pinned,
    ' unlike the separator after ProductFullName.
    Grid_Columns.PostSeparator5961 = New GridColumn("PostSeparator5961", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
#End Region
#Region "Sales Info"
    ' Sales columns follow the stock quantity pattern: two-line captions, Sum totals and the same
    ' number formats.
    Grid_Columns.Last30DaySalesQty = New GridColumn(Movement_TotalStockList.Fields.Last30DaySalesQty, ColumnType.Numeric, "Last 30 Days" & ControlChars.CrLf & "DP Sales", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    Grid_Columns.Last90DaySalesQty = New GridColumn(Movement_TotalStockList.Fields.Last90DaySalesQty, ColumnType.Numeric, "Last 90 Days" & ControlChars.CrLf & "DP Sales", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    ' SalesDays and DaysSinceLastSale use 'n0', the .NET number format with group separators and
    ' no decimals, so 1234.6 shows as '1,235'. They pass 60 as the fourth argument and have no
    ' summary.
    Grid_Columns.SalesDays = New GridColumn(Movement_TotalStockList.Fields.SalesDays, ColumnType.Numeric, "Sales Days" & ControlChars.CrLf & "In Stock", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
    Grid_Columns.DaysSinceLastSale = New GridColumn(Movement_TotalStockList.Fields.DaysSinceLastSale, ColumnType.Numeric, "Days Since" & ControlChars.CrLf & "Last DP Sale", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

    Grid_Columns.PostSeparator5949 = New GridColumn("PostSeparator5949", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Captioned 'Avg Cost Price' and formatted with 'c2', the .NET currency format with two
    ' decimals, whose symbol and separators follow the current culture. It has no summary.
    Grid_Columns.ItemCostPrice = New GridColumn(Movement_TotalStockList.Fields.ItemCostPrice, ColumnType.Numeric, "Avg Cost Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

#End Region
#Region "View Related Dropdown menu"
    ' The column itself is pinned right with FullAccess under 'Universal Full Access', while each
    ' of its nine menu items names its own security group, such as Stock Control, Purchases or
    ' Sales. Every item passes 'GridDropdownButton', this column's name, as its fourth argument,
    ' and only GRID_VIEWSTOCK_MANAGEBUTTON passes True as its sixth.
    Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From
                                        {
                                          New DropDownButtonMenuItem("GRID_VIEWSTOCK_LOCATIONBUTTON", "Depot Stock >>", Nothing, "GridDropdownButton", "Stock Control", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_VIEWSTOCK_MANAGEBUTTON", "Manage Stock >>", Nothing, "GridDropdownButton", "Stock Control", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_VIEWPRODUCTPRICEBUTTON", "Product Prices >>", Nothing, "GridDropdownButton", "Product Prices", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_VIEWSUPPLIERPRICEBUTTON", "Supplier Prices >>", Nothing, "GridDropdownButton", "Supplier Prices", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product Details >>", Nothing, "GridDropdownButton", "Products", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_VIEWSTOCKTARGETBUTTON", "Stock Targets >>", Nothing, "GridDropdownButton", "Stock Control", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_VIEWSTOCK_MOVEMENTBUTTON", "Stock History >>", Nothing, "GridDropdownButton", "Stock Control", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_PENDINGBUTTON", "Pending Sales >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                                          New DropDownButtonMenuItem("GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON", "Purchase Analysis >>", Nothing, "GridDropdownButton", "Purchases", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
                                        }, Nothing, Nothing, Nothing)
#End Region

    ' Built only after every Grid_Columns property is set, and given the structure type, the
    ' ProductID field name and the Stock Control group. If the Grid reads the shared columns while
    ' it is being constructed, moving this step earlier would hand it Nothing values.
    Me.Grid = New Grid("Grid", GetType(Grid_Columns), Movement_TotalStockList.Fields.ProductID, Security.PermissionType.FullAccess, False, False, True, False, True, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

    ' Wraps GridTab in a one-item list and passes 'Grid', the same string used as GridTab.Name and
    ' as the Grid's name.
    Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
    ' Must come after Tabs is assigned, since calling it earlier would dereference Nothing. It
    ' passes the configuration stored at the start of the constructor.
    Me.Tabs.UseCustomKeyHandlers(_cfg)

  End Sub

End Class

End Namespace
