Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Main.Settings
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Base
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Namespace Product_Flag.List
''' <summary>
''' Holds the controls, tab and grid column definitions for the Product Flags list screen, exposed
''' through IFields.
''' </summary>
Public Class Fields
    Implements IFields

#Region " Declarations "

    ''' <summary>
    ''' Being ReadOnly, this field can only be assigned while the constructor runs. The
    ''' configuration later handed to the TabStrip key handlers is therefore fixed for the life of
    ''' this Fields object. Using another configuration means constructing a new Fields, which also
    ''' rebuilds every control and overwrites the shared grid columns.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region " Properties "

    '*************************************************************
    '* INTERFACE REQUIRED PROPERTIES
    '*************************************************************

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' The subtitle is built with a 12 point font and yellow text but no Caption. Unlike the title
    ''' and user info labels, it starts out blank, and any text it shows has to be written into its
    ''' Caption after construction.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' AutoSize is turned off and the text is aligned top right. The label keeps the size the
    ''' layout gives it, and a long display name and role run from its right edge instead of the
    ''' label growing to fit them.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' From this property down, none carries an Implements clause. Only the three header labels
    ''' above are bound to IFields members, so the filter panel controls, tabs, grid and filter
    ''' values are reached through the Fields type itself, not through the interface.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    ''' <summary>
    ''' Filter and Clear are built with Height 29, like the collapse, expand, Save and Cancel
    ''' buttons, so the panel and grid buttons share one height. The supplier "&gt;&gt;" button is
    ''' the one button in this class created without a Height.
    ''' </summary>
    Public Property FilterPanelFilterButton As Button
    ''' <summary>
    ''' The expanded and collapsed titles are two separate Label objects with the same caption, 14
    ''' point font and white text. A change to the caption or style of one has to be repeated on the
    ''' other.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    ''' <summary>
    ''' The validation label starts with an empty Caption. Unlike the white filter labels, it takes
    ''' its own colour from Color.FromArgb, so a message written into it stands apart from the field
    ''' captions.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' The auto-property initializer sets AppScreenID to 3999 before the constructor body runs, and
    ''' the constructor does not change it. Because it is a settable Integer?, callers can still
    ''' replace it or set it to Nothing afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 3999
    ''' <summary>
    ''' Tabs is assigned only at the very end of the constructor, from a list that holds GridTab
    ''' alone. It is still Nothing while the controls and grid columns are being built.
    ''' </summary>
    Public Property Tabs As TabStrip

    ''' <summary>
    ''' GridTab is the only Tab created. Its Name "Grid" is the same string given as the name of the
    ''' Grid control, and its Caption repeats the header title "Product Flags".
    ''' </summary>
    Public Property GridTab As Tab
    ''' <summary>
    ''' GridSaveButton is the only button in this class flagged IsDataAction. It is given no Name,
    ''' unlike the Cancel button.
    ''' </summary>
    Public Property GridSaveButton As Button
    ''' <summary>
    ''' GridCancelButton is the one button given a Name, "CancelButton", and that name differs from
    ''' the property name. The rule that a Name repeats its property name holds for the filter
    ''' inputs only.
    ''' </summary>
    Public Property GridCancelButton As Button

    '*************************************************************
    '* FILTER FIELDS
    '*************************************************************

    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    ''' <summary>
    ''' Every filter control has a companion property with the same name plus "_Label".
    ''' </summary>
    Public Property DBSearchTextFilterTextBox_Label As Label
    ''' <summary>
    ''' Combo boxes are created with no items here. Each of the nine ID filter combos, this one
    ''' included, has an invisible DBKey_NotReassiged grid column. That column's name comes from the
    ''' Product_FlagList field of the same base name, here PRODUCTTYPEID.
    ''' </summary>
    Public Property ProductTypeIDFilterComboBox As ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Category and sub-category are separate combos, each with its own hidden key column. Nothing
    ''' in this class links the choice in one list to the contents of the other.
    ''' </summary>
    Public Property ProductCategoryIDFilterComboBox As ComboBox
    Public Property ProductCategoryIDFilterComboBox_Label As Label
    Public Property ProductSubCategoryIDFilterComboBox As ComboBox
    Public Property ProductSubCategoryIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Each of the six flag filters from IsOrganic to IsVegan has a visible grid column of the same
    ''' base name with Full permission. A flag matched by this check box can also be ticked or
    ''' cleared directly in the grid.
    ''' </summary>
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
    ''' <summary>
    ''' Like the other ID combos, Producer gets only a Name, the IsFilter flag and a Height when it
    ''' is created. Its list contents and selected value are not set anywhere in this class.
    ''' </summary>
    Public Property ProducerIDFilterComboBox As ComboBox
    Public Property ProducerIDFilterComboBox_Label As Label
    ''' <summary>
    ''' The property and control are named SearchRegionID, while the label reads just "Region:". The
    ''' hidden grid column uses the SEARCHREGIONID field. A rename therefore has to cover the
    ''' property, the Name string, the column assignment and the Grid_Columns member.
    ''' </summary>
    Public Property SearchRegionIDFilterComboBox As ComboBox
    Public Property SearchRegionIDFilterComboBox_Label As Label
    ''' <summary>
    ''' This is the same NonMaskedTextBox type as the free-text search box. It is still flagged
    ''' IsFilter and given a Name that matches its property, even though its design permission is
    ''' ReadOnly.
    ''' </summary>
    Public Property SupplierIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' Like IsNotSelectionFilter, this filter value is a plain property and is not held in a
    ''' control. The supplier text box beside it is the only filter input with ReadOnly design
    ''' permission and a "&gt;&gt;" button.
    ''' </summary>
    Public Property SupplierID As Integer?
    ''' <summary>
    ''' Beyond lacking a Name, the supplier button has no Height and no IsFilter flag. It is the
    ''' only button here whose height is left to the control's default rather than set to 29.
    ''' </summary>
    Public Property SupplierIDFilterSelector_Button As Button
    Public Property SupplierIDFilterSelector_Label As Label
    ''' <summary>
    ''' IsAgency and IsVindies are the two agency flags that can be edited in the grid. Both of
    ''' their columns have Full permission and come last in the editable run, after IsVegan.
    ''' </summary>
    Public Property IsAgencyFilterCheckBox As CheckBox
    Public Property IsAgencyFilterCheckBox_Label As Label
    Public Property IsVindiesFilterCheckBox As CheckBox
    Public Property IsVindiesFilterCheckBox_Label As Label
    ''' <summary>
    ''' IsAgencyOrVindies is its own check box and is not worked out from the two above. This class
    ''' leaves it free to be ticked together with, or against, IsAgency and IsVindies.
    ''' </summary>
    Public Property IsAgencyOrVindiesFilterCheckBox As CheckBox
    Public Property IsAgencyOrVindiesFilterCheckBox_Label As Label
    ''' <summary>
    ''' This check box is likewise separate from IsAgencyOrVindies and is not simply its unticked
    ''' state, so both can be ticked at once. Its caption words the condition as "Not Agency Or
    ''' Vindies?".
    ''' </summary>
    Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CheckBox
    Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As Label
    ''' <summary>
    ''' Tag, variety and colour are plain ID combos built the same way, each with Full permission
    ''' and a hidden key column whose name matches.
    ''' </summary>
    Public Property ProductTagIDFilterComboBox As ComboBox
    Public Property ProductTagIDFilterComboBox_Label As Label
    Public Property ProductVarietyIDFilterComboBox As ComboBox
    Public Property ProductVarietyIDFilterComboBox_Label As Label
    Public Property ColourIDFilterComboBox As ComboBox
    Public Property ColourIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Vintage is the only numeric filter, typed MaskedNumericTextBox(Of Integer). The .NET integer
    ''' format string "d0" asks for no minimum digit count, so an entered 2015 is shown as 2015,
    ''' with no padding and no group separator.
    ''' </summary>
    Public Property VintageFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property VintageFilterTextBox_Label As Label
    Public Property ExciseCodeIDFilterComboBox As ComboBox
    Public Property ExciseCodeIDFilterComboBox_Label As Label
    ''' <summary>
    ''' This is the only date filter, and it gives a single lower bound, the "From" date; the class
    ''' builds no second date control. The custom format "dd/MM/yyyy" puts two-digit day and month
    ''' before a four-digit year, so day 5 of month 3 appears as 05 and then 03.
    ''' </summary>
    Public Property AddedDateFromFilterDatePicker As DatePicker
    Public Property AddedDateFromFilterDatePicker_Label As Label
    ''' <summary>
    ''' The check boxes from IsPending to IsActive follow the same order as their grid columns,
    ''' which are defined in that order further down.
    ''' </summary>
    Public Property IsPendingFilterCheckBox As CheckBox
    Public Property IsPendingFilterCheckBox_Label As Label
    Public Property IsWebAlwaysFilterCheckBox As CheckBox
    Public Property IsWebAlwaysFilterCheckBox_Label As Label
    Public Property IsWebIfStockFilterCheckBox As CheckBox
    Public Property IsWebIfStockFilterCheckBox_Label As Label
    Public Property IsWebBondedFilterCheckBox As CheckBox
    Public Property IsWebBondedFilterCheckBox_Label As Label
    Public Property IsWebDutyPaidFilterCheckBox As CheckBox
    Public Property IsWebDutyPaidFilterCheckBox_Label As Label
    Public Property HasStockFilterCheckBox As CheckBox
    Public Property HasStockFilterCheckBox_Label As Label
    ''' <summary>
    ''' IsActive is the last filter control. Its label "Active Only?:" and the grid header "Active?"
    ''' both refer to the ISACTIVE field.
    ''' </summary>
    Public Property IsActiveFilterCheckBox As CheckBox
    Public Property IsActiveFilterCheckBox_Label As Label

    ''' <summary>
    ''' Unlike every other filter, this one has no control or label of its own. Its name matches the
    ''' invisible IsNotSelection grid column.
    ''' </summary>
    Public Property IsNotSelectionFilter As Boolean

    '*************************************************************
    '* GRIDS DETAILS
    '*************************************************************

    Public Property Grid As Grid

