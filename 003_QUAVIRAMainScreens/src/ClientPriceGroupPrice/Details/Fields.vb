' Builds every control of the exception group prices screen in one constructor and exposes each
' through a public property for the code that lays out and drives the screen. It creates header
' labels, a filter panel with its buttons, a set of captioned filter inputs, the grid tab's action
' buttons, and a grid whose columns are defined by shared properties of the nested Grid_Columns
' structure. Order matters in two places. Every Grid_Columns property is assigned before the Grid
' is built from that structure's type, and the TabStrip exists before UseCustomKeyHandlers is
' called on it with the stored configuration. Because the column definitions are Shared, building
' a second instance replaces the definitions the first one set.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Lists
Imports CloudStreet.WinForms.Controls.ProductSelectorControls
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientPriceGroupPrice.Details
    ''' <summary>
    ''' Holds only control objects and their settings; none of the shown members loads data, reacts
    ''' to events or validates input, so behaviour changes belong in whatever consumes these
    ''' properties.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Constructor"
        ''' <summary>
        ''' The constructor method.
        ''' </summary>
        ''' <param name="configuration">The reference to the configuration.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal configuration As Configuration)
            ' Screen based security definition. This could also be assigned based on the buttons within a detail panel
            AppScreenID = 2397

            ' Kept so the TabStrip can receive it at the end of the constructor; that call is its
            ' only use in the shown code.
            _cfg = configuration

            ' Screen Header Panel
            HeaderPanelTitleLabel =
                New Label() With {
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                    .ForeColor = Color.White,
                    .Caption = "Exception Group Prices"
                }
            ' Created with no caption, unlike the title label, so its text is left for other code
            ' to fill in.
            HeaderPanelSubTitleLabel = New Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' VB string concatenation treats a Nothing string as empty, so a user with display
            ' name "Sam" and role "Admin" reads "Sam - Admin". AutoSize is off, so the label keeps
            ' the width it is given, and the TopRight alignment places the text against that
            ' width's right edge.
            HeaderPanelUserInfoLabel =
                New Label() With {.Caption = (WFSV.CurrentUser.DisplayName + " - ") & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' Filter Panel
            FilterPanelExpandedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                    .ForeColor = Color.White
                }
            ' Same caption and font as the expanded label, but drawn vertically so it can fit the
            ' narrow strip shown when the panel is collapsed.
            FilterPanelCollapsedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                    .ForeColor = Color.White,
                    .TextOrientation = Orientation.Vertical
                }
            ' The collapse and expand buttons form a pair with opposite arrow captions, matching
            ' the expanded and collapsed labels above.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' The ampersand marks the next letter as the access key. Filter, Clear, Cancel, Save
            ' and Export therefore use F, L, C, S and X, so a new caption should avoid those
            ' letters.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption and a smaller bold font, so it takes no visible space
            ' until other code writes a message into it.
            Filter_ValidationLabel =
                New Label() With {
                    .Caption = "",
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True),
                    .ForeColor = Color.FromArgb(255, 247, 91)
                }
            ' The filter captions and the validation label carry the same design permission as
            ' most filter inputs. The product selector below is the exception.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' Grid Tab
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Exception Group Prices"}
            ' The same "Product Prices" security group is set on this tab, the Save and Export
            ' buttons, the editable and read-out columns and the Grid itself; the Cancel button is
            ' the only grid-tab button left without it.
            GridTab.ControlPermissions.SecurityGroup = "Product Prices"

            ' Grid Tab Control
            GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save is marked as a data action, while Export is explicitly set not to be one and
            ' Cancel keeps the default. Cancel and Save are both taken out of the default tab
            ' order.
            GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            GridSaveButton.ControlPermissions.SecurityGroup = "Product Prices"
            ExportReportButton = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29}
            ' Sets the property after construction, which has the same effect as putting it in the
            ' With block.
            ExportReportButton.IsDataAction = False
            ExportReportButton.ControlPermissions.SecurityGroup = "Product Prices"

            ' Grid Tab Filter Controls
            DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            ' Every filter input has IsFilter set, a Name equal to its property name and a height
            ' of 23. Each is paired with a white caption label that carries the same design
            ' permission as the input.
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            DBSearchTextFilterTextBox_Label = New Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Product Search:"
                }
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' The exception group and product type filters are combo boxes; their items are not
            ' set here, so another part of the screen must supply them.
            ClientPriceGroupIDFilterComboBox = New ComboBox() With {.Name = "ClientPriceGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            ClientPriceGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ClientPriceGroupIDFilterComboBox_Label = New Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Exception Group:"
                }
            ClientPriceGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ProductTypeIDFilterComboBox = New ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ProductTypeIDFilterComboBox_Label = New Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Product Type:"
                }
            ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' A plain text box rather than a combo, paired with the ">>" button below. The key of
            ' the chosen product is kept in the separate ProductID property, which this
            ' constructor never sets, so it starts as Nothing.
            ProductIDFilterSelector = New NonMaskedTextBox() With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
            ' Uses PermissionType.Add, where the neighbouring filters use Edit. The product filter
            ' and its label therefore fall under a different permission level than the rest of the
            ' panel.
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Add
            ProductIDFilterSelector_Label = New Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Product:"
                }
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Add
            ' Unlike the other buttons, this one has no height set, so it keeps the control's
            ' default size.
            ProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}
            ' The "p2" format multiplies by 100 and shows two decimals, so a stored 0.35 displays
            ' as 35.00 %. This matches the grid's Strength (%) column, which uses the same format.
            ' The bounds are plus and minus 100,000,000,000.
            MinProductStrengthFilterTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "MinProductStrengthFilterTextBox", .IsFilter = True, .FormatString = "p2", .MinValue = -100000000000D, .MaxValue = 100000000000D, .Height = 23}
            MinProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            MinProductStrengthFilterTextBox_Label = New Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Min Strength (%):"
                }
            MinProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' Mirrors the minimum filter exactly except for its name and caption; together they
            ' bound a strength range, but no check here keeps the minimum below the maximum.
            MaxProductStrengthFilterTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "MaxProductStrengthFilterTextBox", .IsFilter = True, .FormatString = "p2", .MinValue = -100000000000D, .MaxValue = 100000000000D, .Height = 23}
            MaxProductStrengthFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            MaxProductStrengthFilterTextBox_Label = New Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Max Strength (%):"
                }
            MaxProductStrengthFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' 
            ' Grid
            '

            ' Intentionally Hidden Columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each hidden bookkeeping column shares the same argument list as COLUMN_ISVALID:
            ' hidden type, no caption or width, no pin and Delete permission.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The one bookkeeping column given a width, 21, and pinned to the left, so it differs
            ' from the other hidden columns if the grid ever shows it.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Hidden, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The row key, defined numeric but with no caption or width. It is the same field
            ' passed to the Grid constructor as its key.
            Grid_Columns.ClientPriceGroupPriceID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPPRICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MaxProductStrength = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.MAXPRODUCTSTRENGTH, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MinProductStrength = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.MINPRODUCTSTRENGTH, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Exception Group Column
            Grid_Columns.ClientPriceGroupID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPID, ColumnType.ComboBox, "Exception Group", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME, Nothing, Nothing, Nothing, Nothing)
            ' Hidden, but filtrable column (for the grid)
            Grid_Columns.ClientPriceGroupName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPNAME, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Product Type Column
            Grid_Columns.ProductTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.PRODUCTTYPEID, ColumnType.ComboBox, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME, Nothing, Nothing, Nothing, Nothing)
            ' Hidden, but filtrable column (for the grid)
            Grid_Columns.ProductTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.PRODUCTTYPENAME, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Product Column
            Grid_Columns.ProductID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.PRODUCTID, ColumnType.ComboBox, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, True, True, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTFULLNAME, Nothing, Nothing, Nothing, Nothing)
            ' Hidden, but filtrable column (for the grid)
            Grid_Columns.ProductName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.PRODUCTNAME, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Delete, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Numeric Columns
            Grid_Columns.ItemPrice = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.ITEMPRICE, ColumnType.Numeric, "Quoted" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 1000000000000L, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Read-out columns from here through Strength use Add permission and a false tenth
            ' argument. The editable Quoted Price above has Edit, true, and the bounds 0 and
            ' 1,000,000,000,000 where these pass Nothing.
            Grid_Columns.ItemCostPrice = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.ITEMCOSTPRICE, ColumnType.Numeric, "Avg Cost" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.Add, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' With "p1", a margin stored as 0.125 displays as 12.5 %.
            Grid_Columns.Margin = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.MARGIN, ColumnType.Numeric, "Margin", 90, PinnedColumnPosition.None, PermissionType.Add, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' Under the custom format of # signs a value of 0 renders as an empty string, whereas
            ' "d0" renders it as "0". Which string applies in which case is decided by GridColumn.
            ' At width 60 it is narrower than the other numeric columns.
            Grid_Columns.DaysSinceLastSale = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.DAYSSINCELASTSALE, ColumnType.Numeric, "Days Since" & vbCrLf & "Last Sale", 60, PinnedColumnPosition.None, PermissionType.Add, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            ' Read-only counterpart of the min and max strength filters, using the same "p2"
            ' percentage format.
            Grid_Columns.ProductStrength = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.PRODUCTSTRENGTH, ColumnType.Numeric, "Strength" & vbCrLf & "(%)", 90, PinnedColumnPosition.None, PermissionType.Add, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)

            ' Button Columns
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Buttons, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Definitions for each column are in the Grid_Columns structure
            Grid = New Grid("Grid", GetType(Grid_Columns),
                            QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPPRICEID, PermissionType.Edit, False, False, False, False, False, False, "Product Prices", True, Nothing, Nothing, Nothing, False, False)

            ' Screen Content Layout
            Tabs =
                New TabStrip(New Tab() {GridTab}.ToList(),
                             "Grid")

            ' Must run after Tabs is assigned, since it is called on that instance; it is the last
            ' step, so every control it might reach already exists.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
