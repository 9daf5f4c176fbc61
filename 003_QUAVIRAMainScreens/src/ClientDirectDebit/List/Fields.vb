' Builds every control of a client direct-debit list screen inside one constructor: header labels,
' a collapsible filter panel with its buttons and validation label, the filter inputs, an export
' button, one grid tab and a grid. The grid's columns live as shared properties of the nested
' Grid_Columns structure, and the constructor fills them before it creates the Grid, which
' receives only that structure's type. Most filter controls get the CheckDefaults design
' permission, while the tab, the export button and the visible columns are tied to the "Sales"
' security group. The stored configuration is used once, at the very end, to give the tab strip
' its key handlers.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientDirectDebit.List
''' <summary>
''' Holds the controls as settable properties, so the screen that uses this object can read or
''' replace any of them after construction; nothing here places them on a form.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers in its last step; no
    ''' other member reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only these three header labels implement IFields; every other property is reachable only
    ''' through the concrete Fields type.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The filter panel controls are created in the constructor, but none of them is given a
    ''' security group here.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button

    ''' <summary>
    ''' Starts with an empty caption, so the panel shows no message until other code writes to it.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Nullable and settable; the initializer gives it 3947 before the constructor body runs, and a
    ''' caller can overwrite it or set it to Nothing afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 3947
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property ExportReportButton As Button
    Public Property DirectDebitScheduleTypeIDFilterComboBox As ComboBox
    Public Property DirectDebitScheduleTypeIDFilterComboBox_Label As Label
    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label
    Public Property IsWWAgencyFilterCheckBox As CheckBox
    Public Property IsWWAgencyFilterCheckBox_Label As Label
    Public Property IsNotWWAgencyFilterCheckBox As CheckBox
    Public Property IsNotWWAgencyFilterCheckBox_Label As Label
    Public Property IsNotCreditFilterCheckBox As CheckBox
    Public Property IsNotCreditFilterCheckBox_Label As Label
    Public Property IsNotZeroFilterCheckBox As CheckBox
    Public Property IsNotZeroFilterCheckBox_Label As Label

    ''' <summary>
    ''' Assigned near the end of the constructor, after every Grid_Columns entry exists.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Order matters at three points: the columns are built before the Grid, GridTab is built
    ''' before the TabStrip that wraps it, and Tabs is assigned before UseCustomKeyHandlers is
    ''' called on it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        Me._cfg = configuration

        ' Only the title gets a fixed caption; the subtitle below has font and colour but no text.
        Me.HeaderPanelTitleLabel =
            New Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Drawing.Color.White,
                .Caption = "Client Direct Debits"
            }

        Me.HeaderPanelSubTitleLabel =
            New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Drawing.Color.Yellow
            }

        ' The caption is joined into one string at construction, so it reflects the current user
        ' at that moment and does not follow later changes. Settings.WFSV.CurrentUser must already
        ' be set, or this line throws before any later control is built.
        Me.HeaderPanelUserInfoLabel =
            New Label() With {
                .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25),
                .ForeColor = Drawing.Color.White,
                .TextAlignment = Drawing.ContentAlignment.TopRight
            }

        ' The expanded and collapsed labels share the caption "Filters"; the collapsed one below
        ' differs only in its vertical text, for the narrow strip left when the panel is folded.
        Me.FilterPanelExpandedFilterLabel =
            New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Drawing.Color.White
            }

        Me.FilterPanelCollapsedFilterLabel =
            New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Drawing.Color.White,
                .TextOrientation = Orientation.Vertical
            }

        ' Collapse and expand buttons are a pair with opposite arrows; all the panel and export
        ' buttons share a height of 29.
        Me.FilterPanelCollapseButton =
            New Button() With {
                .Caption = "<<",
                .Height = 29
            }

        Me.FilterPanelExpandButton =
            New Button() With {
                .Caption = ">>",
                .Height = 29
            }

        Me.FilterPanelFilterButton =
            New Button() With {
                .Caption = "&Filter",
                .Height = 29
            }

        Me.FilterPanelClearButton =
            New Button() With {
                 .Caption = "C&lear",
                 .Height = 29
             }

        ' Bold at size 8 with a custom colour. The empty caption means the label has nothing to
        ' show until a validation message is set.
        Me.Filter_ValidationLabel =
            New Label() With {
                 .Caption = "",
                 .Font = StyleHelper.GetFont(8, True),
                 .ForeColor = Drawing.Color.FromArgb(255, 247, 91)
             }

        ' Only these three panel labels get a design permission type; the collapse, expand, filter
        ' and clear buttons and the header labels are left at whatever the library uses by
        ' default.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults


        ' The Name "Grid" is the same string passed as the second TabStrip argument below, so
        ' renaming one means renaming the other.
        Me.GridTab =
            New Tab() With {
                .Name = "Grid",
                .Caption = "Client Direct Debits"
            }

        Me.GridTab.ControlPermissions.SecurityGroup = "Sales"

        Me.ExportReportButton =
            New Button() With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29
            }

        ' IsDataAction is switched off for the export button.
        Me.ExportReportButton.IsDataAction = False

        ' The export button and the grid tab both belong to the "Sales" group, the same group
        ' passed to the grid and to each visible column.
        Me.ExportReportButton.ControlPermissions.SecurityGroup = "Sales"

        ' The only required filter that is not a date; the asterisk in its label caption shows
        ' this to the user.
        Me.DirectDebitScheduleTypeIDFilterComboBox =
            New ComboBox() With {
                .Name = "DirectDebitScheduleTypeIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }

        Me.DirectDebitScheduleTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.DirectDebitScheduleTypeIDFilterComboBox_Label =
            New Label() With {
                .ForeColor = Drawing.Color.White,
                .Caption = "Direct Debit Type: *"
            }

        Me.DirectDebitScheduleTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        ' The bounds are strings in the same day-first shape as FormatString. Both use day 01 and
        ' month 01, so "01/01/2050" reads the same whichever order a culture puts day and month
        ' in.
        Me.DateFromFilterDatePicker =
            New DatePicker() With {
                .Name = "DateFromFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .IsRequired = True,
                .MinValue = "01/01/1900",
                .MaxValue = "01/01/2050",
                .IsFilter = True,
                .Height = 23
            }

        Me.DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.DateFromFilterDatePicker_Label =
            New Label() With {
                .ForeColor = Drawing.Color.White,
                .Caption = "Date From: *"
            }

        Me.DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        ' Configured the same way as DateFrom. Nothing in this class checks that DateTo falls on
        ' or after DateFrom.
        Me.DateToFilterDatePicker =
            New DatePicker() With {
                .Name = "DateToFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .IsRequired = True,
                .MinValue = "01/01/1900",
                .MaxValue = "01/01/2050",
                .IsFilter = True,
                .Height = 23
            }

        Me.DateToFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.DateToFilterDatePicker_Label =
            New Label() With {
                .ForeColor = Drawing.Color.White,
                .Caption = "Date To: *"
            }

        Me.DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        ' The four check-box filters are not marked IsRequired, and their label captions carry no
        ' asterisk, unlike the combo box and the two dates.
        Me.IsWWAgencyFilterCheckBox =
            New CheckBox() With {
                .Name = "IsWWAgencyFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

        Me.IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.IsWWAgencyFilterCheckBox_Label =
            New Label() With {
                .ForeColor = Drawing.Color.White,
                .Caption = "QUAVIRA Agencies?:"
            }

        Me.IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        ' The agency and non-agency boxes are independent controls, and nothing here stops both
        ' from being ticked at once.
        Me.IsNotWWAgencyFilterCheckBox =
            New CheckBox() With {
                .Name = "IsNotWWAgencyFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

        Me.IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.IsNotWWAgencyFilterCheckBox_Label =
            New Label() With {
                .ForeColor = Drawing.Color.White,
                .Caption = "Non QUAVIRA Agencies?:"
            }

        Me.IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        ' Each of the four filter check boxes has a grid column of matching name further down,
        ' which is hidden in the grid.
        Me.IsNotCreditFilterCheckBox =
            New CheckBox() With {
                .Name = "IsNotCreditFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

        Me.IsNotCreditFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.IsNotCreditFilterCheckBox_Label =
            New Label() With {
                .ForeColor = Drawing.Color.White,
                .Caption = "Exclude Credit Totals?:"
            }

        Me.IsNotCreditFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.IsNotZeroFilterCheckBox =
            New CheckBox() With {
                .Name = "IsNotZeroFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }

        Me.IsNotZeroFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        Me.IsNotZeroFilterCheckBox_Label =
            New Label() With {
                .ForeColor = Drawing.Color.White,
                .Caption = "Exclude Zero Totals?:"
            }

        Me.IsNotZeroFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.CheckDefaults

        ' The six COLUMN_ entries take their keys from string literals, not from
        ' Client_DirectDebitList.Fields. They are text columns with no caption and the Hidden
        ' permission, so they are never shown.
        Grid_Columns.COLUMN_ISVALID =
            New GridColumn(
                "COLUMN_ISVALID",
                ColumnType.TextBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.COLUMN_HASCHANGED =
            New GridColumn(
                "COLUMN_HASCHANGED",
                ColumnType.TextBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.COLUMN_ISDELETED =
            New GridColumn(
                "COLUMN_ISDELETED",
                ColumnType.TextBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.COLUMN_ERRORFLAG =
            New GridColumn(
                "COLUMN_ERRORFLAG",
                ColumnType.TextBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' Differs from the other housekeeping columns only in its 21 in the fourth argument and
        ' its left pin. It is still Hidden.
        Grid_Columns.COLUMN_ERRORBUTTON =
            New GridColumn(
                "COLUMN_ERRORBUTTON",
                ColumnType.TextBox,
                Nothing,
                21,
                Telerik.WinControls.UI.PinnedColumnPosition.Left,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.COLUMN_ERRORTEXT =
            New GridColumn(
                "COLUMN_ERRORTEXT",
                ColumnType.TextBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' From here on, column keys come from Client_DirectDebitList.Fields constants, so a rename
        ' there changes which data field each column binds to.
        Grid_Columns.ClientID =
            New GridColumn(
                Client_DirectDebitList.Fields.CLIENTID,
                ColumnType.Numeric,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' The key and flag columns up to TrafficLightID are all Hidden. They carry values for the
        ' rows without showing them.
        Grid_Columns.DirectDebitScheduleTypeID =
            New GridColumn(
                Client_DirectDebitList.Fields.DIRECTDEBITSCHEDULETYPEID,
                ColumnType.Numeric,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' The four flag columns are CheckBox type, unlike the Numeric ID columns around them.
        Grid_Columns.IsNotCredit =
            New GridColumn(
                Client_DirectDebitList.Fields.ISNOTCREDIT,
                ColumnType.CheckBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.IsNotWWAgency =
            New GridColumn(
                Client_DirectDebitList.Fields.ISNOTWWAGENCY,
                ColumnType.CheckBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.IsNotZero =
            New GridColumn(
                Client_DirectDebitList.Fields.ISNOTZERO,
                ColumnType.CheckBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.IsWWAgency =
            New GridColumn(
                Client_DirectDebitList.Fields.ISWWAGENCY,
                ColumnType.CheckBox,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        Grid_Columns.TrafficLightID =
            New GridColumn(
                Client_DirectDebitList.Fields.TRAFFICLIGHTID,
                ColumnType.Numeric,
                Nothing,
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.Hidden,
                False, False, False, False,
                Nothing, Nothing, Nothing, Nothing,
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' The first visible column. It is ReadOnly, has a caption, and sets 100 in the eleventh
        ' argument and "Sales" in the fourteenth.
        Grid_Columns.ClientName =
            New GridColumn(
                Client_DirectDebitList.Fields.CLIENTNAME,
                ColumnType.TextBox,
                "Client",
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.ReadOnly,
                False, False, False, False,
                100, Nothing, Nothing, "Sales",
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' The vbCrLf splits the header caption over two lines, "Direct Debit" above "Type"; the
        ' two columns after it do the same.
        Grid_Columns.DirectDebitScheduleTypeName =
            New GridColumn(
                Client_DirectDebitList.Fields.DIRECTDEBITSCHEDULETYPENAME,
                ColumnType.TextBox,
                "Direct Debit" & vbCrLf & "Type",
                Nothing,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.ReadOnly,
                False, False, False, False,
                25, Nothing, Nothing, "Sales",
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' The only column with a summary. ColumnSummaryType.Sum totals the amounts, and "c2" is
        ' the .NET currency format with two decimals, so 1234.5 appears as £1,234.50 under an
        ' en-GB culture. It is right-aligned, unlike the text columns.
        Grid_Columns.UnallocatedSalesOrderAmt =
            New GridColumn(
                Client_DirectDebitList.Fields.UNALLOCATEDSALESORDERAMT,
                ColumnType.Numeric,
                "Invoice Total" & vbCrLf & "Inc VAT",
                90,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.ReadOnly,
                False, False, False, False,
                Nothing, Nothing, Nothing, "Sales",
                ColumnSummaryType.Sum,
                "c2", False, Nothing,
                Drawing.ContentAlignment.MiddleRight,
                Nothing, Nothing, Nothing, "c2", "c2", Nothing
            )

        ' Centred because it is a check-box column; its 60 in the fourth argument is narrower than
        ' the 90 for the amount column.
        Grid_Columns.HasUnallocatedReceipt =
            New GridColumn(
                Client_DirectDebitList.Fields.HASUNALLOCATEDRECEIPT,
                ColumnType.CheckBox,
                "Unallocated" & vbCrLf & "Receipt?",
                60,
                Telerik.WinControls.UI.PinnedColumnPosition.None,
                Security.PermissionType.ReadOnly,
                False, False, False, False,
                Nothing, Nothing, Nothing, "Sales",
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleCenter,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' The only column using CheckDefaults instead of Hidden or ReadOnly, and the only one
        ' whose first boolean argument is True. It is a Button column captioned ">>" and pinned to
        ' the right, so it stays visible while the other columns scroll.
        Grid_Columns.EditClientReceipt_BalanceButton =
            New GridColumn(
                "GRID_EDITCLIENTRECEIPT_BALANCEBUTTON",
                ColumnType.Button,
                ">>",
                29,
                Telerik.WinControls.UI.PinnedColumnPosition.Right,
                Security.PermissionType.CheckDefaults,
                True, False, False, False,
                Nothing, Nothing, Nothing, "Sales",
                ColumnSummaryType.None,
                Nothing, False, Nothing,
                Drawing.ContentAlignment.MiddleLeft,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing
            )

        ' Must stay after every Grid_Columns assignment. The grid receives only
        ' GetType(Grid_Columns), so it can see nothing but what those shared properties hold at
        ' this moment. Client_DirectDebitList.Fields.ClientID and the CLIENTID used for the
        ' ClientID column are the same member, since Visual Basic identifiers ignore case.
        Me.Grid =
            New Grid(
                "Grid",
                GetType(Grid_Columns),
                Client_DirectDebitList.Fields.ClientID,
                Security.PermissionType.CheckDefaults,
                False,
                False,
                True,
                False,
                False,
                False,
                "Sales",
                False,
                Nothing,
                Nothing,
                Nothing,
                False,
                False
            )

        ' Wraps the single GridTab built above, and the "Grid" string matches that tab's Name.
        Me.Tabs =
            New TabStrip(
                New List(Of Tab) From {Me.GridTab},
                "Grid"
            )

        ' Runs last, because it needs both Tabs and _cfg to be set.
        Me.Tabs.UseCustomKeyHandlers(Me._cfg)
    End Sub

    ''' <summary>
    ''' Holds no instance data, only shared properties. Each new Fields therefore reassigns the same
    ''' column objects, and any earlier instance, or a grid built from it, sees the columns that
    ''' were assigned most recently.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The first six properties match the housekeeping columns the constructor builds as Hidden
        ''' with literal names.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' The properties from ClientID to TrafficLightID match hidden data columns, and the four
        ''' Is flags mirror the four filter check boxes.
        ''' </summary>
        Public Shared Property ClientID As GridColumn

        Public Shared Property DirectDebitScheduleTypeID As GridColumn

        Public Shared Property IsNotCredit As GridColumn

        Public Shared Property IsNotWWAgency As GridColumn

        Public Shared Property IsNotZero As GridColumn

        Public Shared Property IsWWAgency As GridColumn

        Public Shared Property TrafficLightID As GridColumn

        ''' <summary>
        ''' The properties from ClientName to HasUnallocatedReceipt are the visible ReadOnly
        ''' columns.
        ''' </summary>
        Public Shared Property ClientName As GridColumn

        Public Shared Property DirectDebitScheduleTypeName As GridColumn

        Public Shared Property UnallocatedSalesOrderAmt As GridColumn

        Public Shared Property HasUnallocatedReceipt As GridColumn

        ''' <summary>
        ''' The only column the user can act on: a right-pinned button using CheckDefaults
        ''' permission.
        ''' </summary>
        Public Shared Property EditClientReceipt_BalanceButton As GridColumn

    End Structure

End Class
End Namespace