#End Region

#Region " Construction and Destruction "

    ''' <summary>
    ''' Builds every control, the single tab and all the grid column definitions for the screen.
    ''' Nothing is loaded from data here.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' Kept for the TabStrip key handlers, which are set up at the end of the constructor.
        _cfg = configuration

        ' PRE TABS VAR DECLARATONS  ========================================================================
        Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Product Flags"}
        ' GetFont is called with a point size and two Booleans. Every label here passes False for
        ' both except the validation label, which passes True as the first. The sizes used are 14,
        ' 12, 8.25 and 8.
        Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once from WFSV.CurrentUser when the screen is constructed. It does
        ' not follow any later change to that user.
        Me.HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White}
        ' The collapsed title copies the expanded title's caption, font and colour and adds
        ' TextOrientation Vertical, so "Filters" runs vertically. Because the two are separate
        ' objects, only this one carries the orientation.
        Me.FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' The "<<" and ">>" captions contain no ampersand. Unlike Filter, Clear, Save and Cancel,
        ' these two buttons therefore get no keyboard access key.
        Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersand in each caption marks its access key. Filter uses Alt+F and Clear uses
        ' Alt+L, and on the grid Cancel uses Alt+C and Save uses Alt+S, so none of them clash.
        Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        ' The ampersand sits before the letter l, so Clear answers to Alt+L. Written as "&Clear"
        ' it would answer to Alt+C, the key that the grid's "&Cancel" button already uses.
        Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' The three-argument Color.FromArgb overload takes red, green and blue and sets alpha to
        ' 255, so the validation text colour is fully opaque.
        Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' The filter titles and the validation label get Full design permission like the filter
        ' controls. The header labels are left at their default.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' TABS  ============================================================================================
        ' set up Grid tab
        Me.GridTab = New Tab With {.Name = "Grid", .Caption = "Product Flags"}
        ' "Products" is the same security group given to the Save button, the Grid and every
        ' visible grid column. The tab's Name "Grid" is passed again as a string to the TabStrip
        ' constructor at the end, so renaming one means renaming the other.
        Me.GridTab.ControlPermissions.SecurityGroup = "Products"

        ' Grid controls
        Me.GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Only Save is flagged IsDataAction and put in the "Products" group; Cancel has neither.
        ' Neither button takes a default tab stop.
        Me.GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton.ControlPermissions.SecurityGroup = "Products"

        ' Each control's Name repeats its property name; keep the two in step when renaming. Every
        ' filter input is flagged IsFilter.
        Me.DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        ' The free-text search box and AddedDateFromFilterDatePicker are the two filter inputs
        ' with no matching column in Grid_Columns. Every other filter input shares its base name
        ' with a grid column.
        Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        ' Like every filter label, this one gets no Name and no IsFilter flag. It has only white
        ' text, a caption ending in a colon and the same design permission as the control it
        ' names.
        Me.DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
        Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Full here and ReadOnly on the supplier pair are the only two design permission levels
        ' that this constructor gives to filter controls and their labels.
        Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
        Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ProductCategoryIDFilterComboBox = New ComboBox With {.Name = "ProductCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ProductCategoryIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Category:"}
        Me.ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ProductSubCategoryIDFilterComboBox = New ComboBox With {.Name = "ProductSubCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ProductSubCategoryIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Sub Category:"}
        Me.ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' Check boxes are given Height 23, the same as the text boxes, combos, numeric box and
        ' date picker, so every filter input is built at one height.
        Me.IsOrganicFilterCheckBox = New CheckBox With {.Name = "IsOrganicFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        ' Each check box caption ends in "?:", while the matching grid header drops the colon.
        ' "Organic?:" here pairs with the column caption "Organic?".
        Me.IsOrganicFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Organic?:"}
        Me.IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsBiodynamicFilterCheckBox = New CheckBox With {.Name = "IsBiodynamicFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsBiodynamicFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Biodynamic?:"}
        Me.IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsFineWineFilterCheckBox = New CheckBox With {.Name = "IsFineWineFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsFineWineFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Fine Wine?:"}
        Me.IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsSparklingFilterCheckBox = New CheckBox With {.Name = "IsSparklingFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsSparklingFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Sparkling?:"}
        Me.IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsVegetarianFilterCheckBox = New CheckBox With {.Name = "IsVegetarianFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsVegetarianFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Vegetarian?:"}
        Me.IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsVeganFilterCheckBox = New CheckBox With {.Name = "IsVeganFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsVeganFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Vegan?:"}
        Me.IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ProducerIDFilterComboBox = New ComboBox With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ProducerIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Producer:"}
        Me.ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.SearchRegionIDFilterComboBox = New ComboBox With {.Name = "SearchRegionIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.SearchRegionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.SearchRegionIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Region:"}
        Me.SearchRegionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.SupplierIDFilterSelector = New NonMaskedTextBox With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
        ' The supplier selector and its label are ReadOnly by design permission, while every other
        ' filter control is Full. The ">>" button beside them gets no Name and no permissions
        ' here.
        Me.SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.SupplierIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Supplier:"}
        Me.SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        Me.SupplierIDFilterSelector_Button = New Button With {.Caption = ">>"}

        Me.IsAgencyFilterCheckBox = New CheckBox With {.Name = "IsAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Agency?:"}
        Me.IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsVindiesFilterCheckBox = New CheckBox With {.Name = "IsVindiesFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsVindiesFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Vindies?:"}
        Me.IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsAgencyOrVindiesFilterCheckBox = New CheckBox With {.Name = "IsAgencyOrVindiesFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsAgencyOrVindiesFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Agency Or Vindies?:"}
        Me.IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsNotAgencyAndNotVindiesFilterCheckBox = New CheckBox With {.Name = "IsNotAgencyAndNotVindiesFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsNotAgencyAndNotVindiesFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Not Agency Or Vindies?:"}
        Me.IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ProductTagIDFilterComboBox = New ComboBox With {.Name = "ProductTagIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProductTagIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ProductTagIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Tag:"}
        Me.ProductTagIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ProductVarietyIDFilterComboBox = New ComboBox With {.Name = "ProductVarietyIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ProductVarietyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ProductVarietyIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Variety:"}
        Me.ProductVarietyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ColourIDFilterComboBox = New ComboBox With {.Name = "ColourIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ColourIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ColourIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Colour:"}
        Me.ColourIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' Both limits lie inside the Integer range, which tops out at 2,147,483,647, so any value
        ' the box accepts converts to Integer without overflow.
        Me.VintageFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "VintageFilterTextBox", .FormatString = "d0", .MinValue = -2000000000D, .MaxValue = 2000000000D, .IsFilter = True, .Height = 23}
        Me.VintageFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        ' The label reads just "Vintage:". Apart from the limits set on the box above, nothing in
        ' this class restricts the value to a range of years.
        Me.VintageFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Vintage:"}
        Me.VintageFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.ExciseCodeIDFilterComboBox = New ComboBox With {.Name = "ExciseCodeIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.ExciseCodeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.ExciseCodeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Excise Code:"}
        Me.ExciseCodeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' CDate reads these strings with the current culture, but day and month are both 01, so on
        ' any locale the range is 1 January 1900 to 1 January 2050. The display format puts the
        ' day first.
        Me.AddedDateFromFilterDatePicker = New DatePicker With {.Name = "AddedDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        ' The date picker gets Full design permission like the other filter inputs. It is the only
        ' filter whose MinValue and MaxValue are dates rather than numbers.
        Me.AddedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Full
        ' The caption "Added Since Date:" describes the single bound that the picker holds.
        Me.AddedDateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Added Since Date:"}
        Me.AddedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsPendingFilterCheckBox = New CheckBox With {.Name = "IsPendingFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsPendingFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsPendingFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Pending?:"}
        Me.IsPendingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsWebAlwaysFilterCheckBox = New CheckBox With {.Name = "IsWebAlwaysFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsWebAlwaysFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsWebAlwaysFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Web List Always?:"}
        Me.IsWebAlwaysFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsWebIfStockFilterCheckBox = New CheckBox With {.Name = "IsWebIfStockFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsWebIfStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsWebIfStockFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Web List if in Stock?:"}
        Me.IsWebIfStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsWebBondedFilterCheckBox = New CheckBox With {.Name = "IsWebBondedFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsWebBondedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsWebBondedFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Bonded Web List?:"}
        Me.IsWebBondedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsWebDutyPaidFilterCheckBox = New CheckBox With {.Name = "IsWebDutyPaidFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsWebDutyPaidFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsWebDutyPaidFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Duty Paid Web List?:"}
        Me.IsWebDutyPaidFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.HasStockFilterCheckBox = New CheckBox With {.Name = "HasStockFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.HasStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        ' This label covers both duty paid and bonded stock, while the matching grid column is
        ' headed only "In Stock?".
        Me.HasStockFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "DP & Bonded In Stock Only?:"}
        Me.HasStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        Me.IsActiveFilterCheckBox = New CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
        Me.IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        Me.IsActiveFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Active Only?:"}
        Me.IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' Set up Grid Columns ==============================================================================
        ' Static Grid Columns
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Ignore, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The bookkeeping columns are all ColumnType.Ignore and Invisible. Their names are literal
        ' strings, not Product_FlagList field constants.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Ignore, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The bookkeeping columns pass Nothing for the caption and the security group. Apart from
        ' COLUMN_ERRORBUTTON, they also pass Nothing for the width, so none of them belongs to the
        ' "Products" group.
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Ignore, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Ignore, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only bookkeeping column given a width (21) and pinned left, so it has a
        ' fixed place at the left edge whenever it is shown.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Ignore, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' COLUMN_ERRORTEXT is the last of the six bookkeeping definitions. Adding another
        ' bookkeeping column means both declaring a Shared property in Grid_Columns and assigning
        ' it here.
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Ignore, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Table Grid Columns
        Grid_Columns.ColourID = New GridColumn(Product_FlagList.Fields.COLOURID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ExciseCodeID = New GridColumn(Product_FlagList.Fields.EXCISECODEID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These three are CheckBox columns but Invisible, so users can neither see nor edit them.
        ' They share their names with the IsAgencyOrVindies, IsNotAgencyAndNotVindies and
        ' IsNotSelection filters.
        Grid_Columns.IsAgencyOrVindies = New GridColumn(Product_FlagList.Fields.ISAGENCYORVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotAgencyAndNotVindies = New GridColumn(Product_FlagList.Fields.ISNOTAGENCYANDNOTVINDIES, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotSelection = New GridColumn(Product_FlagList.Fields.ISNOTSELECTION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProducerID = New GridColumn(Product_FlagList.Fields.PRODUCERID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductCategoryID = New GridColumn(Product_FlagList.Fields.PRODUCTCATEGORYID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' PRODUCTID is also the key field passed to the Grid constructor, so this column must stay
        ' defined even though it is invisible.
        Grid_Columns.ProductID = New GridColumn(Product_FlagList.Fields.PRODUCTID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductSubCategoryID = New GridColumn(Product_FlagList.Fields.PRODUCTSUBCATEGORYID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductTagID = New GridColumn(Product_FlagList.Fields.PRODUCTTAGID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductTypeID = New GridColumn(Product_FlagList.Fields.PRODUCTTYPEID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProductVarietyID = New GridColumn(Product_FlagList.Fields.PRODUCTVARIETYID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SearchRegionID = New GridColumn(Product_FlagList.Fields.SEARCHREGIONID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The SupplierID column shares its name with the SupplierID filter property, not with the
        ' selector text box, whose Name is SupplierIDFilterSelector.
        Grid_Columns.SupplierID = New GridColumn(Product_FlagList.Fields.SUPPLIERID, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Vintage is declared DBKey_NotReassiged like the ID columns, although its filter is a
        ' numeric text box rather than a combo. Because the column is Invisible, vintage values
        ' are not shown in this grid.
        Grid_Columns.Vintage = New GridColumn(Product_FlagList.Fields.VINTAGE, ColumnType.DBKey_NotReassiged, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The product number and name are pinned left and read-only, so they stay in view while
        ' the flag columns scroll.
        Grid_Columns.ProductNoText = New GridColumn(Product_FlagList.Fields.PRODUCTNOTEXT, ColumnType.Ignore, "Product" & vbCrLf & "No", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Both pinned product columns use ColumnType.Ignore, the same type as the bookkeeping
        ' columns. Unlike those, they are ReadOnly rather than Invisible, have captions and belong
        ' to the "Products" group.
        Grid_Columns.ProductFullName = New GridColumn(Product_FlagList.Fields.PRODUCTFULLNAME, ColumnType.Ignore, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 156, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The separator is pinned left with a width of 5, after the two product columns, so it
        ' marks the right edge of the pinned block.
        Grid_Columns.PostSeparator101619 = New GridColumn("PostSeparator101619", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The flags from IsOrganic to IsVindies, plus IsPending, are the editable ones. Each has
        ' Full permission, the "Products" group and a width of 60, and is centred.
        Grid_Columns.IsOrganic = New GridColumn(Product_FlagList.Fields.ISORGANIC, ColumnType.CheckBox, "Organic?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' In the argument after the four Booleans, the flag columns pass Nothing, while
        ' ProductNoText and ProductFullName pass 5 and 156. Those two values are set only on the
        ' pinned product columns.
        Grid_Columns.IsBiodynamic = New GridColumn(Product_FlagList.Fields.ISBIODYNAMIC, ColumnType.CheckBox, "Biodynamic?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsFineWine = New GridColumn(Product_FlagList.Fields.ISFINEWINE, ColumnType.CheckBox, "Fine Wine?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsSparkling = New GridColumn(Product_FlagList.Fields.ISSPARKLING, ColumnType.CheckBox, "Sparkling?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsVegetarian = New GridColumn(Product_FlagList.Fields.ISVEGETARIAN, ColumnType.CheckBox, "Vegetarian?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsVegan = New GridColumn(Product_FlagList.Fields.ISVEGAN, ColumnType.CheckBox, "Vegan?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsAgency and IsVindies keep Full permission here, while the combined IsAgencyOrVindies
        ' and IsNotAgencyAndNotVindies columns above are Invisible. Nothing in this class updates
        ' those hidden columns when either flag is edited.
        Grid_Columns.IsAgency = New GridColumn(Product_FlagList.Fields.ISAGENCY, ColumnType.CheckBox, "Agency?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsVindies = New GridColumn(Product_FlagList.Fields.ISVINDIES, ColumnType.CheckBox, "Vindies?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsPending is placed after IsVindies, so it closes the editable block just before the six
        ' ReadOnly columns. This matches the order of the filter check boxes.
        Grid_Columns.IsPending = New GridColumn(Product_FlagList.Fields.ISPENDING, ColumnType.CheckBox, "Pending?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The web listing, stock and active columns are ReadOnly. They can be shown and matched by
        ' their filter check boxes, but they cannot be changed from this grid.
        Grid_Columns.IsWebAlways = New GridColumn(Product_FlagList.Fields.ISWEBALWAYS, ColumnType.CheckBox, "Web List" & vbCrLf & "Always?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf in the caption splits the header over two lines, with "Web List" above "if in
        ' Stock?". The other three web columns use the same two-line form.
        Grid_Columns.IsWebIfStock = New GridColumn(Product_FlagList.Fields.ISWEBIFSTOCK, ColumnType.CheckBox, "Web List" & vbCrLf & "if in Stock?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsWebBonded = New GridColumn(Product_FlagList.Fields.ISWEBBONDED, ColumnType.CheckBox, "Bonded" & vbCrLf & "Web List?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsWebDutyPaid = New GridColumn(Product_FlagList.Fields.ISWEBDUTYPAID, ColumnType.CheckBox, "Duty Paid" & vbCrLf & "Web List?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasStock = New GridColumn(Product_FlagList.Fields.HASSTOCK, ColumnType.CheckBox, "In Stock?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsActive is the last table column. Only the EditProductButton column is defined after
        ' it, and that column is pinned to the right edge.
        Grid_Columns.IsActive = New GridColumn(Product_FlagList.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Buttons
        Grid_Columns.EditProductButton = New GridColumn("GRID_EDITPRODUCTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "Products", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Set up Grid Controls =============================================================================
        Me.Grid = New Grid("Grid",
        GetType(Grid_Columns),
        Product_FlagList.Fields.PRODUCTID,
        PermissionType.Full, False, False, False, False, True, False, "Products", False, Nothing, Nothing, Nothing, False, False)

        ' Set up the TabStrip =============================================================================
        Me.Tabs = New TabStrip(New List(Of Tab) From {Me.GridTab}, "Grid")
        ' This must run after Tabs is assigned, and it uses the configuration passed to the
        ' constructor.
        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#End Region

    ''' <summary>
    ''' Every member is Shared, so these column definitions belong to the type, not to a Fields
    ''' instance. Each new Fields overwrites all of them, and a screen already open then reads the
    ''' newest set. The Grid is given GetType(Grid_Columns) rather than the column objects, so every
    ''' property here must be assigned in the constructor before the Grid is created; one left
    ''' unassigned stays Nothing.
    ''' </summary>
    Friend Structure Grid_Columns

