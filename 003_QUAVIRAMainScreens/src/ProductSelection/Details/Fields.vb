' Builds every control for the Product Selection details screen in one constructor: the header
' labels, a single "Main" tab with its button bar, the input fields and their captions, and a grid
' of selection items. Each control is created once and stored in a public property. The grid's
' columns are kept in Shared properties of Grid_Columns, and the grid is handed that type rather
' than the columns themselves. Order matters: the columns are assigned before the Grid is built,
' MainTab exists before the TabStrip wraps it, and the stored Configuration is only used once the
' TabStrip exists.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Silos

Imports CloudStreet.WinForms.Settings

Namespace ProductSelection.Details

    ''' <summary>
    ''' Holds no behaviour beyond construction; once the constructor has run, the properties are the
    ''' screen's control set and can be read, or replaced, by whatever shows the screen.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Header Fields"

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Main Tab Fields"

        ''' <summary>
        ''' Nullable, but the constructor always sets it to 252, so it is Nothing only if something
        ''' assigns Nothing later.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property MainTab As Tab

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        Public Property AddProductSelectionButton As Button
        Public Property DeleteButton As Button

        ''' <summary>
        ''' Starts as Nothing; the constructor sets this explicitly, although Nothing is already the
        ''' default for an Integer?.
        ''' </summary>
        Public Property ProductID As Integer?

        Public Property IsActiveCheckBox_Label As Label
        Public Property IsActiveCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ItemCostPriceTextBox_Label As Label
        ''' <summary>
        ''' Typed to Decimal, so the masked box holds the amount as a Decimal rather than as text.
        ''' </summary>
        Public Property ItemCostPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property LongTastingNoteTextBox_Label As Label
        Public Property LongTastingNoteTextBox As NonMaskedTextBox
        Public Property ProductNameTextBox_Label As Label
        Public Property ProductNameTextBox As NonMaskedTextBox
        Public Property ShortTastingNoteTextBox_Label As Label
        Public Property ShortTastingNoteTextBox As NonMaskedTextBox
        Public Property Grid As Grid


        ''' <summary>
        ''' Every member is Shared, so the column objects belong to the type rather than to a Fields
        ''' instance; each new Fields overwrites them, and all instances end up sharing the latest
        ''' set.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            ''' <summary>
            ''' The only hidden column given a width (21) and pinned to the left; the other hidden
            ''' columns are unpinned and have no width.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ParentProductID As GridColumn

            Public Shared Property ProductID As GridColumn

            Public Shared Property Quantity As GridColumn

            ''' <summary>
            ''' Its column name is the literal "GRID_DELETEBUTTON", not "DeleteButton", so code that
            ''' looks the column up by name must use that string.
            ''' </summary>
            Public Shared Property DeleteButton As GridColumn

        End Structure

#End Region

#Region "Components"

        ''' <summary>
        ''' Kept only to be passed to the TabStrip's custom key handlers at the end of the
        ''' constructor; it is ReadOnly, so it is fixed for the life of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

        ''' <summary>
        ''' Steps run in order: set the IDs, store the configuration, build the header, tab, buttons
        ''' and fields, then the grid columns, the grid itself, and finally the tab strip.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            AppScreenID = 252
            ProductID = Nothing

            _cfg = configuration

#Region "Header Controls"

            HeaderPanelTitleLabel = New Label With {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Product Selection Details"
                }

            ' Unlike the title, it gets no caption here, so it shows nothing until a caption is
            ' assigned.
            HeaderPanelSubTitleLabel = New Label With {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow
                }

            ' The caption is joined once at construction as display name, " - ", then role; for
            ' display name "X" and role "Y" it reads "X - Y". A change of user after this point
            ' does not update it. AutoSize is off so the TopRight alignment has a fixed area to
            ' align within.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25!, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
                }

#End Region

