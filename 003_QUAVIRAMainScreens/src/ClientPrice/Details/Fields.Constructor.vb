Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Navigators
Imports CloudStreet.WinForms.Controls.ToolTipControls
Imports CloudStreet.WinForms.Layout.Common
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports ClientPriceListFields = QUAVIRA.Common.DAL.Silos.ClientPrice_List.Fields

Namespace ClientPrice.Details

    Partial Public Class Fields
        Implements IFields


#Region " Constructors / Destructors "

        ''' <summary>
        ''' Builds every header, filter, button, tab and grid object for the ClientPrice screen and
        ''' keeps the configuration. Nothing in this constructor places controls on a layout or
        ''' loads data.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            'Setup connection parameters
            Me.AppScreenID = 280
            ' _cfg has to be set before the tab strip is built at the end, because that step
            ' passes it to UseCustomKeyHandlers.
            Me._cfg = configuration


            'HeaderPanel Fields
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
            ' The title is built with GetFont(14, False, False), which is the same call the
            ' expanded and collapsed Filters labels make, so the screen title and the filter
            ' headings come out in one style. Each label makes its own call, so changing the size
            ' here leaves the Filters labels at 14 unless they are edited too.
            Me.HeaderPanelTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
            ' White is the text color of the title, the user info label, both Filters labels and
            ' every filter caption label created below. The subtitle is the only header label
            ' given another color, which sets it apart from the title.
            Me.HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
            ' On screen, "Exception" stands for what the code calls ClientPrice. This title, the
            ' tab caption, "Exception Group" and "Exception Type" all map to ClientPrice names.
            Me.HeaderPanelTitleLabel.Caption = "Exception Prices"

            ' The subtitle is created without a caption, unlike the title and the user info label.
            ' This constructor leaves its text at whatever a new label starts with, so anything
            ' the subtitle should show has to be assigned to its Caption after construction.
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label
            ' Size 12 sits between the title's 14 and the user info label's 8.25, so each of the
            ' three header labels uses a different text size.
            Me.HeaderPanelSubTitleLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False)
            ' Color.Yellow is pure yellow: red 255, green 255, blue 0. The validation label
            ' further down uses a softer yellow built with FromArgb, so the two yellows on this
            ' screen are close but are not the same color.
            Me.HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

            Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label
            ' The caption is built once, when the screen is created. Later changes to the current
            ' user's display name or role do not show here.
            Me.HeaderPanelUserInfoLabel.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole
            ' This is the only label in the constructor with AutoSize switched off. Because its
            ' size is no longer fitted to the text, the TopRight alignment set below decides where
            ' the name and role sit inside the bounds the layout gives the label, so a short name
            ' still lines up with the right edge.
            Me.HeaderPanelUserInfoLabel.AutoSize = False
            ' 8.25 is the standard WinForms default font size, which makes this the smallest
            ' header text. It is also the only size in this constructor that is not a whole
            ' number; the other GetFont calls pass 14, 12 or 8.
            Me.HeaderPanelUserInfoLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False)
            Me.HeaderPanelUserInfoLabel.ForeColor = System.Drawing.Color.White
            ' TopRight alignment anchors the text to the upper right corner of the label. A
            ' caption of any length therefore ends at the same right edge instead of starting at
            ' the left.
            Me.HeaderPanelUserInfoLabel.TextAlignment = System.Drawing.ContentAlignment.TopRight

            'FilterPanel Fields
            Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label
            ' The expanded and collapsed labels both carry the literal "Filters" with the same
            ' font and color. Because they are separate literals, a new heading has to be written
            ' in both places for it to read the same when the panel changes state.
            Me.FilterPanelExpandedFilterLabel.Caption = "Filters"
            ' Size 14 matches the screen title, so the Filters heading is drawn as large as the
            ' title text in the header.
            Me.FilterPanelExpandedFilterLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
            Me.FilterPanelExpandedFilterLabel.ForeColor = System.Drawing.Color.White


            ' This is a second, separate Label object rather than the expanded one reused. Each
            ' panel state therefore has its own heading control with its own settings, and
            ' changing one does not change the other.
            Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label
            Me.FilterPanelCollapsedFilterLabel.Caption = "Filters"
            Me.FilterPanelCollapsedFilterLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False)
            Me.FilterPanelCollapsedFilterLabel.ForeColor = System.Drawing.Color.White
            ' Vertical orientation is the only setting that separates this label from the expanded
            ' one. The caption, font and color are identical, so the same word appears turned on
            ' its side.
            Me.FilterPanelCollapsedFilterLabel.TextOrientation = System.Windows.Forms.Orientation.Vertical

            ' No event handler is attached to any button in this constructor. Each button is only
            ' created and given a caption, a height and, for some, a name and permissions; what a
            ' click does is not set here.
            Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' Neither the collapse caption "<<" nor the expand caption ">>" contains an ampersand.
            ' These two buttons therefore take no access key, and they stay outside the set of
            ' letters that the other buttons use.
            Me.FilterPanelCollapseButton.Caption = "<<"
            ' Every button that is given a height in this constructor gets 29, and every filter
            ' input gets 23. The screen therefore uses just these two fixed heights for its
            ' buttons and inputs.
            Me.FilterPanelCollapseButton.Height = 29

            Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button
            Me.FilterPanelExpandButton.Caption = ">>"
            ' The expand button mirrors the collapse button in everything but its caption. Both
            ' are created here, and this constructor does not decide which one is visible at any
            ' time.
            Me.FilterPanelExpandButton.Height = 29


            ' The Filter and Clear buttons get no Name, IsDataAction or security group here. The
            ' Add, Generate and export buttons set all three, so the filter panel buttons are
            ' configured only by caption and height.
            Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' The ampersands set access keys. F, L, C, S, D, A, X and E are each used once across
            ' this screen's buttons, so a new caption needs a letter outside that set.
            Me.FilterPanelFilterButton.Caption = "&Filter"
            Me.FilterPanelFilterButton.Height = 29

            Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' The access key sits on the l because C is already taken by "&Cancel" further down.
            ' Putting both captions on C would give two buttons the same Alt key.
            Me.FilterPanelClearButton.Caption = "C&lear"
            ' Clear gets the same 29 height as Filter, so the two filter panel buttons match each
            ' other and the tab's action buttons.
            Me.FilterPanelClearButton.Height = 29

            ' The validation label is created with an empty caption, so the screen shows no
            ' validation message when it first opens.
            Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label
            Me.Filter_ValidationLabel.Caption = ""
            ' This is the only GetFont call in the constructor with True as its first flag. Its
            ' size 8 is just below the 8.25 used for the user info label.
            Me.Filter_ValidationLabel.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False)
            ' The three-argument FromArgb builds an opaque color from red 255, green 247 and blue
            ' 91. That is a yellow slightly softer than the Color.Yellow used on the subtitle.
            Me.Filter_ValidationLabel.ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)

            ' These three are the only labels outside the filter input pairs that are given a
            ' DesignPermissionType. The header labels and the panel's buttons are left with
            ' whatever permission a new control starts with.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ' The validation label is ReadOnly like the two Filters headings. That groups it with
            ' the display labels rather than with the selector controls, which use Data
            ' permission.
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly


            'Setup Tabs
            Me.ClientPriceTab = New CloudStreet.WinForms.Layout.Tabs.Tab
            ' The tab strip built at the end of the constructor wraps this tab in a one-element
            ' list, so ClientPriceTab is the only tab this screen has.
            Me.ClientPriceTab.Name = "ClientPrice"
            ' The caption repeats the header title word for word. The two are separate literals,
            ' so renaming the screen means editing both.
            Me.ClientPriceTab.Caption = "Exception Prices"
            ' The "Product Prices" group string is typed out again on the buttons, on both grids
            ' and on every captioned column. Each copy is its own literal with no shared constant,
            ' so a misspelling in one place would put that control in a different group from the
            ' rest.
            Me.ClientPriceTab.ControlPermissions.SecurityGroup = "Product Prices"

            'Setup Label-Buttons Related Buttons Detail
            Me.ClientPriceCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' This Name keeps the word Button and drops the ClientPrice prefix. The Add, Generate
            ' and export buttons do the reverse: their Names drop the trailing Button. Save gets
            ' no Name at all.
            Me.ClientPriceCancelButton.Name = "CancelButton"
            Me.ClientPriceCancelButton.Caption = "&Cancel"
            Me.ClientPriceCancelButton.Height = 29
            ' DefaultTabStop is set False only on Cancel and Save. No other button in the
            ' constructor sets it.
            Me.ClientPriceCancelButton.DefaultTabStop = False

            Me.ClientPriceSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' IsDataAction is True on Save, Add and Generate, and it is set False explicitly on
            ' both export buttons. Cancel and the filter panel buttons never set it.
            Me.ClientPriceSaveButton.IsDataAction = True
            Me.ClientPriceSaveButton.Caption = "&Save"
            Me.ClientPriceSaveButton.Height = 29
            Me.ClientPriceSaveButton.DefaultTabStop = False
            ' Save is placed in the same security group as the tab it sits on. Cancel, created
            ' just above, is given no security group.
            Me.ClientPriceSaveButton.ControlPermissions.SecurityGroup = "Product Prices"

            '' ''Named after Grid with their default permissions

            Me.AddClientPriceButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' The access key goes on the d because A is taken by "Gener&ate". No other caption on
            ' the screen uses D.
            Me.AddClientPriceButton.Caption = "A&dd Client Price"
            ' Each button that has a security group and IsDataAction set also has a Name equal to
            ' its field name without the trailing Button. That gives "AddClientPrice" here and
            ' "AddSalesOrder_Generate", "ExportClientPrice_ClientReport" and
            ' "ExportClientPrice_InternalReport" below.
            Me.AddClientPriceButton.Name = "AddClientPrice"
            Me.AddClientPriceButton.Height = 29
            ' Add Client Price sets IsDataAction True, like Save and Generate Sales Order. It is
            ' one of the three buttons that carry that flag as True.
            Me.AddClientPriceButton.IsDataAction = True
            Me.AddClientPriceButton.ControlPermissions.SecurityGroup = "Product Prices"

            Me.AddSalesOrder_GenerateButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' The access key lands on the a of "ate". Together with A&dd, this keeps the two
            ' buttons on different letters even though both captions contain an a.
            Me.AddSalesOrder_GenerateButton.Caption = "Gener&ate Sales Order"
            Me.AddSalesOrder_GenerateButton.Name = "AddSalesOrder_Generate"
            Me.AddSalesOrder_GenerateButton.Height = 29
            Me.AddSalesOrder_GenerateButton.IsDataAction = True
            ' This is the only control here placed in the "Sales" security group; every other
            ' grouped control uses "Product Prices".
            Me.AddSalesOrder_GenerateButton.ControlPermissions.SecurityGroup = "Sales"

            Me.ExportClientPrice_ClientReportButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' The two export captions start with the same word. One takes E and this one takes the
            ' x, so both keep their own access key.
            Me.ExportClientPrice_ClientReportButton.Caption = "E&xport Client Report"
            Me.ExportClientPrice_ClientReportButton.Name = "ExportClientPrice_ClientReport"
            Me.ExportClientPrice_ClientReportButton.Height = 29
            ' The two export buttons are the only action buttons with IsDataAction False.
            Me.ExportClientPrice_ClientReportButton.IsDataAction = False
            Me.ExportClientPrice_ClientReportButton.ControlPermissions.SecurityGroup = "Product Prices"

            Me.ExportClientPrice_InternalReportButton = New CloudStreet.WinForms.Controls.Buttons.Button
            ' "&Export" takes E for the internal report. That is why the client report button's
            ' access key is on the x.
            Me.ExportClientPrice_InternalReportButton.Caption = "&Export Internal Report"
            Me.ExportClientPrice_InternalReportButton.Name = "ExportClientPrice_InternalReport"
            Me.ExportClientPrice_InternalReportButton.Height = 29
            ' As on the client report button, IsDataAction is set False explicitly here rather
            ' than left unset.
            Me.ExportClientPrice_InternalReportButton.IsDataAction = False
            Me.ExportClientPrice_InternalReportButton.ControlPermissions.SecurityGroup = "Product Prices"

            'Setup Client Price Filter
            Me.DBSearchTextFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
            ' Each filter input's Name is exactly its field name, including the FilterTextBox,
            ' FilterSelector, FilterComboBox or FilterCheckBox suffix. The buttons differ, since
            ' their Names drop their suffix.
            Me.DBSearchTextFilterTextBox.Name = "DBSearchTextFilterTextBox"
            ' IsFilter is set True on every input in the filter panel: the search box, the three
            ' selectors, the combo boxes, the check boxes and the two strength boxes. None of the
            ' labels or selector buttons set it.
            Me.DBSearchTextFilterTextBox.IsFilter = True
            Me.DBSearchTextFilterTextBox.Height = 23
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.DBSearchTextFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.DBSearchTextFilterTextBox_Label.ForeColor = System.Drawing.Color.White
            ' The caption says "Product Search:" while the field name does not mention a product.
            ' The caption is the only place in this constructor that says what the box searches.
            Me.DBSearchTextFilterTextBox_Label.Caption = "Product Search:"
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' Client, supplier and product are each picked through a text box plus a ">>" button.
            ' These are the only filters given Data design permission; every other filter control
            ' is ReadOnly.
            Me.ClientIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
            ' The client is held in a NonMaskedTextBox, the same type as the search box. The
            ' group, type, category, sub category, producer and account manager filters use combo
            ' boxes instead.
            Me.ClientIDFilterSelector.Name = "ClientIDFilterSelector"
            Me.ClientIDFilterSelector.IsFilter = True
            Me.ClientIDFilterSelector.Height = 23
            Me.ClientIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Data

            Me.ClientIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.ClientIDFilterSelector_Label.ForeColor = System.Drawing.Color.White
            Me.ClientIDFilterSelector_Label.Caption = "Client:"
            ' Each filter label gets the same design permission as its control: Data for the three
            ' selector labels and ReadOnly for all the others. Label and control therefore stay
            ' matched in every pair.
            Me.ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Data

            ' The selector button is a plain Button with only a caption set. Nothing in this
            ' constructor connects it to the client text box beside it.
            Me.ClientIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button
            ' The selector buttons share the ">>" caption with FilterPanelExpandButton. Unlike the
            ' other buttons, they get no Name, Height or permission settings here.
            Me.ClientIDFilterSelector_Button.Caption = ">>"

            ' No items are added to this or any other combo box in the constructor. Each combo box
            ' is created empty.
            Me.ClientPriceGroupIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
            Me.ClientPriceGroupIDFilterComboBox.Name = "ClientPriceGroupIDFilterComboBox"
            Me.ClientPriceGroupIDFilterComboBox.IsFilter = True
            Me.ClientPriceGroupIDFilterComboBox.Height = 23
            Me.ClientPriceGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ClientPriceGroupIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.ClientPriceGroupIDFilterComboBox_Label.ForeColor = System.Drawing.Color.White
            ' The caption says Exception Group, but the box's Name and the matching grid field,
            ' CLIENTPRICEGROUPID, use the ClientPrice form.
            Me.ClientPriceGroupIDFilterComboBox_Label.Caption = "Exception Group:"
            Me.ClientPriceGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' The supplier selector follows the client selector setting for setting. Both grids
            ' carry SupplierID only as an uncaptioned Report column, with no captioned supplier
            ' name column beside it.
            Me.SupplierIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Me.SupplierIDFilterSelector.Name = "SupplierIDFilterSelector"
            Me.SupplierIDFilterSelector.IsFilter = True
            Me.SupplierIDFilterSelector.Height = 23
            Me.SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Data

            Me.SupplierIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.SupplierIDFilterSelector_Label.ForeColor = System.Drawing.Color.White
            Me.SupplierIDFilterSelector_Label.Caption = "Supplier:"
            Me.SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Data

            Me.SupplierIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button
            Me.SupplierIDFilterSelector_Button.Caption = ">>"

            Me.IsAgencyFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            ' The separate Agency and Vindies boxes correspond to the ISAGENCY and ISVINDIES
            ' boolean columns in both grids. Those columns sit alongside the combined
            ' ISAGENCYORVINDIES and ISNOTAGENCYANDNOTVINDIES columns.
            Me.IsAgencyFilterCheckBox.Name = "IsAgencyFilterCheckBox"
            Me.IsAgencyFilterCheckBox.IsFilter = True
            Me.IsAgencyFilterCheckBox.Height = 23
            Me.IsAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsAgencyFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsAgencyFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            ' Each check box caption ends in "?:", while every combo box, selector and text box
            ' caption ends in a plain colon.
            Me.IsAgencyFilterCheckBox_Label.Caption = "Agency?:"
            Me.IsAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly


            ' The Vindies box copies the Agency box setting for setting; only its names and its
            ' label caption differ.
            Me.IsVindiesFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsVindiesFilterCheckBox.Name = "IsVindiesFilterCheckBox"
            Me.IsVindiesFilterCheckBox.IsFilter = True
            Me.IsVindiesFilterCheckBox.Height = 23
            Me.IsVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsVindiesFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsVindiesFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            Me.IsVindiesFilterCheckBox_Label.Caption = "Vindies?:"
            Me.IsVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' The combined box is a filter control of its own. Nothing in this constructor links
            ' it to the agency and vindies boxes, and both grids carry ISAGENCYORVINDIES as a
            ' separate field.
            Me.IsAgencyOrVindiesFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsAgencyOrVindiesFilterCheckBox.Name = "IsAgencyOrVindiesFilterCheckBox"
            Me.IsAgencyOrVindiesFilterCheckBox.IsFilter = True
            Me.IsAgencyOrVindiesFilterCheckBox.Height = 23
            Me.IsAgencyOrVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsAgencyOrVindiesFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsAgencyOrVindiesFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            ' The caption spells out "Or", in line with the ISAGENCYORVINDIES field name the grids
            ' use.
            Me.IsAgencyOrVindiesFilterCheckBox_Label.Caption = "Agency Or Vindies?:"
            Me.IsAgencyOrVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly


            Me.IsNotAgencyAndNotVindiesFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsNotAgencyAndNotVindiesFilterCheckBox.Name = "IsNotAgencyAndNotVindiesFilterCheckBox"
            Me.IsNotAgencyAndNotVindiesFilterCheckBox.IsFilter = True
            Me.IsNotAgencyAndNotVindiesFilterCheckBox.Height = 23
            Me.IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsNotAgencyAndNotVindiesFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsNotAgencyAndNotVindiesFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            ' The caption reads "Not Agency Or Vindies" while the name says
            ' NotAgencyAndNotVindies. By De Morgan's law, not (A or V) equals (not A) and (not V),
            ' so both describe the same products.
            Me.IsNotAgencyAndNotVindiesFilterCheckBox_Label.Caption = "Not Agency Or Vindies?:"
            Me.IsNotAgencyAndNotVindiesFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' Product type, category and sub category are three independent combo boxes. Nothing
            ' here makes the choices in one box depend on what is picked in another.
            Me.ProductTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
            Me.ProductTypeIDFilterComboBox.Name = "ProductTypeIDFilterComboBox"
            Me.ProductTypeIDFilterComboBox.IsFilter = True
            Me.ProductTypeIDFilterComboBox.Height = 23
            Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ProductTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.ProductTypeIDFilterComboBox_Label.ForeColor = System.Drawing.Color.White
            Me.ProductTypeIDFilterComboBox_Label.Caption = "Product Type:"
            Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ProductCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
            Me.ProductCategoryIDFilterComboBox.Name = "ProductCategoryIDFilterComboBox"
            Me.ProductCategoryIDFilterComboBox.IsFilter = True
            Me.ProductCategoryIDFilterComboBox.Height = 23
            Me.ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ProductCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.ProductCategoryIDFilterComboBox_Label.ForeColor = System.Drawing.Color.White
            ' Each level of type, category and sub category has an uncaptioned ID column in both
            ' grids. Of the three, only the type also has a captioned name column, "Product Type".
            Me.ProductCategoryIDFilterComboBox_Label.Caption = "Product Category:"
            Me.ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ProductSubCategoryIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
            Me.ProductSubCategoryIDFilterComboBox.Name = "ProductSubCategoryIDFilterComboBox"
            Me.ProductSubCategoryIDFilterComboBox.IsFilter = True
            Me.ProductSubCategoryIDFilterComboBox.Height = 23
            Me.ProductSubCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ProductSubCategoryIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.ProductSubCategoryIDFilterComboBox_Label.ForeColor = System.Drawing.Color.White
            Me.ProductSubCategoryIDFilterComboBox_Label.Caption = "Product Sub Category:"
            Me.ProductSubCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' Organic, Biodynamic, Fine Wine, Sparkling, Vegetarian and Vegan all follow one
            ' pattern: a check box named after its field, height 23, ReadOnly permission, and a
            ' white label whose caption ends in "?:". Each of them has a boolean column of the
            ' same name in both grids.
            Me.IsOrganicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsOrganicFilterCheckBox.Name = "IsOrganicFilterCheckBox"
            Me.IsOrganicFilterCheckBox.IsFilter = True
            Me.IsOrganicFilterCheckBox.Height = 23
            Me.IsOrganicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsOrganicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsOrganicFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            Me.IsOrganicFilterCheckBox_Label.Caption = "Organic?:"
            Me.IsOrganicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsBiodynamicFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsBiodynamicFilterCheckBox.Name = "IsBiodynamicFilterCheckBox"
            Me.IsBiodynamicFilterCheckBox.IsFilter = True
            Me.IsBiodynamicFilterCheckBox.Height = 23
            Me.IsBiodynamicFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsBiodynamicFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsBiodynamicFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            Me.IsBiodynamicFilterCheckBox_Label.Caption = "Biodynamic?:"
            Me.IsBiodynamicFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsFineWineFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsFineWineFilterCheckBox.Name = "IsFineWineFilterCheckBox"
            Me.IsFineWineFilterCheckBox.IsFilter = True
            Me.IsFineWineFilterCheckBox.Height = 23
            Me.IsFineWineFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsFineWineFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsFineWineFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            Me.IsFineWineFilterCheckBox_Label.Caption = "Fine Wine?:"
            Me.IsFineWineFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsSparklingFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsSparklingFilterCheckBox.Name = "IsSparklingFilterCheckBox"
            Me.IsSparklingFilterCheckBox.IsFilter = True
            Me.IsSparklingFilterCheckBox.Height = 23
            Me.IsSparklingFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsSparklingFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsSparklingFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            Me.IsSparklingFilterCheckBox_Label.Caption = "Sparkling?:"
            Me.IsSparklingFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' Vegetarian and Vegan are separate boxes, and nothing in this constructor links one
            ' to the other. Each matches its own boolean grid column.
            Me.IsVegetarianFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsVegetarianFilterCheckBox.Name = "IsVegetarianFilterCheckBox"
            Me.IsVegetarianFilterCheckBox.IsFilter = True
            Me.IsVegetarianFilterCheckBox.Height = 23
            Me.IsVegetarianFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsVegetarianFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsVegetarianFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            Me.IsVegetarianFilterCheckBox_Label.Caption = "Vegetarian?:"
            Me.IsVegetarianFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsVeganFilterCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
            Me.IsVeganFilterCheckBox.Name = "IsVeganFilterCheckBox"
            Me.IsVeganFilterCheckBox.IsFilter = True
            Me.IsVeganFilterCheckBox.Height = 23
            Me.IsVeganFilterCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.IsVeganFilterCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.IsVeganFilterCheckBox_Label.ForeColor = System.Drawing.Color.White
            Me.IsVeganFilterCheckBox_Label.Caption = "Vegan?:"
            Me.IsVeganFilterCheckBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' Producer is picked from a combo box, while product uses a selector. Both grids carry
            ' PRODUCERID and PRODUCTID only as uncaptioned Report columns.
            Me.ProducerIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
            Me.ProducerIDFilterComboBox.Name = "ProducerIDFilterComboBox"
            Me.ProducerIDFilterComboBox.IsFilter = True
            Me.ProducerIDFilterComboBox.Height = 23
            Me.ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ProducerIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.ProducerIDFilterComboBox_Label.ForeColor = System.Drawing.Color.White
            Me.ProducerIDFilterComboBox_Label.Caption = "Producer:"
            Me.ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' The product text box, label and button repeat the client selector's settings line
            ' for line, with only the ProductID names and the caption changed.
            Me.ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
            Me.ProductIDFilterSelector.Name = "ProductIDFilterSelector"
            Me.ProductIDFilterSelector.IsFilter = True
            Me.ProductIDFilterSelector.Height = 23
            Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Data

            Me.ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.ProductIDFilterSelector_Label.ForeColor = System.Drawing.Color.White
            Me.ProductIDFilterSelector_Label.Caption = "Product:"
            Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Data

            Me.ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button
            Me.ProductIDFilterSelector_Button.Caption = ">>"

            ' Of Decimal makes the box hold exact base-ten values, so a typed strength keeps its
            ' digits. For example, 0.12346 stays 0.12346 and shows as 12.35 % under the p2 format.
            Me.MinProductStrengthFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Me.MinProductStrengthFilterTextBox.Name = "MinProductStrengthFilterTextBox"
            ' This box uses the same "p2" percent format as the strength column, so 0.125 shows as
            ' 12.50 %. Its bounds are ±100,000,000,000, the same as the max box.
            Me.MinProductStrengthFilterTextBox.FormatString = "p2"
            ' The D suffix makes the bound a Decimal literal, matching the box's Of Decimal type.
            ' Under p2, the upper bound 100000000000 would show as 10,000,000,000,000.00 %, so
            ' these bounds sit far outside the range of strengths a user would type.
            Me.MinProductStrengthFilterTextBox.MinValue = -100000000000D
            Me.MinProductStrengthFilterTextBox.MaxValue = 100000000000D
            Me.MinProductStrengthFilterTextBox.IsFilter = True
            ' The two strength boxes are the only masked inputs on the screen. Every other text
            ' input is a NonMaskedTextBox.
            Me.MinProductStrengthFilterTextBox.Height = 23
            Me.MinProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.MinProductStrengthFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.MinProductStrengthFilterTextBox_Label.ForeColor = System.Drawing.Color.White
            ' The "(%)" in the caption fits the p2 format of the box, which multiplies the stored
            ' fraction by 100 when it is displayed.
            Me.MinProductStrengthFilterTextBox_Label.Caption = "Min Strength (%):"
            Me.MinProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.MaxProductStrengthFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
            Me.MaxProductStrengthFilterTextBox.Name = "MaxProductStrengthFilterTextBox"
            ' The format and bounds match the min box, so both strength limits are entered and
            ' shown in the same units.
            Me.MaxProductStrengthFilterTextBox.FormatString = "p2"
            Me.MaxProductStrengthFilterTextBox.MinValue = -100000000000D
            Me.MaxProductStrengthFilterTextBox.MaxValue = 100000000000D
            Me.MaxProductStrengthFilterTextBox.IsFilter = True
            Me.MaxProductStrengthFilterTextBox.Height = 23
            Me.MaxProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.MaxProductStrengthFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.MaxProductStrengthFilterTextBox_Label.ForeColor = System.Drawing.Color.White
            ' The min and max captions differ only in their first word. Both end in "(%)", like
            ' the Strength column caption in the grids.
            Me.MaxProductStrengthFilterTextBox_Label.Caption = "Max Strength (%):"
            Me.MaxProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' The manager filter is a combo box whose Name mentions the UID. The grids show the
            ' manager through the captioned ACCOUNTMANAGERUSERDISPLAYNAME column and keep
            ' ACCOUNTMANAGERUID uncaptioned.
            Me.AccountManagerUIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
            Me.AccountManagerUIDFilterComboBox.Name = "AccountManagerUIDFilterComboBox"
            Me.AccountManagerUIDFilterComboBox.IsFilter = True
            Me.AccountManagerUIDFilterComboBox.Height = 23
            Me.AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            ' The label reads "Account Manager:", the same words as the Account Manager column
            ' caption in both grids.
            Me.AccountManagerUIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label
            Me.AccountManagerUIDFilterComboBox_Label.ForeColor = System.Drawing.Color.White
            Me.AccountManagerUIDFilterComboBox_Label.Caption = "Account Manager:"
            Me.AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            'Setup ClientPrice Grid and grid columns
            ClientPriceGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The COLUMN_ bookkeeping columns take string literal names rather than
            ' ClientPriceListFields constants. They have no caption, use Report permission, and
            ' appear in the same set in both grids.
            ClientPriceGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ISDELETED and COLUMN_HASCHANGED are typed varchar like the other bookkeeping
            ' columns, not boolean, even though the flag columns further down use
            ' ColumnType.boolean.
            ClientPriceGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only bookkeeping column given a width (21), and it is pinned to the
            ' left.
            ClientPriceGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.varchar, Nothing, 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORTEXT closes the set of six bookkeeping columns. The internal grid
            ' assigns the same six in the same order.
            ClientPriceGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The ID and flag columns below have no caption and use Report permission. Most of
            ' them match a filter control above: client, supplier, product, producer, type,
            ' category, sub category, traits, strengths and account manager.
            ClientPriceGrid_Columns.AccountManagerUID = New GridColumn(ClientPriceListFields.ACCOUNTMANAGERUID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each of these columns takes its name from a ClientPriceListFields constant, so a
            ' renamed field flows in through the constant. The bookkeeping columns above would
            ' instead need their literals edited by hand.
            ClientPriceGrid_Columns.ClientID = New GridColumn(ClientPriceListFields.CLIENTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.ClientPriceGroupID = New GridColumn(ClientPriceListFields.CLIENTPRICEGROUPID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' CLIENTPRICEID is assigned as a column here and is also passed as the third argument
            ' of the grid constructor. The field the grid is built on is therefore part of its own
            ' column type.
            ClientPriceGrid_Columns.ClientPriceID = New GridColumn(ClientPriceListFields.CLIENTPRICEID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsActive, TrafficLightID, ClientPriceID and IsNotGroupPrice are the uncaptioned
            ' columns that have no matching filter control on this screen.
            ClientPriceGrid_Columns.IsActive = New GridColumn(ClientPriceListFields.ISACTIVE, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsAgency = New GridColumn(ClientPriceListFields.ISAGENCY, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsAgencyOrVindies = New GridColumn(ClientPriceListFields.ISAGENCYORVINDIES, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsBiodynamic = New GridColumn(ClientPriceListFields.ISBIODYNAMIC, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsFineWine = New GridColumn(ClientPriceListFields.ISFINEWINE, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsNotAgencyAndNotVindies = New GridColumn(ClientPriceListFields.ISNOTAGENCYANDNOTVINDIES, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsNotGroupPrice exists only in the client grid, and the delete button column below
            ' is built from it.
            ClientPriceGrid_Columns.IsNotGroupPrice = New GridColumn(ClientPriceListFields.ISNOTGROUPPRICE, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsOrganic = New GridColumn(ClientPriceListFields.ISORGANIC, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsSparkling = New GridColumn(ClientPriceListFields.ISSPARKLING, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsVegan = New GridColumn(ClientPriceListFields.ISVEGAN, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsVegetarian = New GridColumn(ClientPriceListFields.ISVEGETARIAN, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.IsVindies = New GridColumn(ClientPriceListFields.ISVINDIES, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Min and Max strength are plain numeric Report columns with no format string.
            ' ProductStrength differs: it is captioned and formatted with p2.
            ClientPriceGrid_Columns.MaxProductStrength = New GridColumn(ClientPriceListFields.MAXPRODUCTSTRENGTH, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.MinProductStrength = New GridColumn(ClientPriceListFields.MINPRODUCTSTRENGTH, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.ProducerID = New GridColumn(ClientPriceListFields.PRODUCERID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.ProductCategoryID = New GridColumn(ClientPriceListFields.PRODUCTCATEGORYID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.ProductID = New GridColumn(ClientPriceListFields.PRODUCTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.ProductSubCategoryID = New GridColumn(ClientPriceListFields.PRODUCTSUBCATEGORYID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.ProductTypeID = New GridColumn(ClientPriceListFields.PRODUCTTYPEID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPriceGrid_Columns.SupplierID = New GridColumn(ClientPriceListFields.SUPPLIERID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TrafficLightID is numeric like the other ID columns. It is the last uncaptioned
            ' column before the captioned ones begin.
            ClientPriceGrid_Columns.TrafficLightID = New GridColumn(ClientPriceListFields.TRAFFICLIGHTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here on, the columns get captions, Data permission and the "Product Prices"
            ' group. The eleventh argument is filled only on captioned varchar columns: 25 here,
            ' 100 for Client, 156 for Product, 25 for Product Type, 10 for Ref No and 30 for
            ' Account Manager. It is Nothing on every numeric column.
            ClientPriceGrid_Columns.ClientPriceTypeName = New GridColumn(ClientPriceListFields.CLIENTPRICETYPENAME, ColumnType.varchar, "Exception" & vbNewLine & "Type", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 25, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The captioned text columns leave the fourth argument Nothing. Every captioned
            ' numeric column sets it, to 90 for most and 60 for Days Since Last Sale.
            ClientPriceGrid_Columns.ClientName = New GridColumn(ClientPriceListFields.CLIENTNAME, ColumnType.varchar, "Client", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 100, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "Product" is a one-word caption. The two-line captions use vbNewLine, which inserts
            ' a carriage return and line feed to break the header, as in "Product" & vbNewLine &
            ' "Type" just below.
            ClientPriceGrid_Columns.ProductFullName = New GridColumn(ClientPriceListFields.PRODUCTFULLNAME, ColumnType.varchar, "Product", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 156, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Product Type is split over two lines in this grid, in the same way as Exception Type
            ' above it.
            ClientPriceGrid_Columns.ProductTypeName = New GridColumn(ClientPriceListFields.PRODUCTTYPENAME, ColumnType.varchar, "Product" & vbNewLine & "Type", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 25, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "p2" is the .NET percent format, which multiplies by 100: a stored strength of 0.125
            ' shows as "12.50 %", with symbol and spacing taken from the current culture. Values
            ' must therefore be fractions for the "(%)" caption to read right; a stored 12.5 would
            ' show as "1,250.00 %".
            ClientPriceGrid_Columns.ProductStrength = New GridColumn(ClientPriceListFields.PRODUCTSTRENGTH, ColumnType.numeric, "Strength" & vbNewLine & "(%)", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            ' "c2" is the .NET currency format with two decimals. The symbol and separators come
            ' from the current culture, so 12.5 shows as 12.50 with that culture's currency sign.
            ClientPriceGrid_Columns.PriceExcVAT = New GridColumn(ClientPriceListFields.PRICEEXCVAT, ColumnType.numeric, "Price" & vbNewLine & "Exc VAT", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Exc VAT and Inc VAT are two separate columns with identical settings apart from
            ' field and caption. Nothing in this constructor computes one from the other.
            ClientPriceGrid_Columns.PriceIncVAT = New GridColumn(ClientPriceListFields.PRICEINCVAT, ColumnType.numeric, "Price" & vbNewLine & "Inc VAT", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' This column differs from the internal grid's ItemPrice in three ways. Here it is
            ' ReadOnly, has the fourth flag set True, and carries the bounds 0 and
            ' 1,000,000,000,000. The internal one is Data with no bounds. A change to one grid's
            ' definition does not carry over to the other.
            ClientPriceGrid_Columns.ItemPrice = New GridColumn(ClientPriceListFields.ITEMPRICE, ColumnType.numeric, "Quoted" & vbNewLine & "Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, True, Nothing, 0, 1000000000000, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)           'DeNormalised, Cannot EDIT, Ignore list should not include (Data exists in BlotterView)
            ' Avg Cost Price uses the same c2 format and 90 width as the price columns. With c2, a
            ' value of 12.346 shows as 12.35, because it is rounded to two decimals.
            ClientPriceGrid_Columns.ItemCostPrice = New GridColumn(ClientPriceListFields.ITEMCOSTPRICE, ColumnType.numeric, "Avg Cost" & vbNewLine & "Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' "p1" shows a percentage with one decimal: a stored margin of 0.255 shows as 25.5 %.
            ' ClientMargin uses the same format.
            ClientPriceGrid_Columns.Margin = New GridColumn(ClientPriceListFields.MARGIN, ColumnType.numeric, "Margin", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' These two patterns differ from the internal grid's, which uses "n0" for both and
            ' aligns right. With the "#" pattern a value of 0 prints as an empty string, since "#"
            ' emits no digit for a zero. With "n0", 0 prints as "0" and 1234 prints as "1,234"
            ' under a culture that groups digits with commas.
            ClientPriceGrid_Columns.DaysSinceLastSale = New GridColumn(ClientPriceListFields.DAYSSINCELASTSALE, ColumnType.numeric, "Days Since" & vbNewLine & "Last Sale", 60, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            ' Ref No is the only ReadOnly varchar column in this grid; every other captioned text
            ' column here is Data.
            ClientPriceGrid_Columns.RefNo = New GridColumn(ClientPriceListFields.REFNO, ColumnType.varchar, "Ref No", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 10, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Like ItemPrice above, this column is ReadOnly with bounds 0 to 1,000,000,000,000.
            ' The internal grid's ClientResalePrice is Data and has no bounds.
            ClientPriceGrid_Columns.ClientResalePrice = New GridColumn(ClientPriceListFields.CLIENTRESALEPRICE, ColumnType.numeric, "Resale" & vbNewLine & "Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, 0, 1000000000000, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing) 'Normally would be DATA, but is a formula of Quoted Price
            ' Client Margin uses p1, like Margin, so a stored 0.3 shows as 30.0 %, with the
            ' percent sign placed according to the current culture.
            ClientPriceGrid_Columns.ClientMargin = New GridColumn(ClientPriceListFields.CLIENTMARGIN, ColumnType.numeric, "Client" & vbNewLine & "Margin", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' RRP is formatted c2 and right-aligned like the other money columns. It has no bounds
            ' and no setting that sets it apart from them.
            ClientPriceGrid_Columns.RRP = New GridColumn(ClientPriceListFields.RRP, ColumnType.numeric, "RRP", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' The manager's display name is the last captioned data column of the client grid. Its
            ' 30 in the eleventh argument matches the internal grid's column of the same field.
            ClientPriceGrid_Columns.AccountManagerUserDisplayName = New GridColumn(ClientPriceListFields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.varchar, "Account Manager", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 30, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The last argument reads ClientPriceGrid_Columns.IsNotGroupPrice at this point, so
            ' that column has to stay assigned above this line. If it were moved below, Nothing
            ' would be passed instead. This delete column is pinned right, is 22 wide, and exists
            ' only in the client grid, as does IsNotGroupPrice.
            ClientPriceGrid_Columns.DeleteButton = New GridColumn("CLIENTPRICEGRID_DELETEBUTTON", ColumnType.button, "X", 22, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, True, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, ClientPriceGrid_Columns.IsNotGroupPrice) 'Not Product permissions as we also use this to allow deleting which we wish to stay product permissions
            ' Every column field is assigned above before the column type is handed to the grid.
            ' Both grids take the same remaining arguments, including CLIENTPRICEID in third
            ' place.
            ClientPriceGrid = New CloudStreet.WinForms.Controls.Grids.Grid("ClientPriceGrid", GetType(ClientPriceGrid_Columns), ClientPriceListFields.CLIENTPRICEID, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, True, False, True, False, "Product Prices", False, Nothing, Nothing, Nothing, False, False) 'Not Product permissions as we also use this to allow deleting which we wish to stay product permissions

            'Setup ClientPrice Internal Grid and grid columns
            ClientPrice_InternalGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The internal grid repeats the six bookkeeping columns with the same settings. They
            ' are assigned to ClientPrice_InternalGrid_Columns, so the two grids hold separate
            ' column objects.
            ClientPrice_InternalGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.varchar, Nothing, 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.varchar, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The internal ID and flag columns are assigned in the same alphabetical order, and
            ' with the same arguments, as the client grid's.
            ClientPrice_InternalGrid_Columns.AccountManagerUID = New GridColumn(ClientPriceListFields.ACCOUNTMANAGERUID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ClientID = New GridColumn(ClientPriceListFields.CLIENTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ClientPriceGroupID = New GridColumn(ClientPriceListFields.CLIENTPRICEGROUPID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ClientPriceID = New GridColumn(ClientPriceListFields.CLIENTPRICEID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsActive = New GridColumn(ClientPriceListFields.ISACTIVE, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsAgency = New GridColumn(ClientPriceListFields.ISAGENCY, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsAgencyOrVindies = New GridColumn(ClientPriceListFields.ISAGENCYORVINDIES, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsBiodynamic = New GridColumn(ClientPriceListFields.ISBIODYNAMIC, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsFineWine = New GridColumn(ClientPriceListFields.ISFINEWINE, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsNotAgencyAndNotVindies = New GridColumn(ClientPriceListFields.ISNOTAGENCYANDNOTVINDIES, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsOrganic = New GridColumn(ClientPriceListFields.ISORGANIC, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsSparkling = New GridColumn(ClientPriceListFields.ISSPARKLING, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsVegan = New GridColumn(ClientPriceListFields.ISVEGAN, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsVegetarian = New GridColumn(ClientPriceListFields.ISVEGETARIAN, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.IsVindies = New GridColumn(ClientPriceListFields.ISVINDIES, ColumnType.boolean, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.MaxProductStrength = New GridColumn(ClientPriceListFields.MAXPRODUCTSTRENGTH, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.MinProductStrength = New GridColumn(ClientPriceListFields.MINPRODUCTSTRENGTH, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ProducerID = New GridColumn(ClientPriceListFields.PRODUCERID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ProductCategoryID = New GridColumn(ClientPriceListFields.PRODUCTCATEGORYID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ProductID = New GridColumn(ClientPriceListFields.PRODUCTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ProductSubCategoryID = New GridColumn(ClientPriceListFields.PRODUCTSUBCATEGORYID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ProductTypeID = New GridColumn(ClientPriceListFields.PRODUCTTYPEID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.SupplierID = New GridColumn(ClientPriceListFields.SUPPLIERID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.TrafficLightID = New GridColumn(ClientPriceListFields.TRAFFICLIGHTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Report, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The internal grid assigns Client and Product before Exception Type, while the client
            ' grid assigns Exception Type first. The arguments of each column are the same in both
            ' grids.
            ClientPrice_InternalGrid_Columns.ClientName = New GridColumn(ClientPriceListFields.CLIENTNAME, ColumnType.varchar, "Client", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 100, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ProductFullName = New GridColumn(ClientPriceListFields.PRODUCTFULLNAME, ColumnType.varchar, "Product", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 156, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientPrice_InternalGrid_Columns.ClientPriceTypeName = New GridColumn(ClientPriceListFields.CLIENTPRICETYPENAME, ColumnType.varchar, "Exception" & vbNewLine & "Type", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 25, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This caption is one line here, while the client grid splits it over two lines.
            ' Client Margin differs between the grids in the same way.
            ClientPrice_InternalGrid_Columns.ProductTypeName = New GridColumn(ClientPriceListFields.PRODUCTTYPENAME, ColumnType.varchar, "Product Type", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 25, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Strength keeps the p2 format, 90 width and right alignment it has in the client
            ' grid.
            ClientPrice_InternalGrid_Columns.ProductStrength = New GridColumn(ClientPriceListFields.PRODUCTSTRENGTH, ColumnType.numeric, "Strength" & vbNewLine & "(%)", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            ClientPrice_InternalGrid_Columns.PriceExcVAT = New GridColumn(ClientPriceListFields.PRICEEXCVAT, ColumnType.numeric, "Price" & vbNewLine & "Exc VAT", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ClientPrice_InternalGrid_Columns.PriceIncVAT = New GridColumn(ClientPriceListFields.PRICEINCVAT, ColumnType.numeric, "Price" & vbNewLine & "Inc VAT", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' In the internal grid, Quoted Price is Data with no bounds and the fourth flag False,
            ' unlike the client grid's ReadOnly, bounded column.
            ClientPrice_InternalGrid_Columns.ItemPrice = New GridColumn(ClientPriceListFields.ITEMPRICE, ColumnType.numeric, "Quoted" & vbNewLine & "Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Avg Cost Price matches the client grid's column in every argument.
            ClientPrice_InternalGrid_Columns.ItemCostPrice = New GridColumn(ClientPriceListFields.ITEMCOSTPRICE, ColumnType.numeric, "Avg Cost" & vbNewLine & "Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Margin keeps the p1 format, so both grids show a stored margin with one decimal
            ' place as a percentage.
            ClientPrice_InternalGrid_Columns.Margin = New GridColumn(ClientPriceListFields.MARGIN, ColumnType.numeric, "Margin", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' Unlike the client grid's "#" pattern, n0 groups digits and still rounds to whole
            ' days. 12.6 shows as 13 under both patterns, while 1234 shows as 1234 under "#" and
            ' as 1,234 under n0 in a culture that groups digits with commas.
            ClientPrice_InternalGrid_Columns.DaysSinceLastSale = New GridColumn(ClientPriceListFields.DAYSSINCELASTSALE, ColumnType.numeric, "Days Since" & vbNewLine & "Last Sale", 60, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Ref No is Data in this grid, so here every captioned text column shares the same
            ' permission.
            ClientPrice_InternalGrid_Columns.RefNo = New GridColumn(ClientPriceListFields.REFNO, ColumnType.varchar, "Ref No", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 10, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Resale Price keeps the c2 format, 90 width and right alignment of the client grid's
            ' column.
            ClientPrice_InternalGrid_Columns.ClientResalePrice = New GridColumn(ClientPriceListFields.CLIENTRESALEPRICE, ColumnType.numeric, "Resale" & vbNewLine & "Price", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Client Margin keeps the p1 format of the client grid, so a stored 0.3 shows as 30.0
            ' % here too.
            ClientPrice_InternalGrid_Columns.ClientMargin = New GridColumn(ClientPriceListFields.CLIENTMARGIN, ColumnType.numeric, "Client Margin", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' RRP matches the client grid's column in every argument.
            ClientPrice_InternalGrid_Columns.RRP = New GridColumn(ClientPriceListFields.RRP, ColumnType.numeric, "RRP", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' The display name column is the last column assigned for the internal grid, as it is
            ' the last captioned data column of the client grid.
            ClientPrice_InternalGrid_Columns.AccountManagerUserDisplayName = New GridColumn(ClientPriceListFields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.varchar, "Account Manager", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Data, False, False, False, False, 30, Nothing, Nothing, "Product Prices", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This grid is built like the client grid, but its column type has no IsNotGroupPrice
            ' or DeleteButton column. Its ItemPrice, ClientResalePrice and RefNo columns are Data
            ' rather than ReadOnly.
            ClientPrice_InternalGrid = New CloudStreet.WinForms.Controls.Grids.Grid("ClientPrice_InternalGrid", GetType(ClientPrice_InternalGrid_Columns), ClientPriceListFields.CLIENTPRICEID, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, True, False, True, False, "Product Prices", False, Nothing, Nothing, Nothing, False, False)

            'Setup the tab strip
            Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of Tab)(New Tab() {Me.ClientPriceTab}), "ClientPrice")
            ' The "ClientPrice" name given to the strip matches the Name set on ClientPriceTab.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)


        End Sub


#End Region


    End Class

End Namespace