#Region " Static Grid Columns "

        ''' <summary>
        ''' Every member is a Shared property in a structure that has no instance members.
        ''' Grid_Columns is used only as a type and as a holder for these values, so an instance of
        ''' it would carry no data.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
#End Region

#Region " Table Grid Columns "

        ''' <summary>
        ''' The table columns are declared in the same order in which the constructor assigns them.
        ''' Keeping the two lists in step makes it easy to check that every declared column is
        ''' assigned.
        ''' </summary>
        Public Shared Property ColourID As GridColumn
        Public Shared Property ExciseCodeID As GridColumn
        Public Shared Property IsAgencyOrVindies As GridColumn
        Public Shared Property IsNotAgencyAndNotVindies As GridColumn
        Public Shared Property IsNotSelection As GridColumn
        Public Shared Property ProducerID As GridColumn
        Public Shared Property ProductCategoryID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property ProductSubCategoryID As GridColumn
        Public Shared Property ProductTagID As GridColumn
        Public Shared Property ProductTypeID As GridColumn
        Public Shared Property ProductVarietyID As GridColumn
        Public Shared Property SearchRegionID As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property Vintage As GridColumn
        Public Shared Property ProductNoText As GridColumn
        Public Shared Property ProductFullName As GridColumn
        ''' <summary>
        ''' The digits belong to the name, which is also passed as the literal string
        ''' "PostSeparator101619" to GridColumn. Renaming the property without changing that string
        ''' leaves the two names out of step.
        ''' </summary>
        Public Shared Property PostSeparator101619 As GridColumn
        ''' <summary>
        ''' From IsOrganic to IsActive, the declarations follow the order of the display columns
        ''' built in the constructor: the editable flags first, then the ReadOnly web, stock and
        ''' active columns.
        ''' </summary>
        Public Shared Property IsOrganic As GridColumn
        Public Shared Property IsBiodynamic As GridColumn
        Public Shared Property IsFineWine As GridColumn
        Public Shared Property IsSparkling As GridColumn
        Public Shared Property IsVegetarian As GridColumn
        Public Shared Property IsVegan As GridColumn
        Public Shared Property IsAgency As GridColumn
        Public Shared Property IsVindies As GridColumn
        Public Shared Property IsPending As GridColumn
        Public Shared Property IsWebAlways As GridColumn
        Public Shared Property IsWebIfStock As GridColumn
        Public Shared Property IsWebBonded As GridColumn
        Public Shared Property IsWebDutyPaid As GridColumn
        Public Shared Property HasStock As GridColumn
        Public Shared Property IsActive As GridColumn

#End Region

#Region " Buttons "

        ''' <summary>
        ''' EditProductButton is declared in its own region and assigned from the
        ''' "GRID_EDITPRODUCTBUTTON" column, which is a Button column pinned right, 29 wide and with
        ''' Full permission. It is the only column whose first Boolean argument is True.
        ''' </summary>
        Public Shared Property EditProductButton As GridColumn

#End Region

    End Structure

End Class
End Namespace
