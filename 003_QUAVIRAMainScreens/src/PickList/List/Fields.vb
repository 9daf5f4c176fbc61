' Builds every control for the pick list list screen inside one constructor: header labels, a
' collapsible filter panel with its buttons and validation label, five filter inputs each paired
' with a caption label, two action buttons, a one-tab strip and a grid. The constructor sets
' captions, fonts, heights, names and permission settings, and other code reads the resulting
' controls through the public properties. Grid columns live in shared properties of Grid_Columns,
' and the Grid receives that type, so every column must be assigned before the Grid is created.
' Because those column properties are shared, each new instance replaces the columns seen by all
' instances.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Imports CloudStreet.WinForms.Controls.DateTimePickers

Imports QUAVIRA.Common.DAL.Silos

Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace PickList.List
''' <summary>
''' Holds the controls as settable properties. Only the three header labels are tied to IFields
''' through Implements. The rest are reached through this class itself.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Variables"
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The configuration is stored first because the last step, wiring the tab strip's key
    ''' handlers, reads it back from _cfg.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' Only the title gets a fixed caption here. The subtitle is left empty in this class.
        HeaderPanelTitleLabel = New Label() With {.Font = WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Pick Lists"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption is built once at construction, giving "DisplayName - UserRole" from the
        ' current user at that moment. It does not follow later changes to the user. AutoSize is
        ' off so the top-right alignment works within whatever width the label is given.
        HeaderPanelUserInfoLabel = New Label() With {.Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        'FILTER PANEL
        FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
        ' The collapsed-state label shares the expanded label's text and font but is drawn
        ' vertically. This lets it read down a narrow strip when the panel is folded.
        FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' The "<<" and ">>" buttons share the 29 height used by every button in this class, so
        ' they line up with the Filter and Clear buttons.
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' The ampersands follow the WinForms access-key convention, marking F for Filter and L for
        ' Clear. Across all four buttons with ampersands (F, L, A, X) the letters are distinct, so
        ' none shadows another.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

        ' Starts with an empty caption so nothing shows until a validation message is written into
        ' it. The font passes True as a second argument, unlike the other labels.
        Filter_ValidationLabel = New Label() With {.Caption = "", .Font = WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

        'CAPTION LABEL CONTROL PERMISSIONS - Section control permissions are set by the table
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        ' Both filter-panel captions and the validation label get the CaptionLabels design type.
        ' The panel buttons get no permission setting in this class.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels

        ' The tab's Name "Grid" is the same string handed to the TabStrip at the end of the
        ' constructor. Keep the two in step if either is renamed.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Pick Lists"}
        ' Every permissioned item in this class uses the "Stock Control" group, except the grid's
        ' edit-button column, which uses "Pick Lists".
        GridTab.ControlPermissions.SecurityGroup = "Stock Control"

        'GRID TAB TOP ACTIONS
        AddPickListButton = New Button() With {.Caption = "&Add Pick List", .Name = "AddPickList", .Height = 29, .IsDataAction = True}
        ' Add is flagged as a data action and Export is not. Apart from caption and name, that
        ' flag is the only difference between the two buttons.
        AddPickListButton.ControlPermissions.SecurityGroup = "Stock Control"

        ExportReportButton = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"


        'GRID TAB FIELDS - Field control permissions set using table permissions
        PickListRefFilterTextBox = New NonMaskedTextBox() With {.Name = "PickListRefFilterTextBox", .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
        PickListRefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        PickListRefFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Pick List Ref:"}
        PickListRefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels

        ' No items are loaded into either depot combo box here, so they are empty until filled
        ' elsewhere.
        FromLocationIDFilterComboBox = New ComboBox() With {.Name = "FromLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        FromLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        FromLocationIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "From Depot:"}
        FromLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels

        ToLocationIDFilterComboBox = New ComboBox() With {.Name = "ToLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
        ToLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        ToLocationIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "To Depot:"}
        ToLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels

        ' The bounds come from CDate, which parses using the current culture. Day and month are
        ' both 01 in each string, so day-first and month-first cultures both read 1 January 1900
        ' and 1 January 2050. The range therefore does not shift with locale, even though the
        ' display format is fixed at dd/MM/yyyy.
        DateFromFilterDatePicker = New DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        DateFromFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "From Date:"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels

        ' The to-date picker copies the from-date picker's format and bounds exactly. Nothing here
        ' stops the from date being set after the to date.
        DateToFilterDatePicker = New DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        DateToFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "To Date:"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels

        ' The checkbox is given no initial checked state in this class.
        IsUnconfirmedFilterCheckBox = New CheckBox() With {.Name = "IsUnconfirmedFilterCheckBox", .IsFilter = True, .Height = 23}
        IsUnconfirmedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels
        ' The vbCrLf splits the caption over two lines, "Show Unconfirmed Pick Lists" and
        ' "Only?:", so the label stays narrow in the filter panel.
        IsUnconfirmedFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Show Unconfirmed Pick Lists" & vbCrLf & "Only?:"}
        IsUnconfirmedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.CaptionLabels

        'GRID COLUMNS
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Among the hidden columns, only the error button column passes 21 in the fourth position
        ' and is pinned to the left.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The location IDs, PickListID and TrafficLightID are Number columns and IsUnconfirmed is
        ' a CheckBox column, yet all of them stay hidden. Visible columns instead show names and
        ' text, such as FromLocationName beside FromLocationID.
        Grid_Columns.FromLocationID = New GridColumn(PickList_List.Fields.FROMLOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsUnconfirmed = New GridColumn(PickList_List.Fields.ISUNCONFIRMED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PickListID = New GridColumn(PickList_List.Fields.PICKLISTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ToLocationID = New GridColumn(PickList_List.Fields.TOLOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(PickList_List.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption contains vbCrLf, so the header shows "Pick List" above "Ref". The visible
        ' field columns all pass PermissionType.Fields and the "Stock Control" group.
        Grid_Columns.PickListRef = New GridColumn(PickList_List.Fields.PICKLISTREF, ColumnType.Text, "Pick List" & vbCrLf & "Ref", Nothing, PinnedColumnPosition.None, PermissionType.Fields, False, False, False, False, 5, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FromLocationName = New GridColumn(PickList_List.Fields.FROMLOCATIONNAME, ColumnType.Text, "From Depot", Nothing, PinnedColumnPosition.None, PermissionType.Fields, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ToLocationName = New GridColumn(PickList_List.Fields.TOLOCATIONNAME, ColumnType.Text, "To Depot", Nothing, PinnedColumnPosition.None, PermissionType.Fields, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortNotes = New GridColumn(PickList_List.Fields.SHORTNOTES, ColumnType.Text, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.Fields, False, False, False, False, 103, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Both date/time columns are declared as Text, centred, and pass the same "dd MMM yyyy
        ' HH:mm" string twice near the end of the argument list, with 140 in the fourth position.
        Grid_Columns.AddedDateTime = New GridColumn(PickList_List.Fields.ADDEDDATETIME, ColumnType.Text, "Added Date/Time", 140, PinnedColumnPosition.None, PermissionType.Fields, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.ConfirmedDateTime = New GridColumn(PickList_List.Fields.CONFIRMEDDATETIME, ColumnType.Text, "Confirmed Date/Time", 140, PinnedColumnPosition.None, PermissionType.Fields, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.ConfirmedByUserDisplayName = New GridColumn(PickList_List.Fields.CONFIRMEDBYUSERDISPLAYNAME, ColumnType.Text, "Confirmed By", Nothing, PinnedColumnPosition.None, PermissionType.Fields, False, False, False, False, 30, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Notes stays hidden, while the visible Notes header belongs to the ShortNotes column
        ' above.
        Grid_Columns.Notes = New GridColumn(PickList_List.Fields.NOTES, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The column is named "GRID_EDITPICKLISTBUTTON" rather than a PickList_List.Fields
        ' constant. It is the only Button-type column and the only one pinned right. It is also
        ' the only one passing True in the seventh position and the only one using the "Pick
        ' Lists" group.
        Grid_Columns.EditPickListButton = New GridColumn("GRID_EDITPICKLISTBUTTON", ColumnType.Button, "Items>>", 62, PinnedColumnPosition.Right, PermissionType.CaptionLabels, True, False, False, False, Nothing, Nothing, Nothing, "Pick Lists", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This must come after every Grid_Columns assignment, because the Grid receives the
        ' structure's type rather than the column objects. PICKLISTID is the same constant used
        ' for the hidden PickListID column.
        Grid = New Grid("Grid", GetType(Grid_Columns), PickList_List.Fields.PICKLISTID, PermissionType.CaptionLabels, False, False, True, False, False, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

        'TABS
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        ' The strip must exist before this call, and _cfg was assigned at the top of the
        ' constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#End Region

#Region "Functions"

#End Region

#Region "IFields"
    ''' <summary>
    ''' Only this property has an initial value. It is not tied to IFields through Implements.
    ''' </summary>
    Public Property AppScreenID As Integer? = 228

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' These properties are set once in the constructor. They remain writable, so any later
    ''' reassignment replaces the control other code reads.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label


    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property AddPickListButton As Button
    Public Property ExportReportButton As Button


    Public Property PickListRefFilterTextBox As NonMaskedTextBox
    Public Property PickListRefFilterTextBox_Label As Label
    Public Property FromLocationIDFilterComboBox As ComboBox
    Public Property FromLocationIDFilterComboBox_Label As Label
    Public Property ToLocationIDFilterComboBox As ComboBox
    Public Property ToLocationIDFilterComboBox_Label As Label

    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label
    Public Property IsUnconfirmedFilterCheckBox As CheckBox
    Public Property IsUnconfirmedFilterCheckBox_Label As Label

    ''' <summary>
    ''' The Grid's column definitions come from the shared Grid_Columns properties, not from this
    ''' instance.
    ''' </summary>
    Public Property Grid As Grid

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Holds no instance data; every member is a shared property. All Fields instances therefore
    ''' share one set of columns, and each constructor run replaces them.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property FromLocationID As GridColumn
        Public Shared Property IsUnconfirmed As GridColumn
        Public Shared Property PickListID As GridColumn
        Public Shared Property ToLocationID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property PickListRef As GridColumn
        Public Shared Property FromLocationName As GridColumn
        Public Shared Property ToLocationName As GridColumn
        Public Shared Property ShortNotes As GridColumn
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property ConfirmedDateTime As GridColumn
        Public Shared Property ConfirmedByUserDisplayName As GridColumn
        Public Shared Property Notes As GridColumn
        Public Shared Property EditPickListButton As GridColumn
    End Structure
#End Region

#Region "Private Vars"
    ''' <summary>
    ''' Assigned only in the constructor. It is kept for the tab strip's key handler setup.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region
End Class
End Namespace
