' Builds, in one constructor, every control and grid column that a bonded pick list item screen is
' made of, and exposes them as properties for other code to place and bind. The constructor
' creates the header labels, the filter panel and its inputs, three tabs guarded by security
' groups, the save, cancel and action buttons and the notes box. It then fills the shared column
' slots of the nested Grid_Columns structure, and builds the grid from that structure's type and
' the tab strip from the three tabs last. The nullable record properties start empty and nothing
' here sets them.
Option Explicit On
Option Strict On

Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Images
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace BondedPickList.Details

    ''' <summary>
    ''' Only the three header labels carry Implements clauses here; every other control and value is
    ''' an ordinary public property, so callers that need them must hold this concrete type rather
    ''' than the interface.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Stored only so the constructor can pass it to Tabs.UseCustomKeyHandlers once the tab
        ''' strip exists; being ReadOnly it stays the configuration handed to New.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The filter panel buttons get only a caption and a height of 29, with no Name or security
        ''' group, unlike most action buttons below.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Starts with an empty caption and is never given text in this class, so any filter
        ''' message has to be written into its Caption by other code.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Defaults to 244 on every instance; as a public settable Nullable it can be replaced or
        ''' cleared by callers after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 244
        ''' <summary>
        ''' Assigned at the very end of the constructor, because its list is built from MainTab,
        ''' NotesTab and BondedPickListReportTab, which must already exist.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property NotesTab As Tab
        Public Property BondedPickListReportTab As Tab

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        Public Property NotesSaveButton As Button
        Public Property NotesCancelButton As Button

        ''' <summary>
        ''' Declared but not created in this constructor, so it stays Nothing until other code
        ''' assigns a report for the report tab.
        ''' </summary>
        Public Property BondedPickListReport_TabReport As QUAVIRA.Common.Reports.BondedPickList.Custom.Report
        ''' <summary>
        ''' Confirm, discard and add are created with IsDataAction True, while the three "&gt;&gt;"
        ''' navigation buttons are created with it False.
        ''' </summary>
        Public Property ConfirmBondedStockPickListButton As Button
        Public Property DiscardBondedStockPickListButton As Button
        Public Property ViewStock_MovementButton As Button
        Public Property EditPurchaseOrderButton As Button
        Public Property EditSalesOrderButton As Button
        Public Property AddBondedPickListButton As Button

        ' List Filters
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        ''' <summary>
        ''' Every filter input below comes with its own label, and each label is white to sit on the
        ''' filter panel.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox_Label As Label
        ''' <summary>
        ''' A plain text box, a separate ProductID value and a "&gt;&gt;" button form the product
        ''' filter; nothing in this class links the three, so their values are kept in step by other
        ''' code.
        ''' </summary>
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As Button
        Public Property ProductIDFilterSelector_Label As Label
        Public Property ProducerIDFilterComboBox As ComboBox
        Public Property ProducerIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Typed to Integer, so this filter takes whole numbers only; its range and format are set
        ''' in the constructor.
        ''' </summary>
        Public Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property PurchaseOrderNoFilterTextBox_Label As Label
        Public Property SupplierIDFilterComboBox As ComboBox
        Public Property SupplierIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Shares its name stem with the hidden IsNotZero grid column, just as
        ''' HasStockFilterCheckBox does with HasStock.
        ''' </summary>
        Public Property IsNotZeroFilterCheckBox As CheckBox
        Public Property IsNotZeroFilterCheckBox_Label As Label
        Public Property HasStockFilterCheckBox As CheckBox
        Public Property HasStockFilterCheckBox_Label As Label

        ' Record Field Properties
        Public Property BondedPickListID As Integer? = Nothing
        ''' <summary>
        ''' Every record property is Nullable and starts as Nothing, so HasValue False marks a value
        ''' that has not been loaded, distinct from a real 0 or False.
        ''' </summary>
        Public Property BondedPickListTypeID As Integer? = Nothing
        Public Property ClientID As Integer? = Nothing
        Public Property ConfirmedByUID As Integer? = Nothing
        Public Property ConfirmedDateTime As DateTime? = Nothing
        Public Property FromLocationID As Integer? = Nothing
        ''' <summary>
        ''' Boolean? gives three states; code reading these flags has to treat Nothing separately
        ''' from False rather than using them directly in an If.
        ''' </summary>
        Public Property HasRelatedBondedPickList As Boolean? = Nothing
        Public Property IsConfirmedDutyPayment As Boolean? = Nothing
        Public Property IsNotToUnit As Boolean? = Nothing
        Public Property RelatedBondedPickListID As Integer? = Nothing
        Public Property RelatedPurchaseOrderID As Integer? = Nothing
        Public Property RelatedSalesOrderID As Integer? = Nothing
        ''' <summary>
        ''' Holds text only; HeaderPanelSubTitleLabel gets no caption in the constructor, and this
        ''' class never copies SubtitleText into it.
        ''' </summary>
        Public Property SubtitleText As String = Nothing
        Public Property ToLocationID As Integer? = Nothing
        Public Property LocationID As Integer? = Nothing
        Public Property MovementTypeID As Integer? = Nothing
        Public Property NotesTextBox_Label As Label
        ''' <summary>
        ''' Created with a MaxLength of 250000 and multi-line input; see the constructor.
        ''' </summary>
        Public Property NotesTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Assigned once, after every Grid_Columns slot is filled, from the Grid_Columns type
        ''' rather than from a list of column objects.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' Order matters: the Grid_Columns slots are filled before the Grid is built from that
        ''' type, and the three tabs exist before the TabStrip list is formed; moving the TabStrip
        ''' line above a tab assignment would put Nothing into the list. WFSV.CurrentUser must be
        ''' set before this runs, because the user info caption reads it here.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            MyBase.New()
            _cfg = configuration

            ' The caption matches MainTab's caption, so the header and the first tab read the same
            ' text.
            HeaderPanelTitleLabel =
                    New Label With {.Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White, .Caption = "Bonded Stock Pick List Items"}

            ' No caption is set, so the subtitle shows nothing until other code assigns one.
            HeaderPanelSubTitleLabel =
                New Label _
                    With {.Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow}

            ' The caption is joined once at construction, so a name of "<name>" and role "<role>"
            ' give "<name> - <role>" and later changes to the current user are not reflected.
            ' AutoSize False keeps the label's own size, so the TopRight alignment places the text
            ' within that box.
            HeaderPanelUserInfoLabel =
                New Label _
                    With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False,
                        .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White,
                        .TextAlignment = ContentAlignment.TopRight}

            ' Two "Filters" labels exist so the panel can show a horizontal heading when expanded
            ' and a vertical one when collapsed.
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False),
                                                              .ForeColor = Color.White}

            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False),
                                                              .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

            ' The collapse and expand buttons use the same height of 29 as every other panel and
            ' action button, keeping rows aligned.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}

            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

            ' Captions put an ampersand before a letter; across the filter and action buttons the
            ' marked letters F, L, S, C, R, D, O, U, A and E are all different, so a new caption
            ' should pick an unused letter.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}

            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            ' The caption starts as an empty string, and this label alone among the panel labels
            ' uses a size 8 font with True as its second GetFont argument.
            Filter_ValidationLabel = New Label _
                    With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False),
                    .ForeColor = Color.FromArgb(255, 247, 91)}



            ' The three panel labels get DesignPermissionType Disabled and no security group,
            ' matching most filter inputs below.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Disabled
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Disabled
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' The Name "Main" is also the string passed to the TabStrip constructor at the end, so
            ' the two strings are tied; change both together.
            MainTab =
                New Tab _
                    With {.Name = "Main", .Caption = "Bonded Stock Pick List Items"}

            ' All three tabs are placed in the "Investment Stock" security group, the same group
            ' as the save buttons and most grid columns.
            MainTab.ControlPermissions.SecurityGroup="Investment Stock"
            ' Both cancel buttons are given the same Name, "CancelButton", while neither save
            ' button is named; DefaultTabStop False is set on all four.
            MainCancelButton =
                New Button _
                    With {.Name = "CancelButton",
                    .Caption = "&Cancel", .Height = 29,
                    .DefaultTabStop = False}
            ' Only the save button is marked IsDataAction and given a security group; its cancel
            ' partner has neither.
            MainSaveButton =
                New Button _
                    With {
                    .IsDataAction = True, .Caption = "&Save", .Height = 29,
                    .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' Built the same way as the main tab, with its own save and cancel pair so each tab
            ' has its own pair.
            NotesTab =
                New Tab _
                    With {.Name = "Notes", .Caption = "Pick List Notes"}
            NotesTab.ControlPermissions.SecurityGroup="Investment Stock"
            ' Same settings as MainCancelButton, including the shared Name "CancelButton".
            NotesCancelButton =
                New Button _
                    With {.Name = "CancelButton",
                    .Caption = "&Cancel", .Height = 29,
                    .DefaultTabStop = False}
            ' Same settings as MainSaveButton, including IsDataAction True.
            NotesSaveButton =
                New Button _
                    With {
                    .IsDataAction = True, .Caption = "&Save", .Height = 29,
                    .DefaultTabStop = False}
            NotesSaveButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' The report tab has no save or cancel buttons of its own;
            ' BondedPickListReport_TabReport, its report, is not created here.
            BondedPickListReportTab =
                New Tab _
                    With {.Name = "BondedPickListReport", .Caption = "Report"}
            BondedPickListReportTab.ControlPermissions.SecurityGroup = "Investment Stock"

            ' Confirm, discard and add are the action buttons marked IsDataAction True, and all
            ' three sit in "Investment Stock".
            ConfirmBondedStockPickListButton = New Button With {.Caption = "Confi&rm Pick List",
                                                                  .Name = "ConfirmBondedStockPickList",
                                                                  .Height = 29,
                                                                  .IsDataAction = True}
            ConfirmBondedStockPickListButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' Same settings as the confirm button apart from caption and Name.
            DiscardBondedStockPickListButton = New Button With {.Caption = "&Discard Pick List",
                                                                  .Name = "DiscardBondedStockPickList",
                                                                  .Height = 29,
                                                                  .IsDataAction = True}
            DiscardBondedStockPickListButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' This button uses the "Stock Control" group, not "Investment Stock", and IsDataAction
            ' False, like the other two ">>" buttons.
            ViewStock_MovementButton = New Button With {.Caption = "St&ock History >>",
                                                                  .Name = "ViewStock_Movement",
                                                                  .Height = 29,
                                                                  .IsDataAction = False}
            ViewStock_MovementButton.ControlPermissions.SecurityGroup = "Stock Control"


            ' Placed in the "Purchases" security group; IsDataAction False.
            EditPurchaseOrderButton = New Button With {.Caption = "P&urchase Order >>",
                                                                  .Name = "EditPurchaseOrder",
                                                                  .Height = 29,
                                                                  .IsDataAction = False}
            EditPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchases"


            ' Placed in the "Sales" security group; IsDataAction False.
            EditSalesOrderButton = New Button With {.Caption = "S&ales Order >>",
                                                                  .Name = "EditSalesOrder",
                                                                  .Height = 29,
                                                                  .IsDataAction = False}
            EditSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"


            ' The fourth IsDataAction button, in "Investment Stock" like confirm and discard.
            AddBondedPickListButton = New Button With {.Caption = "Add R&edemption Pick List",
                                                                  .Name = "AddBondedPickList",
                                                                  .Height = 29,
                                                                  .IsDataAction = True}
            AddBondedPickListButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' Filter inputs are named, marked IsFilter True and given height 23; the Name strings
            ' match the property names.
            DBSearchTextFilterTextBox =
            New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            ' DesignPermissionType Disabled is set on the search box and its label, as on most
            ' filter inputs and labels.
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            DBSearchTextFilterTextBox_Label = New Label _
                    With {.ForeColor = Color.White, .Caption = "Search:"}
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ProductIDFilterSelector =
            New NonMaskedTextBox With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
            ' The product text box and its label are the only filter pair given
            ' DesignPermissionType Enabled; every other filter input and label here gets Disabled.
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            ProductIDFilterSelector_Label = New Label _
                    With {.ForeColor = Color.White, .Caption = "Product:"}
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled


            ' The ">>" button beside the product box gets no Name, no height and no permission
            ' settings, unlike every other button in this class.
            ProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}

            ' No items are loaded here; the combo box is empty until other code fills it.
            ProducerIDFilterComboBox = _
                New ComboBox With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ProducerIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Producer:"}
            ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' "d0" shows whole numbers without group separators, so 12345 shows as "12345".
            ' MinValue and MaxValue of -2000000000 and 2000000000 lie inside Int32's range of
            ' about plus or minus 2147483647, so the bounds always fit the Integer type.
            PurchaseOrderNoFilterTextBox = _
                New MaskedNumericTextBox(Of Integer) _
                    With {.Name = "PurchaseOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
            PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            PurchaseOrderNoFilterTextBox_Label = New Label _
                With {.ForeColor = Color.White, .Caption = "Purchase Order No:"}
            PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' Empty on construction, like the producer combo box.
            SupplierIDFilterComboBox = _
                New ComboBox With {.Name = "SupplierIDFilterComboBox", .IsFilter = True, .Height = 23}
            SupplierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            SupplierIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Supplier:"}
            SupplierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' Both check boxes use height 23 and IsFilter True like the text and combo filters.
            IsNotZeroFilterCheckBox =
            New CheckBox With {.Name = "IsNotZeroFilterCheckBox", .IsFilter = True, .Height = 23}
            IsNotZeroFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            IsNotZeroFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Show Non-Zero Only?:"}
            IsNotZeroFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' Same settings as IsNotZeroFilterCheckBox apart from its name.
            HasStockFilterCheckBox =
                    New CheckBox With {.Name = "HasStockFilterCheckBox", .IsFilter = True, .Height = 23}
            HasStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            HasStockFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Bonded In Stock Only?:"}
            HasStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

            ' MaxLength 250000 bounds the note text. The box is multi-line yet created with the
            ' same height 23 as single-line inputs.
            NotesTextBox =
                New NonMaskedTextBox _
                    With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True,
                    .Height = 23}
            ' The box and its label both get "Investment Stock", but only the box gets
            ' DesignPermissionType Disabled.
            NotesTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled
            NotesTextBox_Label = New Label With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

            ' Six housekeeping columns come first, all Text, PermissionType.Hidden and named by
            ' string literals rather than by the data layer's field constants.
            Grid_Columns.COLUMN_ISVALID =
                New GridColumn _
                    ("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED =
                New GridColumn _
                    ("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED =
                New GridColumn _
                    ("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG =
                New GridColumn _
                    ("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only housekeeping column given a width, 21, and pinned to the left.
            Grid_Columns.COLUMN_ERRORBUTTON =
                New GridColumn _
                    ("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT =
                New GridColumn _
                    ("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Record Columns
            Grid_Columns.BondedPickListID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.BONDEDPICKLISTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Record columns take their names from BondedPickListItem_List.Fields constants, so
            ' they follow the data layer's field names. The id columns are Numeric and Hidden, so
            ' they travel with each row without being shown.
            Grid_Columns.BondedPickListItemID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.BONDEDPICKLISTITEMID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FromStockLocationID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.FROMSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasStock and IsNotZero are hidden Checkbox columns whose names match the stems of
            ' the two filter check boxes.
            Grid_Columns.HasStock =
                New GridColumn _
                    (BondedPickListItem_List.Fields.HASSTOCK, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsNotZero =
                New GridColumn _
                    (BondedPickListItem_List.Fields.ISNOTZERO, ColumnType.Checkbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ProducerID, ProductID, PurchaseOrderNo and SupplierID are hidden too, and each
            ' shares its name stem with one of the filter inputs.
            Grid_Columns.ProducerID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PRODUCERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderLineID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PURCHASEORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderNo =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PURCHASEORDERNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.SALESORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToProductID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.TOPRODUCTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToStockLocationID =
                New GridColumn _
                    (BondedPickListItem_List.Fields.TOSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned Left with the separator after it, so both stay in view while other columns
            ' scroll. Text columns leave the width argument Nothing and pass a number in a later
            ' slot instead, 156 here.
            Grid_Columns.ProductFullName =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.Enabled, False, False, False, False,
                     156, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separator columns have width 5 and no caption; the numbers in their names are used
            ' as they stand and appear only here and in the matching slot.
            Grid_Columns.PostSeparator7214 =
                New GridColumn _
                    ("PostSeparator7214", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header into two lines, "From" over "Rotation No"; most captions
            ' below use the same split.
            Grid_Columns.FromRotationNo =
                New GridColumn _
                    (BondedPickListItem_List.Fields.FROMROTATIONNO, ColumnType.Text, "From" & vbCrLf & "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     25, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineNoText =
                New GridColumn _
                    (BondedPickListItem_List.Fields.SALESORDERLINENOTEXT, ColumnType.Text, "Sales" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "p2" is the percent format, which multiplies by 100, so a stored 0.4 shows as 40.00
            ' % with the symbol placed by the current culture.
            Grid_Columns.ProductStrength =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PRODUCTSTRENGTH, ColumnType.Numeric, "Strength" & vbCrLf & "(%)", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            ' The custom format groups thousands and keeps up to three decimals, so 1234567.5
            ' shows as "1,234,567.5" and 2.3456 as "2.346"; the second format, "g3", keeps three
            ' significant digits, so 2.3456 becomes "2.35".
            Grid_Columns.AvailablePickQty =
                New GridColumn _
                    (BondedPickListItem_List.Fields.AVAILABLEPICKQTY, ColumnType.Numeric, "Available" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.DutyUnpaidItemQty =
                New GridColumn _
                    (BondedPickListItem_List.Fields.DUTYUNPAIDITEMQTY, ColumnType.Numeric, "Duty UnPaid" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.DutyPaidItemQty =
                New GridColumn _
                    (BondedPickListItem_List.Fields.DUTYPAIDITEMQTY, ColumnType.Numeric, "Duty Paid" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The only record column passing 0 and 100000000000.0 in the two slots after the width
            ' slot, and one of only two record columns set to Disabled with no width text slot.
            ' Its Sum summary uses "n0", so rows of 12 and 30 give a footer of 42, and 1234 shows
            ' as "1,234".
            Grid_Columns.ActualItemQty =
                New GridColumn _
                    (BondedPickListItem_List.Fields.ACTUALITEMQTY, ColumnType.Numeric, "Item" & vbCrLf & "Qty", 60, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False,
                     Nothing, 0, 100000000000.0, "Investment Stock", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' "n0" rounds to a whole number with group separators, so 12 shows as "12".
            Grid_Columns.BatchSize =
                New GridColumn _
                    (BondedPickListItem_List.Fields.BATCHSIZE, ColumnType.Numeric, "Case" & vbCrLf & "Size", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Keeps up to two decimals, so 0.755 shows as "0.76"; "g2" keeps two significant
            ' digits.
            Grid_Columns.ProductVolume =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PRODUCTVOLUME, ColumnType.Numeric, "Unit Volume" & vbCrLf & "(litres)", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
            ' Same two-decimal pairing as ProductVolume.
            Grid_Columns.BatchQty =
                New GridColumn _
                    (BondedPickListItem_List.Fields.BATCHQTY, ColumnType.Numeric, "No of" & vbCrLf & "Cases", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.##", "g2", Nothing)
            ' "c2" is the currency format with two decimals, symbol and separators taken from the
            ' current culture.
            Grid_Columns.ItemPrice =
                New GridColumn _
                    (BondedPickListItem_List.Fields.ITEMPRICE, ColumnType.Numeric, "Item" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.BatchPrice =
                New GridColumn _
                    (BondedPickListItem_List.Fields.BATCHPRICE, ColumnType.Numeric, "Case Sale" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' One of four summed columns; rows of 10.5 and 4.25 give a footer of 14.75, shown in
            ' "c2" currency form.
            Grid_Columns.TotalStockPrice =
                New GridColumn _
                    (BondedPickListItem_List.Fields.TOTALSTOCKPRICE, ColumnType.Numeric, "Total Stock" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Text column with 21 in the later slot, the same as SalesOrderLineNoText.
            Grid_Columns.PurchaseOrderLineNoText =
                New GridColumn _
                    (BondedPickListItem_List.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text, "Purchase" & vbCrLf & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     21, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierName =
                New GridColumn _
                    (BondedPickListItem_List.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A second 5-wide separator, not pinned, splits the source columns from the
            ' destination block that starts with ToStockLocationName.
            Grid_Columns.PreSeparator104888 =
                New GridColumn _
                    ("PreSeparator104888", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToStockLocationName =
                New GridColumn _
                    (BondedPickListItem_List.Fields.TOSTOCKLOCATIONNAME, ColumnType.Text, "To Stock" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToProductFullName =
                New GridColumn _
                    (BondedPickListItem_List.Fields.TOPRODUCTFULLNAME, ColumnType.Text, "To Product", Nothing, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     156, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToItemQty =
                New GridColumn _
                    (BondedPickListItem_List.Fields.TOITEMQTY, ColumnType.Numeric, "To Item Qty", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' Created Disabled, whereas FromRotationNo above is Enabled.
            Grid_Columns.ToRotationNo =
                New GridColumn _
                    (BondedPickListItem_List.Fields.TOROTATIONNO, ColumnType.Text, "To" & vbCrLf & "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False,
                     25, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The third separator sets the two cost columns apart from the rest.
            Grid_Columns.PreSeparator26520 =
                New GridColumn _
                    ("PreSeparator26520", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Bottling and misc costs are summed in "c2", joining ActualItemQty and
            ' TotalStockPrice as the four columns with a Sum summary.
            Grid_Columns.BottlingCostExcVAT =
                New GridColumn _
                    (BondedPickListItem_List.Fields.BOTTLINGCOSTEXCVAT, ColumnType.Numeric, "Bottling Cost" & vbCrLf & "Exc VAT", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.MiscCostExcVAT =
                New GridColumn _
                    (BondedPickListItem_List.Fields.MISCCOSTEXCVAT, ColumnType.Numeric, "Misc Cost" & vbCrLf & "Exc VAT", 90, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Created Disabled with 100 in the later slot, the last record column before the
            ' button columns.
            Grid_Columns.Notes =
                New GridColumn _
                    (BondedPickListItem_List.Fields.NOTES, ColumnType.Text, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False,
                     100, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Button Columns
            Grid_Columns.ViewStockTargetButton =
                New GridColumn _
                    ("GRID_VIEWSTOCKTARGETBUTTON", ColumnType.Button, "Stock Targets >>", 121, PinnedColumnPosition.Right, PermissionType.Disabled, False, False, False, False,
                     Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Button columns are pinned Right and named with "GRID_" literals.
            ' ViewStockTargetButton uses "Stock Control" and a width of 121; the edit button is 29
            ' wide and is the only column here passing True as its seventh argument.
            Grid_Columns.EditBondedPickListItemButton =
                New GridColumn _
                    ("GRID_EDITBONDEDPICKLISTITEMBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Disabled, True, False, False, False,
                     Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Grid 
            Grid =
                New Grid _
                    ("Grid", GetType(Grid_Columns), BondedPickListItem_List.Fields.BONDEDPICKLISTITEMID,
                     PermissionType.Disabled, False, False, False, False, False, False, "Investment Stock",
                     False, Nothing, Nothing, Nothing, False, False)

            ' The Grid just above is built from GetType(Grid_Columns) with the item id field, the
            ' same field as the hidden BondedPickListItemID column. The tab list keeps the order
            ' Main, Notes, Report, and "Main" matches MainTab.Name.
            Tabs =
                New TabStrip(New List(Of Tab)({MainTab, NotesTab, BondedPickListReportTab}), "Main")
            ' Called after the strip is built so the key handlers act on the finished list of
            ' three tabs, using the configuration stored in _cfg.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub


        ''' <summary>
        ''' Holds only Shared properties and is never instanced here, so its slots are type-wide:
        ''' each new Fields instance overwrites the column objects the previous one assigned. A new
        ''' column needs both a slot here and an assignment in the constructor, or the slot stays
        ''' Nothing.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' Slots for the six housekeeping columns, declared in the order the constructor fills
            ''' them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ' Record Columns
            Public Shared Property BondedPickListID As GridColumn
            ''' <summary>
            ''' The record slots are declared in the same order as their assignments in the
            ''' constructor, separators included, so the two lists can be compared line by line.
            ''' </summary>
            Public Shared Property BondedPickListItemID As GridColumn
            Public Shared Property FromStockLocationID As GridColumn
            Public Shared Property HasStock As GridColumn
            Public Shared Property IsNotZero As GridColumn
            Public Shared Property ProducerID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property PurchaseOrderLineID As GridColumn
            Public Shared Property PurchaseOrderNo As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property ToProductID As GridColumn
            Public Shared Property ToStockLocationID As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property PostSeparator7214 As GridColumn
            Public Shared Property FromRotationNo As GridColumn
            Public Shared Property SalesOrderLineNoText As GridColumn
            Public Shared Property ProductStrength As GridColumn
            Public Shared Property AvailablePickQty As GridColumn
            Public Shared Property DutyUnpaidItemQty As GridColumn
            Public Shared Property DutyPaidItemQty As GridColumn
            Public Shared Property ActualItemQty As GridColumn
            Public Shared Property BatchSize As GridColumn
            Public Shared Property ProductVolume As GridColumn
            Public Shared Property BatchQty As GridColumn
            Public Shared Property ItemPrice As GridColumn
            Public Shared Property BatchPrice As GridColumn
            Public Shared Property TotalStockPrice As GridColumn
            Public Shared Property PurchaseOrderLineNoText As GridColumn
            Public Shared Property SupplierName As GridColumn
            Public Shared Property PreSeparator104888 As GridColumn
            Public Shared Property ToStockLocationName As GridColumn
            Public Shared Property ToProductFullName As GridColumn
            Public Shared Property ToItemQty As GridColumn
            Public Shared Property ToRotationNo As GridColumn
            Public Shared Property PreSeparator26520 As GridColumn
            Public Shared Property BottlingCostExcVAT As GridColumn
            Public Shared Property MiscCostExcVAT As GridColumn
            Public Shared Property Notes As GridColumn

            ' Button Columns
            Public Shared Property ViewStockTargetButton As GridColumn
            ''' <summary>
            ''' The edit button slot, filled with the "GRID_EDITBONDEDPICKLISTITEMBUTTON" column
            ''' pinned Right.
            ''' </summary>
            Public Shared Property EditBondedPickListItemButton As GridColumn

        End Structure


    End Class

End Namespace
