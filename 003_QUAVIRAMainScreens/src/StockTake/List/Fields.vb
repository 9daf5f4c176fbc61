' Builds every control of the stocktake list screen in one constructor: the header labels, a
' collapsible filter panel with its buttons and labels, four filter inputs with their captions, an
' add button, one grid tab and the grid's column definitions. The grid columns are held as Shared
' properties of the nested Grid_Columns structure. The constructor fills all of those columns
' before it creates the Grid, which is given the structure's type rather than the column values.
' The Configuration passed in is kept and used only in the last step, to set key handling on the
' tab strip once the tab exists.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace StockTake.List
    ''' <summary>
    ''' Only the three header labels are reached through IFields; every other control is a public
    ''' property outside the interface, so callers must hold a Fields reference to reach them.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once in the constructor and read only by Tabs.UseCustomKeyHandlers at the end of it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable and set to 233 before the constructor body runs, so it holds that value unless
        ''' a caller assigns another or Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 233
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        Public Property AddStockTakeButton As Button

        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label

        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Label

        Public Property IsUnconfirmedFilterCheckBox As CheckBox
        Public Property IsUnconfirmedFilterCheckBox_Label As Label

        ''' <summary>
        ''' Never instantiated here; the constructor reaches it only through its Shared properties
        ''' and GetType. Because the columns are Shared, every Fields instance sees the same column
        ''' objects, and each new Fields replaces them all.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The six COLUMN_ columns are named by literal strings rather than by
            ''' StockTake_List.Fields constants, and all of them are created with
            ''' PermissionType.Hidden.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' These column names come from StockTake_List.Fields constants; StocktakeID's constant
            ''' is also the one handed to the Grid.
            ''' </summary>
            Public Shared Property IsUnconfirmed As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property StocktakeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property LocationName As GridColumn

            Public Shared Property StockTakeTypeName As GridColumn
            Public Shared Property AddedDateTime As GridColumn
            Public Shared Property AddedByUserDisplayName As GridColumn
            Public Shared Property TotalCostPrice As GridColumn
            Public Shared Property CostPriceDifference As GridColumn

            Public Shared Property ConfirmedDateTime As GridColumn
            Public Shared Property ConfirmedByUserDisplayName As GridColumn

            ''' <summary>
            ''' Created as the only Button-type column and the only ReadWrite column in the
            ''' structure.
            ''' </summary>
            Public Shared Property EditStockTakeButton As GridColumn
        End Structure
        Public Property Grid As Grid

        ''' <summary>
        ''' Builds the controls in a fixed order: header, filter panel, tab, add button, filter
        ''' inputs, columns, grid, then tabs. Only the last three steps depend on one another.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(14),
                    .ForeColor = Color.White,
                    .Caption = "Stocktakes"
                }
            ' Created without a caption, unlike the title label above it.
            HeaderPanelSubTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(12),
                    .ForeColor = Color.Yellow
                }
            ' The caption is concatenated from WFSV.CurrentUser once, at construction, so it does
            ' not follow any later change to that user. With AutoSize off, the label keeps the
            ' size it is given and its text sits at the top right.
            HeaderPanelUserInfoLabel = New Label() With {
                    .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                    .AutoSize = False,
                    .Font = StyleHelper.GetFont(8.25),
                    .ForeColor = Color.White,
                    .TextAlignment = ContentAlignment.TopRight
                }
            ' Two labels carry the same "Filters" caption: this horizontal one for the expanded
            ' panel and the vertical one below for the collapsed panel.
            FilterPanelExpandedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14),
                    .ForeColor = Color.White
                }
            FilterPanelCollapsedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14),
                    .ForeColor = Color.White,
                    .TextOrientation = System.Windows.Forms.Orientation.Vertical
                }
            ' The collapse and expand buttons share height 29 with the Filter, Clear and Add
            ' Stocktake buttons.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' The ampersand marks the access-key letter in the caption, F for Filter and L for
            ' Clear.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

            ' Starts with an empty caption. Color.FromArgb with three arguments is red, green and
            ' blue at full alpha, which gives a pale yellow.
            Filter_ValidationLabel = New Label() With {
                    .Caption = "",
                    .Font = StyleHelper.GetFont(8, True),
                    .ForeColor = Color.FromArgb(255, 247, 91)
                }
            ' The three filter-panel labels are given a ReadWrite design permission, the same as
            ' each filter input and its caption label below.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ' The name "Grid" must match the string passed to the TabStrip at the end, which names
            ' the tab to use from the list.
            GridTab = New Tab() With {
                    .Name = "Grid",
                    .Caption = "Stocktakes"
                }
            ' "Stock Control" is the same group string used for the add button, the visible grid
            ' columns and the Grid itself.
            GridTab.ControlPermissions.SecurityGroup = "Stock Control"

            ' IsDataAction is set on this button and on no other control built here.
            AddStockTakeButton = New Button() With {.Caption = "&Add Stocktake", .Name = "AddStockTake", .Height = 29, .IsDataAction = True}
            AddStockTakeButton.ControlPermissions.SecurityGroup = "Stock Control"
            'NOTE: Filters

            LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' The location combo follows the same pattern as the other three filter inputs: a
            ' Name, IsFilter True and height 23. Both the input and its caption label get
            ' ReadWrite design permission.
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            LocationIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Location:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ' CDate parses the bounds with the current culture. The 01/01 day and month read the
            ' same whether day or month comes first, so the range stays 1900 to 2050 under any
            ' such culture.
            DateFromFilterDatePicker = New DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            DateFromFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "From Date:"}
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ' Uses the same format and bounds as the From picker. Nothing here requires the To
            ' date to come after the From date.
            DateToFilterDatePicker = New DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            DateToFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "To Date:"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ' The checkbox is the fourth filter input and follows the same Name, IsFilter and
            ' height pattern.
            IsUnconfirmedFilterCheckBox = New CheckBox() With {.Name = "IsUnconfirmedFilterCheckBox", .IsFilter = True, .Height = 23}
            IsUnconfirmedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            IsUnconfirmedFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Show Unconfirmed Only?:"}
            IsUnconfirmedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ' Bookkeeping columns, all Text and Hidden, with matching arguments except for
            ' COLUMN_ERRORBUTTON.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from the other five bookkeeping columns only by passing 21 in the fourth
            ' argument and by being pinned on the left.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Hidden key and flag columns: IsUnconfirmed is a CheckBox column and the three ID
            ' columns are Numeric.
            Grid_Columns.IsUnconfirmed = New GridColumn(StockTake_List.Fields.ISUNCONFIRMED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(StockTake_List.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StocktakeID = New GridColumn(StockTake_List.Fields.STOCKTAKEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(StockTake_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The first visible column. Like every visible data column, it is ReadOnly and carries
            ' a header caption and "Stock Control". It passes 50 in the eleventh argument, where
            ' the columns that set a fourth argument pass Nothing.
            Grid_Columns.LocationName = New GridColumn(StockTake_List.Fields.LOCATIONNAME, ColumnType.Text, "Depot", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The type, Added By and Confirmed By columns follow LocationName's pattern, with 25,
            ' 30 and 30 in the eleventh argument.
            Grid_Columns.StockTakeTypeName = New GridColumn(StockTake_List.Fields.STOCKTAKETYPENAME, ColumnType.Text, "Stocktake Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two date columns pass 140 in the fourth argument, are centred, and give the same
            ' "dd MMM yyyy HH:mm" pattern twice: day, abbreviated month name, four-digit year and
            ' 24-hour time.
            Grid_Columns.AddedDateTime = New GridColumn(StockTake_List.Fields.ADDEDDATETIME, ColumnType.Text, "Stocktake Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.AddedByUserDisplayName = New GridColumn(StockTake_List.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Text, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two money columns are Numeric, right aligned, split their headers over two lines
            ' with vbCrLf, and format with "c2". For example, 1234.5 shows as 1,234.50 with the
            ' current culture's currency symbol.
            Grid_Columns.TotalCostPrice = New GridColumn(StockTake_List.Fields.TOTALCOSTPRICE, ColumnType.Numeric, "Total" & vbCrLf & "Stock Value", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.CostPriceDifference = New GridColumn(StockTake_List.Fields.COSTPRICEDIFFERENCE, ColumnType.Numeric, "Value" & vbCrLf & "Difference", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.ConfirmedDateTime = New GridColumn(StockTake_List.Fields.CONFIRMEDDATETIME, ColumnType.Text, "Confirmed Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.ConfirmedByUserDisplayName = New GridColumn(StockTake_List.Fields.CONFIRMEDBYUSERDISPLAYNAME, ColumnType.Text, "Confirmed By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Its name is a literal string rather than a StockTake_List.Fields constant. It is
            ' pinned on the right, and it is the only column passing True in the seventh argument.
            Grid_Columns.EditStockTakeButton = New GridColumn("GRID_EDITSTOCKTAKEBUTTON", ColumnType.Button, "Stocktake Items >>", 134, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Created after every Grid_Columns property is set. It receives the structure's type,
            ' STOCKTAKEID as the key field and "Stock Control", in the same argument slot that
            ' holds that group string for the visible columns.
            Grid = New Grid("Grid", GetType(Fields.Grid_Columns), StockTake_List.Fields.STOCKTAKEID, PermissionType.ReadWrite, False, False, True, False, False, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

            ' A single-tab strip; the second argument "Grid" matches GridTab.Name.
            Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' Done last, after the strip holds its tab, and the only use of the stored
            ' configuration.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
    End Class
End Namespace