#Region "Main Tab"

            MainTab = New Tab With {
                    .Name = "Main",
                    .Caption = "Product Selection Details"
                }

            ' The tab carries the same "Product Selection" security group as most controls below,
            ' tying the whole tab to that group.
            MainTab.ControlPermissions.SecurityGroup = "Product Selection"

            ' ======================================================================================
            ' MainTab Button bar at the top of the screen       
            ' ======================================================================================

            MainCancelButton = New Button With {
                    .Name = "CancelButton",
                    .Caption = "&Cancel",
                    .Height = 29,
                    .DefaultTabStop = False
                }

            ' The only bar button built without a Name; Cancel, Add and Delete all set one.
            MainSaveButton = New Button With {
                    .Caption = "&Save",
                    .IsDataAction = True,
                    .Height = 29,
                    .DefaultTabStop = False
                }

            ' Of the two bar buttons only Save gets a security group; Cancel is left without one
            ' and is not marked as a data action.
            MainSaveButton.ControlPermissions.SecurityGroup = "Product Selection"

            AddProductSelectionButton = New Button With {
                    .Caption = "&Add Product Selection",
                    .Name = "AddProductSelection",
                    .Height = 29,
                    .IsDataAction = True
                }

            AddProductSelectionButton.ControlPermissions.SecurityGroup = "Product Selection"

            DeleteButton = New Button With {
                    .Caption = "Delete Product Selection",
                    .Name = "Delete",
                    .Height = 29,
                    .IsDataAction = True
                }

            DeleteButton.ControlPermissions.SecurityGroup = "Product Selection"

            'TextBoxes

            IsActiveCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
                .Name = "IsActiveCheckBox",
                .Height = 23
            }
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Product Selection"
            ' AllowAccess here contrasts with ItemCostPriceTextBox, which is the only input set to
            ' ReadOnly.
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
            IsActiveCheckBox_Label = New Label With {
                                          .Caption = "Active?:"
                                         }
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Product Selection"

            ' "c2" is the .NET standard currency format with two decimals, so 12.5 shows as a
            ' currency amount ending in 12.50, with the symbol from the current culture.
            ItemCostPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ItemCostPriceTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            ItemCostPriceTextBox.ControlPermissions.SecurityGroup = "Product Selection"
            ' ReadOnly at design level means the cost price is shown but not edited here; its
            ' label calls it an average cost price.
            ItemCostPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ItemCostPriceTextBox_Label = New Label With {
                                          .Caption = "Avg Cost Price:"
                                         }
            ItemCostPriceTextBox_Label.ControlPermissions.SecurityGroup = "Product Selection"

            ' MaxLength allows 250000 characters, while Height 23 matches the single-line boxes;
            ' the multi-line flag is what allows more than one line of text.
            LongTastingNoteTextBox = New NonMaskedTextBox With {
                .Name = "LongTastingNoteTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True,
                .Height = 23
            }
            LongTastingNoteTextBox.ControlPermissions.SecurityGroup = "Product Selection"
            LongTastingNoteTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
            LongTastingNoteTextBox_Label = New Label With {
                                          .Caption = "Long Tasting Note:"
                                         }
            LongTastingNoteTextBox_Label.ControlPermissions.SecurityGroup = "Product Selection"

            ' The only control marked IsRequired; its label caption ends in " *" to match.
            ' MaxLength caps the name at 100 characters.
            ProductNameTextBox = New NonMaskedTextBox With {
                .Name = "ProductNameTextBox",
                .IsRequired = True,
                .MaxLength = 100,
                .Height = 23
            }
            ProductNameTextBox.ControlPermissions.SecurityGroup = "Product Selection"
            ProductNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
            ProductNameTextBox_Label = New Label With {
                                          .Caption = "Selection Name: *"
                                         }
            ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Product Selection"

            ' Capped at 120 characters, against 250000 for the long note, though both are
            ' multi-line.
            ShortTastingNoteTextBox = New NonMaskedTextBox With {
                .Name = "ShortTastingNoteTextBox",
                .MaxLength = 120,
                .IsMultiLine = True,
                .Height = 23
            }
            ShortTastingNoteTextBox.ControlPermissions.SecurityGroup = "Product Selection"
            ShortTastingNoteTextBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
            ShortTastingNoteTextBox_Label = New Label With {
                                          .Caption = "Short Tasting Note:"
                                         }
            ShortTastingNoteTextBox_Label.ControlPermissions.SecurityGroup = "Product Selection"

#End Region

#Region "Grid"

            ' The six bookkeeping columns are ColumnType.Hidden with PermissionType.Inherit and
            ' are named by literal strings rather than by ProductSelectionItem fields; apart from
            ' the error button's width and left pin, their arguments are identical.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Hidden, Nothing, Nothing,
                                                         Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden, Nothing, Nothing,
                                                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit,
                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Hidden, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Hidden, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Hidden, Nothing, 21,
                                                             Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Inherit,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Hidden, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Bound to the PARENTPRODUCTID field, with no header text and inherited permission.
            Grid_Columns.ParentProductID = New GridColumn(ProductSelectionItem.Fields.PARENTPRODUCTID, ColumnType.Integer, Nothing, Nothing,
                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Inherit,
                                                          False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A list column with header "Product". It pairs Product_SimpleList's PRODUCTID with
            ' PRODUCTFULLNAME, so the stored value is a product ID and a full name is available
            ' alongside it. Like Quantity it sets the fourth flag to True and names the "Product
            ' Selection" group.
            Grid_Columns.ProductID = New GridColumn(ProductSelectionItem.Fields.PRODUCTID, ColumnType.List, "Product", Nothing,
                                                    Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AllowAccess,
                                                    False, False, False, True, Nothing, Nothing, Nothing, "Product Selection",
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                    Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTFULLNAME,
                                                    Nothing, Nothing, Nothing, Nothing)

            ' The pair 0 and 2000000000 bounds the quantity, and the upper value still fits in a
            ' 32-bit Integer, whose maximum is 2147483647. "n0" is the .NET number format with no
            ' decimals, so 1500 shows as 1,500 in an English culture. It is right-aligned and 60
            ' wide.
            Grid_Columns.Quantity = New GridColumn(ProductSelectionItem.Fields.QUANTITY, ColumnType.Integer, "Quantity", 60,
                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AllowAccess,
                                                   False, False, False, True, Nothing, 0, 2000000000, "Product Selection",
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
                                                   Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            ' Header "X", 22 wide and pinned to the right, the mirror of the left-pinned error
            ' button. It is the only column whose second flag is True.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 22,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AllowAccess,
                                                       False, True, False, False, Nothing, Nothing, Nothing, "Product Selection",
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Must come after every Grid_Columns assignment, because the grid gets only the type
            ' and finds the columns through its Shared properties. PRODUCTID is the field passed
            ' alongside them, and the grid carries the same "Product Selection" group as the other
            ' controls.
            Grid = New Grid("Grid", GetType(Grid_Columns), ProductSelectionItem.Fields.PRODUCTID, PermissionType.AllowAccess,
                            False, False, False, False, False, False, "Product Selection", True,
                            Nothing, Nothing, Nothing, False, False)

#End Region

#Region "Tabs"

            ' A strip with MainTab as its only tab; "Main" matches MainTab.Name, so it names the
            ' tab that is selected initially.
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")

            ' Runs last, once the strip exists, and is the only place in this class that uses the
            ' stored configuration.
            Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub
    End Class
End Namespace
