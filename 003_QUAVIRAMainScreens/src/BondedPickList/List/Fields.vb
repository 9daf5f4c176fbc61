' Builds and holds the controls of a list screen for bonded stock pick lists: header labels,
' filter panel buttons and labels, one filter input per searchable field, grid column definitions,
' the grid and its tab strip. The constructor creates them in a fixed order, and the last steps
' depend on the earlier ones. The column definitions are stored in the shared properties of
' Grid_Columns before the Grid is created with GetType(Grid_Columns). The TabStrip is built last
' and handed the stored configuration. Each control is exposed as a public property, and the
' header labels are also exposed through IFields.
Imports CloudStreet.WinForms.Base.Bindings.Criteria
Imports CloudStreet.WinForms.Base.Data.Bindings
Imports CloudStreet.WinForms.Base.Interfaces
Imports CloudStreet.WinForms.Base.UI.Bindings
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.LOVs
Imports QUAVIRA.Common.DAL.Silos

Imports Telerik.WinControls.UI

Namespace BondedPickList.List
    ''' <summary>
    ''' Holds only control and column definitions; the constructor assigns every control property
    ''' except ClientID, and no other logic is shown here.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once in the constructor and read only at its end, when the tab strip's key handlers
        ''' are wired up.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Constructor "

        ''' <summary>
        ''' Steps run top to bottom: screen id, header, filter panel chrome, filter inputs, grid
        ''' columns, grid, tabs. Keep the columns before the Grid and the Tabs after GridTab,
        ''' because those later calls take the earlier results as arguments.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Tell the form that it is the form for the 'Bonded Pick List' AppScreen via AppScreenID...
            AppScreenID = 243
            ' Stored here, ahead of the controls, so that the Tabs.UseCustomKeyHandlers call at
            ' the end of this constructor can use it.
            _cfg = configuration

            ' The title has a fixed caption; the subtitle below gets a font and colour but no
            ' caption, so it starts blank.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Bonded Stock Pick Lists"
            }
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }
            ' The caption is built once from WFSV.CurrentUser when this object is constructed, as
            ' display name, a dash and then role; nothing in this class rebuilds it afterwards.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            ' Two labels carry the same "Filters" caption. The collapsed one is drawn vertically,
            ' so the panel has a label for its expanded state and one for its collapsed state.
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }
            ' The collapse and expand buttons use "<<" and ">>" as captions and share the 29
            ' height used by the other panel buttons.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

            ' The ampersand in each caption marks the mnemonic letter, F for Filter and L for
            ' Clear, so the two buttons get different keys.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            ' Starts with an empty caption and a bold 8-point font; this class sets no message
            ' text on it.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' These three labels are marked Unrestricted, while the panel buttons above are left
            ' without a DesignPermissionType.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            ' GridTab is named "Grid", the same string passed to the TabStrip below as its second
            ' argument.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Bonded Stock Pick Lists"}
            GridTab.ControlPermissions.SecurityGroup = "Investment Stock"

            ' The only control in this class flagged IsDataAction; it shares the "Investment
            ' Stock" security group with the tab, the grid columns and the grid.
            AddBondedPickListButton = New Button With {.Caption = "A&dd Pick List", .Name = "AddBondedPickList", .Height = 29, .IsDataAction = True}
            AddBondedPickListButton.ControlPermissions.SecurityGroup = "Investment Stock"

            ' A free-text filter on the pick list reference, with "Super Filter" as placeholder
            ' text; each filter input is flagged IsFilter and paired with a white caption label.
            BondedPickListRefFilterTextBox = New NonMaskedTextBox With {.Name = "BondedPickListRefFilterTextBox", .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
            BondedPickListRefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            BondedPickListRefFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Bonded Pick List Ref:"}
            BondedPickListRefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            ' The type, from-depot and to-depot combo boxes are created empty here; this class
            ' fills none of them with items.
            BondedPickListTypeIDFilterComboBox = New ComboBox With {.Name = "BondedPickListTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            BondedPickListTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            BondedPickListTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Pick List Type:"}
            BondedPickListTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            ' The client filter is a plain text box plus a ">>" button, with the selected id kept
            ' apart in the ClientID property. Its box and label are Unconfigurable, where the
            ' other filters are Unrestricted. The button is given no name or height.
            ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Unconfigurable
            ClientIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Unconfigurable
            ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

            FromLocationIDFilterComboBox = New ComboBox With {.Name = "FromLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            FromLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            FromLocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "From Depot:"}
            FromLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            ToLocationIDFilterComboBox = New ComboBox With {.Name = "ToLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            ToLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            ToLocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "To Depot:"}
            ToLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            ' CDate parses the bounds with the current culture, but "01/01/1900" and "01/01/2050"
            ' read the same whether the culture puts day or month first, so the range stays 1 Jan
            ' 1900 to 1 Jan 2050 in either culture. Both pickers display dd/MM/yyyy.
            DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            DateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "From Date:"}
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            ' Same bounds and format as the from-date picker. Nothing here stops the from date
            ' being later than the to date.
            DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            DateToFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "To Date:"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            ' A single checkbox; the label's caption says that ticking it limits the list to
            ' unconfirmed pick lists.
            IsUnconfirmedFilterCheckBox = New CheckBox With {.Name = "IsUnconfirmedFilterCheckBox", .IsFilter = True, .Height = 23}
            IsUnconfirmedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
            IsUnconfirmedFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Show Unconfirmed Only?:"}
            IsUnconfirmedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted

            'Grid Columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike its five neighbours, this column passes 21 as its fourth argument and is
            ' pinned to the left, though it is still Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Id columns are Hidden Number columns keyed by the BondedPickList_List.Fields
            ' constants, so they carry data the user does not see.
            Grid_Columns.BondedPickListID = New GridColumn(BondedPickList_List.Fields.BONDEDPICKLISTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BondedPickListTypeID = New GridColumn(BondedPickList_List.Fields.BONDEDPICKLISTTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(BondedPickList_List.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FromLocationID = New GridColumn(BondedPickList_List.Fields.FROMLOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The one hidden column of CheckBox type, keyed by the same ISUNCONFIRMED field that
            ' the unconfirmed-only filter refers to.
            Grid_Columns.IsUnconfirmed = New GridColumn(BondedPickList_List.Fields.ISUNCONFIRMED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToLocationID = New GridColumn(BondedPickList_List.Fields.TOLOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(BondedPickList_List.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Visible columns are Unconfigurable, carry the "Investment Stock" group and have a
            ' header text. The vbCrLf splits this header over two lines, "Bonded Pick" above "List
            ' Ref".
            Grid_Columns.BondedPickListRef = New GridColumn(BondedPickList_List.Fields.BONDEDPICKLISTREF, ColumnType.TextBox, "Bonded Pick" & vbCrLf & "List Ref", Nothing, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, 6, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BondedPickListTypeName = New GridColumn(BondedPickList_List.Fields.BONDEDPICKLISTTYPENAME, ColumnType.TextBox, "Pick List Type", Nothing, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(BondedPickList_List.Fields.CLIENTNAME, ColumnType.TextBox, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, 100, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FromLocationName = New GridColumn(BondedPickList_List.Fields.FROMLOCATIONNAME, ColumnType.TextBox, "From Depot", Nothing, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ToLocationName = New GridColumn(BondedPickList_List.Fields.TOLOCATIONNAME, ColumnType.TextBox, "To Depot", Nothing, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, 50, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortNotes = New GridColumn(BondedPickList_List.Fields.SHORTNOTES, ColumnType.TextBox, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, 103, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only centre-aligned column, and the only one with format strings; both format
            ' arguments are "dd MMM yyyy", which differs from the dd/MM/yyyy used by the filter
            ' pickers.
            Grid_Columns.PickDate = New GridColumn(BondedPickList_List.Fields.PICKDATE, ColumnType.TextBox, "Pick Date", 90, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.ConfirmedByUserDisplayName = New GridColumn(BondedPickList_List.Fields.CONFIRMEDBYUSERDISPLAYNAME, ColumnType.TextBox, "Confirmed By", Nothing, PinnedColumnPosition.None, PermissionType.Unconfigurable, False, False, False, False, 30, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A Button column named by a literal string, pinned right and Unrestricted. It is the
            ' only column with True as its seventh argument.
            Grid_Columns.EditBondedPickListButton = New GridColumn("GRID_EDITBONDEDPICKLISTBUTTON", ColumnType.Button, "Items >>", 68, PinnedColumnPosition.Right, PermissionType.Unrestricted, True, False, False, False, Nothing, Nothing, Nothing, "Investment Stock", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Reads the column definitions through GetType(Grid_Columns), which is why every
            ' column above is assigned first. BONDEDPICKLISTID, the hidden id column's field, is
            ' passed as the third argument.
            Grid = New Grid("Grid", GetType(Grid_Columns), BondedPickList_List.Fields.BONDEDPICKLISTID, PermissionType.Unrestricted, False, False, True, False, False, False, "Investment Stock", False, Nothing, Nothing, Nothing, False, False)

            'Grid Tabbed Layout
            Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' Must follow the TabStrip creation on the line above, and uses the configuration
            ' stored at the start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#End Region

#Region " Header Panel Controls "

        ''' <summary>
        ''' Only these three header labels are tied to IFields members; the other properties are
        ''' plain public properties of the class.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region " Filter Panel Controls "

        ''' <summary>
        ''' Public and settable, so any caller can replace these controls after construction.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        Public Property Filter_ValidationLabel As Label

#End Region

        ''' <summary>
        ''' Declared as a nullable Integer but always given 243 by the constructor, so it is not
        ''' Nothing once a Fields object exists.
        ''' </summary>
        Public Property AppScreenID As Integer?

#Region " Tab Controls "

        ''' <summary>
        ''' Holds the single tab, GridTab, and is the object whose custom key handlers are set up
        ''' with the configuration.
        ''' </summary>
        Public Property Tabs As TabStrip

#End Region

#Region " BondedPickList List Tab - Tab Page Controls "

        ''' <summary>
        ''' Carries the "Investment Stock" security group that is also set on the add button, the
        ''' visible columns and the grid.
        ''' </summary>
        Public Property GridTab As Tab

        Public Property AddBondedPickListButton As Button

        ''' <summary>
        ''' Each filter input below has a matching _Label property, and the constructor sets the
        ''' input and the label together.
        ''' </summary>
        Public Property BondedPickListRefFilterTextBox As NonMaskedTextBox
        Public Property BondedPickListRefFilterTextBox_Label As Label

        Public Property BondedPickListTypeIDFilterComboBox As ComboBox
        Public Property BondedPickListTypeIDFilterComboBox_Label As Label

        Public Property ClientIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Not a control. The constructor leaves it unset, so it is Nothing until another caller
        ''' assigns it, whatever the client text box shows.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As Button
        Public Property ClientIDFilterSelector_Label As Label

        Public Property FromLocationIDFilterComboBox As ComboBox
        Public Property FromLocationIDFilterComboBox_Label As Label

        Public Property ToLocationIDFilterComboBox As ComboBox
        Public Property ToLocationIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Both pickers share the 1900 to 2050 range and the dd/MM/yyyy display format set in the
        ''' constructor.
        ''' </summary>
        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Label

        Public Property IsUnconfirmedFilterCheckBox As CheckBox
        Public Property IsUnconfirmedFilterCheckBox_Label As Label

        ''' <summary>
        ''' Created after the columns; its third constructor argument ties it to the
        ''' BONDEDPICKLISTID field.
        ''' </summary>
        Public Property Grid As Grid

#Region " Grid Columns "

        ''' <summary>
        ''' Has only Shared properties, so there is one set of column definitions for the whole
        ''' process. Each new Fields instance overwrites the columns that earlier instances were
        ''' using, and the Grid is given the type, not an instance.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Bookkeeping columns, hidden and of TextBox type, assigned first in the constructor's
            ''' column block.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Hidden id and flag columns, keyed by the BondedPickList_List.Fields constants.
            ''' </summary>
            Public Shared Property BondedPickListID As GridColumn
            Public Shared Property BondedPickListTypeID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property FromLocationID As GridColumn
            Public Shared Property IsUnconfirmed As GridColumn
            Public Shared Property ToLocationID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            ''' <summary>
            ''' Visible columns, each with a caption and the "Investment Stock" security group.
            ''' </summary>
            Public Shared Property BondedPickListRef As GridColumn
            Public Shared Property BondedPickListTypeName As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property FromLocationName As GridColumn
            Public Shared Property ToLocationName As GridColumn
            Public Shared Property ShortNotes As GridColumn
            Public Shared Property PickDate As GridColumn
            Public Shared Property ConfirmedByUserDisplayName As GridColumn

            ''' <summary>
            ''' The right-pinned button column, named by the literal "GRID_EDITBONDEDPICKLISTBUTTON"
            ''' rather than by a field constant.
            ''' </summary>
            Public Shared Property EditBondedPickListButton As GridColumn
        End Structure

#End Region

#End Region

    End Class

End Namespace