#End Region

#Region "Fields"
        ''' <summary>
        ''' ReadOnly and assigned only in the constructor, so the same configuration is used for the
        ''' lifetime of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"
#Region "Header Panel"
        ''' <summary>
        ''' Only these three header labels implement IFields members. Code holding an IFields
        ''' reference sees just them, and every other property needs the concrete Fields type.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Filter Panel"
        ''' <summary>
        ''' Auto-implemented properties with public setters, so other code can replace any control
        ''' after construction; settings made in the constructor apply only to the original objects.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable, though the constructor always assigns a value.
        ''' </summary>
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Holds one tab, GridTab, and is built with the string "Grid", which matches GridTab's
        ''' Name; keep the two in step when renaming.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        ' Grid Tab Controls
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button
        ''' <summary>
        ''' Shares the "Product Prices" security group with Save, while Cancel has none.
        ''' </summary>
        Public Property ExportReportButton As Button
        ' Grid Tab Filter Controls
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label
        Public Property ClientPriceGroupIDFilterComboBox As ComboBox
        Public Property ClientPriceGroupIDFilterComboBox_Label As Label
        Public Property ProductTypeIDFilterComboBox As ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Its Name matches the property name, as with the other filter inputs. Its companion
        ''' button and label follow ProductID in declaration order, but are created in the
        ''' constructor alongside it.
        ''' </summary>
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' A value holder rather than a control; no shown code reads or writes it.
        ''' </summary>
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As Button
        Public Property ProductIDFilterSelector_Label As Label

        ''' <summary>
        ''' The Min and Max filter boxes are both decimal-typed. Values are compared against the
        ''' decimal bounds given in the constructor, not integers.
        ''' </summary>
        Public Property MinProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property MinProductStrengthFilterTextBox_Label As Label

        Public Property MaxProductStrengthFilterTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property MaxProductStrengthFilterTextBox_Label As Label

