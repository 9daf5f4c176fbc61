Imports QUAVIRA.Common


Namespace WineSearcherReport.List
''' <summary>
''' Holds every control and grid column definition for the Wine Searcher Report list screen. The
''' IFields members cover the header, the filter panel, the tabs and the screen ID. The remaining
''' properties are specific to this screen.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' This is stored by the constructor and, in this file, used only to set up the tab strip's
    ''' custom key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    '
    'Header Panel Fields
    '
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Of the properties declared in this class, only the three header labels carry an Implements
    ''' clause, so they are the only ones reachable through an IFields reference. The filter panel,
    ''' tab, grid and AppScreenID properties below are plain public members and can be reached only
    ''' through a reference typed as Fields. The title label is created with GetFont(14), the
    ''' subtitle with GetFont(12) and this user label with GetFont(8.25).
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the title and subtitle labels, this one is created with AutoSize off and TopRight
    ''' text alignment. Its caption is the only header text built from runtime data rather than from
    ''' a literal, and the constructor composes it once from CurrentUser.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    '
    'Filter Panel Fields
    '
    Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Filter and Clear are created as bare buttons, each with a caption and Height 29. No click
    ''' handler is attached to either anywhere in this class, so any behaviour they have is attached
    ''' outside it.
    ''' </summary>
    Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' The expanded and collapsed labels both read "Filters" at GetFont(14) in white. This class
    ''' only builds them and does not decide which one is on view at a given moment.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Collapse and expand use "&lt;&lt;" and "&gt;&gt;" with no &amp; in the caption, so unlike
    ''' Filter, Clear and Export they get no keyboard access key.
    ''' </summary>
    Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Its font is GetFont(8, True) and its colour is a custom RGB value rather than a named
    ''' colour. Nothing in this class writes a message into it after construction.
    ''' </summary>
    Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The initializer runs as each instance is created, before the rest of the constructor body,
    ''' so every Fields object starts with 310. Because the type is Integer?, it can later be set to
    ''' Nothing. This class never reads or changes it again.
    ''' </summary>
    Public Property AppScreenID As Integer? = 310
    '
    ' Main Search Tabs
    '
    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
    '
    ' Main Tab
    '
    Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

    ''' <summary>
    ''' Of all the buttons built here, only this one gets a Name ("ExportReport"), the IsDataAction
    ''' flag and a security group. The Filter, Clear, collapse, expand and product "&gt;&gt;"
    ''' buttons get none of these.
    ''' </summary>
    Public Property ExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button
    '
    'Filter Panel Lookups
    '
    Public Property ProductTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>
    ''' Every filter input has a companion property whose name is the input's name plus "_Label",
    ''' for example ProductTypeIDFilterComboBox and ProductTypeIDFilterComboBox_Label. The
    ''' constructor gives each pair the same DesignPermissionType. That is None for every pair
    ''' except the product selector pair, which is ReadOnly.
    ''' </summary>
    Public Property ProductTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The product type, category and sub-category combo boxes are created independently. This
    ''' class loads no items into them and links no selection between them.
    ''' </summary>
    Public Property ProductCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProductSubCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductSubCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The eight filter check boxes line up by name with the eight Boolean grid columns. For
    ''' example, IsOrganicFilterCheckBox matches Grid_Columns.IsOrganic, and
    ''' HasNoSellingPriceFilterCheckBox matches Grid_Columns.HasNoSellingPrice. Only the names
    ''' match; nothing in this class ties a check box to its column.
    ''' </summary>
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
    ''' <summary>
    ''' The producer filter shares its name stem with the ProducerID grid column, which has no
    ''' caption. The readable producer text appears separately in the ProducerName column, headed
    ''' "Producer".
    ''' </summary>
    Public Property ProducerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProducerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The property is named for locations, but the constructor captions its label "Depot:". The
    ''' grid's LocationName column is likewise headed "Depot". Changing either caption does not
    ''' change the other, because both are separate literals.
    ''' </summary>
    Public Property LocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property LocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The product filter is a NonMaskedTextBox rather than a combo box, yet it is flagged IsFilter
    ''' like the other inputs. The chosen product's ID is kept apart in the ProductID property
    ''' below, and ProductIDFilterSelector_Button supplies the "&gt;&gt;" button beside it.
    ''' </summary>
    Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' This is kept separate from ProductIDFilterSelector, whose DesignPermissionType is ReadOnly.
    ''' The type is nullable, so the screen can hold no product at all.
    ''' </summary>
    Public Property ProductID As Integer?
    ''' <summary>
    ''' This button is created with only the caption "&gt;&gt;", the same text as
    ''' FilterPanelExpandButton. It gets no Name, no Height and no DesignPermissionType, so all
    ''' three stay at the Button's defaults.
    ''' </summary>
    Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Stock type is filtered through this combo, which shares its name stem with the numeric
    ''' StockTypeID grid column. The readable value is shown separately in StockTypeName, headed
    ''' "Stock Type".
    ''' </summary>
    Public Property StockTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StockTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' HasSellingPrice and HasNoSellingPrice are two separate check boxes rather than one
    ''' three-state control, so both can be ticked at once. This class applies no rule between them.
    ''' </summary>
    Public Property HasSellingPriceFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasSellingPriceFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' HasNoSellingPrice is its own Boolean field in the report data, with its own grid column.
    ''' This class does not derive it from HasSellingPrice.
    ''' </summary>
    Public Property HasNoSellingPriceFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasNoSellingPriceFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    '
    ' Main List Grid
    '
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' The order of the steps matters. Each Grid_Columns property is assigned before the grid is
    ''' built, because the grid receives only the type. GridTab exists before the TabStrip that
    ''' lists it. UseCustomKeyHandlers runs last, on the finished TabStrip. Every call builds new
    ''' controls and replaces the shared column definitions.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        ' The field is ReadOnly, so only a constructor can assign it. It is stored before anything
        ' else but read only by the last statement, UseCustomKeyHandlers, and the reference is
        ' then kept for the lifetime of this Fields instance.
        _cfg = configuration

        ' The caption "Wine Searcher Report" appears here and again as GridTab's caption. They are
        ' separate literals, so renaming the report means editing both.
        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Wine Searcher Report"
            }
        ' The subtitle is the only header label created without a caption. It is also the only one
        ' coloured Color.Yellow instead of white.
        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
            }
        ' This caption is built once, when Fields is constructed, so a later change of current
        ' user is not reflected. CurrentUser must already be set at this point, because reading
        ' DisplayName through a Nothing user throws. A Nothing DisplayName or UserRole
        ' concatenates as an empty string.
        Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
            }

        '
        'Filter Panel Fields
        '
        Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White
            }
        ' Both filter labels read "Filters", one for each panel state. This one is drawn
        ' vertically to fit the collapsed panel.
        Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Filters",
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
            }
        ' The collapse and expand buttons share Height 29 with Filter, Clear and Export. Their
        ' captions are plain arrows, so they rely on the caption text alone.
        Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "<<",
            .Height = 29
            }
        ' Every button that is given a Height, here and below, uses 29, while the filter inputs
        ' use 23. The product ">>" button is the one button left at its default height.
        Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = ">>",
            .Height = 29
            }
        ' The & before a letter marks its WinForms access key. On this screen the keys are F for
        ' Filter, L for Clear and X for Export to Excel. A new caption should pick a letter not
        ' already in use.
        Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "&Filter",
            .Height = 29
            }
        Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "C&lear",
            .Height = 29
            }

        ' This starts with no text. FromArgb with three values takes red, green and blue and is
        ' fully opaque.
        Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "",
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True),
            .ForeColor = Color.FromArgb(255, 247, 91)
            }

        ' These three labels are the only controls outside the filter inputs that get a
        ' DesignPermissionType in this class. The header labels and the collapse, expand, Filter
        ' and Clear buttons keep whatever their ControlPermissions start with. Each line reads
        ' ControlPermissions from the new label, so the label's constructor must already have
        ' created that object; otherwise the assignment throws a NullReferenceException.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        '
        ' Main Tab
        '
        Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
            .Name = "Grid",
            .Caption = "Wine Searcher Report"
            }
        ' "Stock Control" is also the security group of the export button, the grid and most data
        ' columns. The string has to be spelled the same everywhere to name the same group.
        Me.GridTab.ControlPermissions.SecurityGroup = "Stock Control"

        Me.ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "E&xport to Excel",
            .Name = "ExportReport",
            .Height = 29
            }
        ' The export button is named "ExportReport" and is in the same "Stock Control" group as
        ' the grid tab.
        Me.ExportReportButton.IsDataAction = True
        ' IsDataAction and the group are both set after the With initializer, on the finished
        ' button. This line reads ControlPermissions from the new button, so the Button
        ' constructor must have created that object, or the line throws a NullReferenceException.
        Me.ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"

        '
        'Filter Panel Lookups
        '

        Me.ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProductTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
            }
        ' Each filter input's Name is a literal copy of its property name, here
        ' "ProductTypeIDFilterComboBox", while the labels get no Name at all. The string does not
        ' follow a property rename, so change both together to keep them equal.
        Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' Filter labels set only a white ForeColor and a caption ending in a colon. Unlike the
        ' panel title labels, they never call GetFont, so they keep the Label's default font.
        Me.ProductTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = Color.White,
            .Caption = "Product Type:"
            }
        ' A label and its input always share one DesignPermissionType, so the pair is configured
        ' as a unit. Here both are None.
        Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' Height 23 is shared by every combo box, every check box and the product text box. It is
        ' smaller than the 29 used by the buttons.
        Me.ProductCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProductCategoryIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.ProductCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = Color.White,
            .Caption = "Product Category:"
            }
        Me.ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' Among the combo-box blocks, only the property name, the Name string and the label
        ' caption vary. The layout values and the permission are identical in each.
        Me.ProductSubCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProductSubCategoryIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.ProductSubCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = Color.White,
            .Caption = "Product Sub Category:"
            }
        Me.ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' IsFilter True is set on every combo box, every check box and the product text box, and
        ' on none of the buttons or labels. A new filter input should set it as well so that it
        ' matches the others.
        Me.IsOrganicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsOrganicFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        ' Check boxes take the same None permission as the combos. Each block sets it on its own
        ' line, and no shared helper is used, so changing the permission for one kind of filter
        ' means editing every block of that kind.
        Me.IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' The six product-attribute check box captions end in "?:", while the two selling-price
        ' captions further down end in ":" alone.
        Me.IsOrganicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Organic?:"
            }
        Me.IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsBiodynamicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsBiodynamicFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsBiodynamicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Biodynamic?:"
            }
        Me.IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsFineWineFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsFineWineFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsFineWineFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Fine Wine?:"
            }
        Me.IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsSparklingFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsSparklingFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsSparklingFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Sparkling?:"
            }
        Me.IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' Vegetarian and Vegan are separate filters, each with its own Boolean grid column.
        ' Nothing here makes ticking Vegan imply Vegetarian, or the reverse.
        Me.IsVegetarianFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsVegetarianFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsVegetarianFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Vegetarian?:"
            }
        Me.IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsVeganFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsVeganFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.IsVeganFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Vegan?:"
            }
        Me.IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.ProducerIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProducerIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.ProducerIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = Color.White,
            .Caption = "Producer:"
            }
        Me.ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' The Name string stays "LocationIDFilterComboBox", matching the property, even though the
        ' label beside it reads "Depot:".
        Me.LocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "LocationIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.LocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = Color.White,
            .Caption = "Depot:"
            }
        Me.LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ProductIDFilterSelector",
            .IsFilter = True,
            .Height = 23
            }
        ' The product selector and its label are the only filter controls set to ReadOnly rather
        ' than None. Their neighbouring >> button has no permission set here.
        Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = Color.White,
            .Caption = "Product:"
            }
        Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        ' The ">>" button is built right after the product selector and its label, and it carries
        ' no permission, Name, Height or IsFilter flag.
        Me.ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = ">>"
            }

        Me.StockTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "StockTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.StockTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = Color.White,
            .Caption = "Stock Type:"
            }
        Me.StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' Both selling-price check boxes follow the same pattern as the attribute check boxes: the
        ' Name equals the property name, IsFilter is True, Height is 23 and DesignPermissionType
        ' is None.
        Me.HasSellingPriceFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "HasSellingPriceFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.HasSellingPriceFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.HasSellingPriceFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Has Selling Price:"
            }
        Me.HasSellingPriceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.HasNoSellingPriceFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "HasNoSellingPriceFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
        Me.HasNoSellingPriceFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        Me.HasNoSellingPriceFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = Color.White,
                .Caption = "Has No Selling Price:"
            }
        ' This is the last filter control built. After it, the constructor moves on to the shared
        ' grid column definitions, which must all be assigned before the Grid is created.
        Me.HasNoSellingPriceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        '
        ' Main List Grid Columns
        '
        Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
            (columnName:="COLUMN_ISVALID",
            columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            isVisible:=False,
            showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None,
            permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' The COLUMN_ entries use literal names, not DAL field constants, so none of them is tied
        ' to a report field. All of them except COLUMN_ERRORBUTTON pass isVisible False.
        Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn _
            (columnName:="COLUMN_HASCHANGED",
            columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            isVisible:=False,
            showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None,
            permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' The bookkeeping columns are all declared ColumnType.String, even those whose names read
        ' like flags. They are all ReadWrite, unpinned except COLUMN_ERRORBUTTON, and given no
        ' securityGroup.
        Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn _
            (columnName:="COLUMN_ISDELETED",
            columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            isVisible:=False,
            showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None,
            permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn _
            (columnName:="COLUMN_ERRORFLAG",
            columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            isVisible:=False,
            showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None,
            permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' This is the only COLUMN_ entry without isVisible False. It is narrow (width 21) and
        ' pinned to the left.
        Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn _
            (columnName:="COLUMN_ERRORBUTTON",
            columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            width:=21,
            showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.Left,
            permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' This is the last literal-named column before the columns bound to DAL fields.
        ' PostSeparator8636 further down is the only later column whose name is also a literal.
        Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn _
            (columnName:="COLUMN_ERRORTEXT",
            columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            isVisible:=False,
            showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None,
            permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' From here on, data columns take columnName from the Movement_WineSearcherReport field
        ' constants instead of literals. This keeps each column bound to the field of the same
        ' name in the report data.
        Grid_Columns.HasNoSellingPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.HASNOSELLINGPRICE _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' Within the Boolean block and the ID block, the columns are assigned in alphabetical
        ' order of name: HasNoSellingPrice, HasSellingPrice, IsBiodynamic and so on, then
        ' LocationID through StockTypeID. The captioned columns that follow are grouped
        ' differently, starting with the product columns.
        Grid_Columns.HasSellingPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.HASSELLINGPRICE _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' None of the Boolean columns passes a caption, width, isVisible or securityGroup value.
        ' Their header text, width and visibility therefore come from the GridColumn constructor's
        ' defaults rather than from this class.
        Grid_Columns.IsBiodynamic = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.ISBIODYNAMIC _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' Like all the Boolean and ID columns, this one is ReadWrite, whereas the captioned data
        ' columns below are ReadOnly.
        Grid_Columns.IsFineWine = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.ISFINEWINE _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.IsOrganic = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.ISORGANIC _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.IsSparkling = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.ISSPARKLING _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.IsVegan = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.ISVEGAN _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.IsVegetarian = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.ISVEGETARIAN _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' The ID columns are Numeric but pass no numericFormat or formatString, unlike the
        ' captioned numeric columns further down. Their display format is therefore whatever
        ' GridColumn uses by default.
        Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.LOCATIONID _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.ProducerID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCERID _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.ProductCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTCATEGORYID _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' The grid's idField names this same PRODUCTID constant, so this column has to stay
        ' defined for the grid's key to resolve. If PRODUCTID is renamed in the DAL, the column
        ' and the key both move together.
        Grid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTID _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        Grid_Columns.ProductSubCategoryID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTSUBCATEGORYID _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' ProductTypeID shares its name stem with ProductTypeIDFilterComboBox and has a text
        ' counterpart in ProductTypeName, headed "Product Type".
        Grid_Columns.ProductTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTTYPEID _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' StockTypeID closes the alphabetical ID block. Its text counterpart, StockTypeName,
        ' appears later with 20 as its eleventh value.
        Grid_Columns.StockTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.STOCKTYPEID _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite)

        ' The custom "#" format puts digits with no group separator and no decimals. For example,
        ' 123456 shows as 123456, not 123,456. A digit placeholder prints nothing for a zero
        ' value, so a ProductNo of 0 shows as a blank cell. The column is hidden by default but
        ' stays pinned left with ProductFullName.
        Grid_Columns.ProductNo = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTNO _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , caption:="Product" & vbCrLf & "No" _
        , width:=60 _
        , formatString:="#################" _
        , numericFormat:="d0" _
        , securityGroup:="Stock Control" _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
        , isVisible:=False _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.Left _
        , alignment:=ContentAlignment.MiddleRight)

        ' These arguments are positional, so each value's meaning comes from its place in the
        ' GridColumn constructor's parameter list. Inserting, dropping or reordering a value
        ' silently changes which setting it lands in. The named-argument form used by other
        ' columns does not depend on order.
        Grid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTFULLNAME _
         , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
         , "Product" _
         , Nothing _
         , Telerik.WinControls.UI.PinnedColumnPosition.Left _
         , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
         , False _
         , False _
         , False _
         , False _
         , 156 _
         , securityGroup:="Stock Control")

        ' This separator is pinned left alongside ProductNo and ProductFullName, and it is hidden
        ' by default.
        Grid_Columns.PostSeparator8636 = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:="PostSeparator8636" _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Separator _
        , width:=5 _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
        , isVisible:=False _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.Left)

        ' This uses the same positional form as ProductFullName, but with pin position None and 25
        ' as the eleventh value where ProductFullName has 156. Across the positional columns, that
        ' eleventh value ranges from 15 to 156 and is the only number that changes from column to
        ' column.
        Grid_Columns.ProductTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTTYPENAME _
         , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
         , "Product Type" _
         , Nothing _
         , Telerik.WinControls.UI.PinnedColumnPosition.None _
         , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
         , False _
         , False _
         , False _
         , False _
         , 25 _
         , securityGroup:="Stock Control")

        ' In every positional column, as here, the fourth value is Nothing, the sixth is ReadOnly
        ' and the seventh to tenth are all False. Only the field constant, the text string, the
        ' pin position and the eleventh value differ.
        Grid_Columns.ProducerName = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCERNAME _
         , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
         , "Producer" _
         , Nothing _
         , Telerik.WinControls.UI.PinnedColumnPosition.None _
         , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
         , False _
         , False _
         , False _
         , False _
         , 50 _
         , securityGroup:="Stock Control")

        ' This is read-write and hidden, unlike the displayed name columns, which are ReadOnly.
        ' ProductFullName is the name shown in the grid.
        Grid_Columns.ProductName = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTNAME _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadWrite _
          , isVisible:=False)

        ' This uses the same digits-only format as ProductNo, so 2015 shows as 2015 rather than
        ' 2,015. A vintage of 0 shows blank. The column is hidden by default.
        Grid_Columns.Vintage = New CloudStreet.WinForms.Controls.Grids.GridColumn _
        (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.VINTAGE _
        , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
        , caption:="Vintage" _
        , width:=60 _
        , formatString:="#################" _
        , numericFormat:="d0" _
        , securityGroup:="Stock Control" _
        , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
        , isVisible:=False _
        , showPinButton:=Telerik.WinControls.UI.PinnedColumnPosition.None _
        , alignment:=ContentAlignment.MiddleRight)

        ' ColourName has the smallest eleventh value of the positional columns, 15, against 17 for
        ' Volume and 21 for Strength.
        Grid_Columns.ColourName = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.COLOURNAME _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Colour" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 15 _
          , securityGroup:="Stock Control")

        ' Volume, Strength and CaseSize are String columns, so none of the numeric formats or
        ' summaries above apply to them.
        Grid_Columns.Volume = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.VOLUME _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Volume" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 17 _
          , securityGroup:="Stock Control")

        Grid_Columns.Strength = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.STRENGTH _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Strength" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 21 _
          , securityGroup:="Stock Control")

        ' This is hidden, and it is the only text column given width Nothing instead of a number.
        Grid_Columns.LongTastingNote = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.LONGTASTINGNOTE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , caption:="LongTastingNote" _
          , width:=Nothing _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , isVisible:=False)

        ' ShortTastingNote is the visible tasting note, and its eleventh value of 120 is the
        ' largest after ProductFullName's 156. LongTastingNote above is hidden.
        Grid_Columns.ShortTastingNote = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.SHORTTASTINGNOTE _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Short Tasting Note" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 120 _
          , securityGroup:="Stock Control")

        ' The five Variety columns are identical apart from the field constant and the caption,
        ' and each uses 100. They are separate fields in the report data, not a list, so a sixth
        ' variety would need its own field constant, column assignment and shared property.
        Grid_Columns.Variety1 = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.VARIETY1 _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Variety 1" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 100 _
          , securityGroup:="Stock Control")

        Grid_Columns.Variety2 = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.VARIETY2 _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Variety 2" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 100 _
          , securityGroup:="Stock Control")

        Grid_Columns.Variety3 = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.VARIETY3 _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Variety 3" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 100 _
          , securityGroup:="Stock Control")

        Grid_Columns.Variety4 = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.VARIETY4 _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Variety 4" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 100 _
          , securityGroup:="Stock Control")

        Grid_Columns.Variety5 = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.VARIETY5 _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Variety 5" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 100 _
          , securityGroup:="Stock Control")

        ' The geographic columns Continent, Country, Region, SubRegion and SubSubRegion all use 50
        ' and the same positional settings. Only the field constant and the caption change.
        Grid_Columns.Continent = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.CONTINENT _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Continent" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 50 _
          , securityGroup:="Stock Control")

        Grid_Columns.Country = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.COUNTRY _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Country" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 50 _
          , securityGroup:="Stock Control")

        Grid_Columns.Region = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.REGION _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Region" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 50 _
          , securityGroup:="Stock Control")

        Grid_Columns.SubRegion = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.SUBREGION _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Sub Region" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 50 _
          , securityGroup:="Stock Control")

        ' The caption here is hyphenated, "Sub-Sub Region", while the SubRegion caption above is
        ' "Sub Region" with a space.
        Grid_Columns.SubSubRegion = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.SUBSUBREGION _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Sub-Sub Region" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 50 _
          , securityGroup:="Stock Control")

        ' The field is LOCATIONNAME but the header reads "Depot", which matches the "Depot:"
        ' filter label rather than the field name.
        Grid_Columns.LocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.LOCATIONNAME _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Depot" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 50 _
          , securityGroup:="Stock Control")

        ' StockTypeName uses 20, the second smallest value after ColourName's 15, and shares the
        ' "Stock Control" group with the other text columns.
        Grid_Columns.StockTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.STOCKTYPENAME _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Stock Type" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 20 _
          , securityGroup:="Stock Control")

        ' RotationNo is a String column, so its values are shown as text, with no numeric format
        ' or alignment settings, unlike the numeric ProductNo column.
        Grid_Columns.RotationNo = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.ROTATIONNO _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Rotation No" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 25 _
          , securityGroup:="Stock Control")

        ' CaseSize is text, while BottlesPerCase just below is Numeric with the n0 format. They
        ' are separate report fields, and nothing here derives one from the other.
        Grid_Columns.CaseSize = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (DAL.Silos.Movement_WineSearcherReport.Fields.CASESIZE _
          , CloudStreet.WinForms.Controls.Grids.ColumnType.String _
          , "Case Size" _
          , Nothing _
          , Telerik.WinControls.UI.PinnedColumnPosition.None _
          , CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , False _
          , False _
          , False _
          , False _
          , 28 _
          , securityGroup:="Stock Control")

        ' The n0 format groups thousands and drops decimals, so 12 shows as 12 and 1200 as 1,200.
        Grid_Columns.BottlesPerCase = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.BOTTLESPERCASE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="Bottles" & vbCrLf & "Per Case" _
          , width:=60 _
          , numericFormat:="n0" _
          , formatString:="n0" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' The custom format groups thousands, always shows at least one integer digit and keeps up
        ' to three decimals, dropping trailing zeros. For example, 1234.5 shows as 1,234.5, 0
        ' shows as 0, and 6.0 shows as 6. Fractional values appear as they are rather than being
        ' rounded to whole units.
        Grid_Columns.NoOfBottles = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.NOOFBOTTLES _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="No of Bottles" _
          , width:=90 _
          , numericFormat:="g3" _
          , formatString:="#####,###,###,###,##0.###" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' This uses the same three-decimal grouped format as NoOfBottles, so part cases keep their
        ' fraction. For example, 2.5 cases shows as 2.5.
        Grid_Columns.NoOfCases = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.NOOFCASES _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="No of Cases" _
          , width:=90 _
          , numericFormat:="g3" _
          , formatString:="#####,###,###,###,##0.###" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' Unlike the other money columns, this one uses the three-decimal custom format, not c2.
        ' It shows no currency symbol and does not round to pence. For example, 4.126 shows as
        ' 4.126, where c2 would give 4.13 with a symbol.
        Grid_Columns.CostPricePerBottle = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.COSTPRICEPERBOTTLE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="Cost" & vbCrLf & "Per Bottle" _
          , width:=90 _
          , numericFormat:="g3" _
          , formatString:="#####,###,###,###,##0.###" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' The c2 format adds the current culture's currency symbol and rounds to two decimals. The
        ' displayed symbol and separators therefore depend on the machine's regional settings, not
        ' on the data.
        Grid_Columns.CostPricePerCase = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.COSTPRICEPERCASE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="Cost" & vbCrLf & "Per Case" _
          , width:=90 _
          , numericFormat:="c2" _
          , formatString:="c2" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' Only TotalCostValue and TotalSellingValue carry a Sum summary. The bottle and case
        ' quantities are not totalled, and neither are the per-unit prices.
        Grid_Columns.TotalCostValue = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.TOTALCOSTVALUE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="Total Cost" & vbCrLf & "Value" _
          , width:=90 _
          , numericFormat:="c2" _
          , formatString:="c2" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight _
          , summaryType:=CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum _
          , summaryFormat:="c2")

        ' RRP, both selling prices and CostPricePerCase all use c2 for cell display and have no
        ' summary. For example, 1234.567 displays as 1,234.57 with the current culture's currency
        ' symbol, such as £1,234.57 under an en-GB culture.
        Grid_Columns.RRP = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.RRP _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="RRP" _
          , width:=90 _
          , numericFormat:="c2" _
          , formatString:="c2" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' The per-bottle selling price uses c2, while CostPricePerBottle uses the three-decimal
        ' custom format. The same value, 4.126, therefore appears as 4.126 in the cost column but
        ' as 4.13 with a currency symbol here.
        Grid_Columns.SellingPricePerBottle = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.SELLINGPRICEPERBOTTLE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="Selling Price" & vbCrLf & "Per Bottle" _
          , width:=90 _
          , numericFormat:="c2" _
          , formatString:="c2" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' The per-case selling price is formatted like CostPricePerCase, and neither per-case
        ' price is summed.
        Grid_Columns.SellingPricePerCase = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.SELLINGPRICEPERCASE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="Selling Price" & vbCrLf & "Per Case" _
          , width:=90 _
          , numericFormat:="c2" _
          , formatString:="c2" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight)

        ' This is the last column assigned before the grid below is constructed. The grid gets
        ' GetType(Grid_Columns), not the column objects, so it can only reach them through these
        ' shared properties. Any new column must be assigned above this point. The value is summed
        ' with the same c2 format as TotalCostValue.
        Grid_Columns.TotalSellingValue = New CloudStreet.WinForms.Controls.Grids.GridColumn _
         (columnName:=DAL.Silos.Movement_WineSearcherReport.Fields.TOTALSELLINGVALUE _
          , columnType:=CloudStreet.WinForms.Controls.Grids.ColumnType.Numeric _
          , caption:="Total Selling" & vbCrLf & "Value" _
          , width:=90 _
          , numericFormat:="c2" _
          , formatString:="c2" _
          , securityGroup:="Stock Control" _
          , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.ReadOnly _
          , alignment:=ContentAlignment.MiddleRight _
          , summaryType:=CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum _
          , summaryFormat:="c2")

        '
        ' Main List Grid
        '
        Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid(
                 name:="Grid" _
                , gridColumns:=GetType(Grid_Columns) _
                , idField:=DAL.Silos.Movement_WineSearcherReport.Fields.PRODUCTID _
                , permissionLevel:=CloudStreet.WinForms.Security.PermissionType.None _
                , autoHideSelector:=False _
                , useStatusColumn:=False _
                , securityGroup:="Stock Control"
                )

        '
        'Tabs
        '
        Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {Me.GridTab}, defaultTabName:="Grid")
        ' This must run after the TabStrip above exists. That TabStrip names "Grid" as its default
        ' tab, which is GridTab.Name, so keep the two strings equal.
        Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    '
    ' Main List Grid Columns
    '
    Friend Structure Grid_Columns

        ''' <summary>
        ''' These properties are Shared, so there is one set per application domain, not one per
        ''' Fields instance. Every Fields constructor overwrites them. If two report screens are
        ''' open, both refer to the columns created by whichever constructor ran last.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The declarations below follow exactly the same order as the assignments in the
        ''' constructor. A new column is easiest to check when it is added at the same place in both
        ''' lists.
        ''' </summary>
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The two selling-price flags and the six product-attribute flags are declared as separate
        ''' Boolean-column properties, and each pairs by name with one filter check box.
        ''' </summary>
        Public Shared Property HasNoSellingPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasSellingPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsBiodynamic As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsFineWine As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsOrganic As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsSparkling As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVegan As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVegetarian As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProducerID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' This ProductID is a column definition and is unrelated to the Fields.ProductID Integer?
        ''' property, which holds the product chosen in the filter. Inside the constructor, the
        ''' unqualified name ProductID refers to the Fields property, so the column must always be
        ''' reached as Grid_Columns.ProductID.
        ''' </summary>
        Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductSubCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' ProductNo, ProductFullName and PostSeparator8636 are pinned left together with
        ''' COLUMN_ERRORBUTTON. Of these, ProductNo and the separator start hidden.
        ''' </summary>
        Public Shared Property ProductNo As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' PostSeparator8636 is a Separator-type column and the only column that is neither a
        ''' bookkeeping column nor bound to a DAL field. Its literal name is used as written.
        ''' </summary>
        Public Shared Property PostSeparator8636 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProducerName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Vintage As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ColourName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Volume As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Strength As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property LongTastingNote As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ShortTastingNote As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Variety1 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Variety2 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Variety3 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Variety4 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Variety5 As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Continent As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Country As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Region As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SubRegion As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SubSubRegion As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property LocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property RotationNo As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CaseSize As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The three quantity columns use different formats: n0 for BottlesPerCase, and the
        ''' three-decimal custom format for NoOfBottles and NoOfCases. None of them has a summary.
        ''' </summary>
        Public Shared Property BottlesPerCase As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NoOfBottles As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property NoOfCases As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CostPricePerBottle As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property CostPricePerCase As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TotalCostValue As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property RRP As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SellingPricePerBottle As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SellingPricePerCase As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Each shared property here is a reference that stays Nothing until a Fields constructor
        ''' assigns it. A property added here but not assigned in the constructor therefore remains
        ''' Nothing when the grid reads Grid_Columns through GetType.
        ''' </summary>
        Public Shared Property TotalSellingValue As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure

End Class
End Namespace