#End Region

#Region "Grid"

        ' Grid Tab Control
        Public Property Grid As Grid

        ''' <summary>
        ''' Friend, so visible only inside this assembly. All members are Shared properties, so the
        ''' structure serves as a named set of column definitions rather than a value that is
        ''' instantiated. The Grid receives only GetType(Grid_Columns), which is why every property
        ''' must be filled before the Grid is created.
        ''' </summary>
        Friend Structure Grid_Columns
            ' Theses are columns that in the Layout are not being utilized yet. They are just hidden, or deprecating, so keep them named as they are.
            Public Shared Property COLUMN_ISVALID As GridColumn
            ''' <summary>
            ''' Shared means one value per application domain: each new Fields instance overwrites
            ''' these definitions for every screen built from this class.
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The ID columns keep the names of the ClientPriceGroupPrice silo fields they are
            ''' bound to, which keeps the grid's key field and this property easy to match.
            ''' </summary>
            Public Shared Property ClientPriceGroupPriceID As GridColumn
            Public Shared Property MaxProductStrength As GridColumn
            Public Shared Property MinProductStrength As GridColumn
            ''' <summary>
            ''' Each combo column takes its list key and display text from another silo, such as
            ''' ClientPriceGroup here and the product type and product simple lists below. The
            ''' hidden name column after it holds the name already carried on the
            ''' ClientPriceGroupPrice row.
            ''' </summary>
            Public Shared Property ClientPriceGroupID As GridColumn
            Public Shared Property ClientPriceGroupName As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductName As GridColumn
            ''' <summary>
            ''' The only numeric column that users can edit, under Edit permission, with "c2"
            ''' currency format and bounds of 0 to 1,000,000,000,000.
            ''' </summary>
            Public Shared Property ItemPrice As GridColumn
            Public Shared Property ItemCostPrice As GridColumn
            Public Shared Property Margin As GridColumn
            Public Shared Property DaysSinceLastSale As GridColumn
            Public Shared Property ProductStrength As GridColumn
            ''' <summary>
            ''' Not bound to a data field; its name "GRID_DELETEBUTTON" is a fixed string. It is a
            ''' 22-wide button column captioned "X" and pinned to the right, so it stays visible
            ''' while the other columns scroll.
            ''' </summary>
            Public Shared Property DeleteButton As GridColumn
        End Structure
#End Region
#End Region

    End Class
End Namespace
