' Builds, in its constructor, every control of a client receipt allocation list screen: header
' labels, a collapsible filter panel with client, payment type, depot, date range and two agency
' check boxes, a grid tab with save, cancel and export buttons, and an editable grid. The
' constructor is the only method. It creates the controls, gives each a permission type or
' security group, fills the Shared column properties of the nested Grid_Columns structure, builds
' the Grid from that structure's type, wraps the single tab in a TabStrip, and last hands the
' stored Configuration to the strip's key handlers. Because the column properties are Shared, each
' new Fields replaces the columns that every instance sees.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ClientReceipt_Allocation.List

''' <summary>
''' Exposes each control as a public property so other code can lay out, bind and wire them. Only
''' the three header labels are reachable through IFields; callers that need the filter controls,
''' buttons or Grid must hold this concrete class.
''' </summary>
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Kept only so the end of the constructor can pass it to Tabs.UseCustomKeyHandlers. Being
  ''' ReadOnly, it can be assigned only during construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  ''' <summary>
  ''' Its caption is concatenated once in the constructor, so a later change to the current user's
  ''' name or role does not show here until a new Fields is built.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property FilterPanelClearButton As Buttons.Button
  Public Property FilterPanelFilterButton As Buttons.Button
  Public Property FilterPanelExpandedFilterLabel As Labels.Label
  Public Property FilterPanelCollapsedFilterLabel As Labels.Label
  Public Property FilterPanelCollapseButton As Buttons.Button
  Public Property FilterPanelExpandButton As Buttons.Button
  Public Property Filter_ValidationLabel As Labels.Label
  ''' <summary>
  ''' Nullable, but the single path through the constructor assigns it, so a fresh instance never
  ''' holds Nothing here.
  ''' </summary>
  Public Property AppScreenID As Integer?
  Public Property Tabs As TabStrip

  Public Property GridTab As Tab
  Public Property GridSaveButton As Buttons.Button
  Public Property GridCancelButton As Buttons.Button
  Public Property ExportReportButton As Buttons.Button

  Public Property ClientIDFilterSelector As TextBoxes.NonMaskedTextBox
  ''' <summary>
  ''' Kept apart from ClientIDFilterSelector: the constructor never sets it, so it starts as
  ''' Nothing, and nothing in this class keeps it in step with the text box's content.
  ''' </summary>
  Public Property ClientID As Integer?
  Public Property ClientIDFilterSelector_Button As Buttons.Button
  Public Property ClientIDFilterSelector_Label As Labels.Label
  Public Property PaymentMethodIDFilterComboBox As ComboBoxes.ComboBox
  Public Property PaymentMethodIDFilterComboBox_Label As Labels.Label
  Public Property LocationIDFilterComboBox As ComboBoxes.ComboBox
  Public Property LocationIDFilterComboBox_Label As Labels.Label
  Public Property DateFromFilterDatePicker As DateTimePickers.DatePicker
  Public Property DateFromFilterDatePicker_Label As Labels.Label
  Public Property DateToFilterDatePicker As DateTimePickers.DatePicker
  Public Property DateToFilterDatePicker_Label As Labels.Label
  ''' <summary>
  ''' This and IsNotWWAgencyFilterCheckBox are two independent check boxes rather than one tri-state
  ''' control, so both, either or neither can be ticked; no code here makes them exclusive.
  ''' </summary>
  Public Property IsWWAgencyFilterCheckBox As CheckBoxes.CheckBox
  Public Property IsWWAgencyFilterCheckBox_Label As Labels.Label
  Public Property IsNotWWAgencyFilterCheckBox As CheckBoxes.CheckBox
  Public Property IsNotWWAgencyFilterCheckBox_Label As Labels.Label

  ''' <summary>
  ''' Built only after every Grid_Columns property has been assigned, because it receives the
  ''' structure's type rather than the column objects.
  ''' </summary>
  Public Property Grid As Grids.Grid

  Public Sub New(configuration As Configuration)
    ' The value is fixed for this screen and does not depend on the configuration or the user.
    Me.AppScreenID = 257

    _cfg = configuration

    HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Client Receipt Allocations"}

    HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

    ' VB's & operator treats a Nothing operand as an empty string, so a missing display name or
    ' role still yields a caption, just with an empty part around the separator. AutoSize is off
    ' so the TopRight alignment has a fixed width to align within.
    HeaderPanelUserInfoLabel = New Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                     .AutoSize = False,
                                                     .Font = StyleHelper.GetFont(8.25),
                                                     .ForeColor = Color.White,
                                                     .TextAlignment = ContentAlignment.TopRight}


    FilterPanelExpandedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}

    ' Same text and font as the expanded label but drawn vertically, so the panel keeps a readable
    ' title when it is collapsed to a narrow strip.
    FilterPanelCollapsedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

    ' The collapse and expand buttons form a pair, each labelled with arrows pointing the way the
    ' panel will move. The filter buttons share the same height of 29 so the row stays aligned.
    FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
    FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}
    ' Each ampersand picks a different letter across the screen's captions (F, l, C, S, x), so no
    ' two buttons claim the same access letter.
    FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
    FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}

    ' The three-argument FromArgb overload takes red, green and blue and yields a fully opaque
    ' colour. The small bold font keeps validation text compact inside the filter panel.
    Filter_ValidationLabel = New Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}


    ' These three filter panel labels get Edit as their design permission type, while the client
    ' selector and its label below get ReadOnly.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
    '--------------------------------------------------------------------------------
    ' Tabs
    GridTab = New Tab With {.Name = "Grid", .Caption = "Client Receipt Allocations"}
    ' The tab, the Save and Export buttons, the delete column and the Grid all use the "Clients"
    ' security group. The visible data columns use "Sales" instead, so the two groups can be
    ' granted separately.
    GridTab.ControlPermissions.SecurityGroup = "Clients"

    GridCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29}
    ' Both Cancel and Save are taken out of the default tab order, so keyboard focus moves through
    ' the grid and filters without stopping on them.
    GridCancelButton.DefaultTabStop = False

    ' Save is marked as a data action, and Export sets IsDataAction to False explicitly just
    ' below, so the two buttons are told apart on that flag.
    GridSaveButton = New Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
    GridSaveButton.DefaultTabStop = False
    GridSaveButton.ControlPermissions.SecurityGroup = "Clients"


    ExportReportButton = New Buttons.Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29}
    ExportReportButton.IsDataAction = False
    ExportReportButton.ControlPermissions.SecurityGroup = "Clients"


    ClientIDFilterSelector = New TextBoxes.NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
    ' The client filter text box and its label are ReadOnly; the ">>" button beside it gets no
    ' permission type here. Its height stays at the control default, while the other filter inputs
    ' are set to 23.
    ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ClientIDFilterSelector_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Client:"}
    ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ClientIDFilterSelector_Button = New Buttons.Button With {.Caption = ">>"}

    PaymentMethodIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "PaymentMethodIDFilterComboBox", .IsFilter = True, .Height = 23}
    PaymentMethodIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
    PaymentMethodIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Payment Type:"}
    PaymentMethodIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

    LocationIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
    LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
    LocationIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Depot:"}
    LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

    ' Both date pickers share the same format and range. If MinValue and MaxValue are dates, the
    ' strings convert at run time; day and month are both 01, so the result is the same whether
    ' the culture reads day or month first.
    DateFromFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "DateFromFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050"}
    DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
    DateFromFilterDatePicker_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "From Date:"}
    DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

    DateToFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "DateToFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050"}
    DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
    DateToFilterDatePicker_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "To Date:"}
    DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

    ' Each filter input has IsFilter set and a Name that matches its property name. The paired
    ' label carries the caption text, since the check box itself gets none.
    IsWWAgencyFilterCheckBox = New CheckBoxes.CheckBox With {.Name = "IsWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
    IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
    IsWWAgencyFilterCheckBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "QUAVIRA Agencies?:"}
    IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

    IsNotWWAgencyFilterCheckBox = New CheckBoxes.CheckBox With {.Name = "IsNotWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
    IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
    IsNotWWAgencyFilterCheckBox_Label = New Labels.Label With {.ForeColor = Color.White, .Caption = "Non QUAVIRA Agencies?:"}
    IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
    '*************************************************************************
    ' Grid
    Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                      False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Differs from the other housekeeping columns: it passes 21 in the fourth position and is
    ' pinned left, the only left-pinned column, so it stays in view while the grid scrolls
    ' horizontally.
    Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.TextColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.InvisibleByDefault,
                                                          False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                          ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The data columns take their names from the ClientReceiptReconciliation.Fields constants, so
    ' renaming a constant there renames the column here without any change to this file. These ID
    ' columns are hidden by default.
    Grid_Columns.ClientID = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTID, Grids.ColumnType.NumberColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                 False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ClientReceiptID = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTRECEIPTID, Grids.ColumnType.NumberColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The two agency flags are the only combo box columns. Like the IDs around them they stay
    ' hidden by default, so they match the agency filter check boxes rather than being shown.
    Grid_Columns.IsNotWWAgency = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.ISNOTWWAGENCY, Grids.ColumnType.ComboBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                      False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                      ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.IsWWAgency = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.ISWWAGENCY, Grids.ColumnType.ComboBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.LocationID = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.LOCATIONID, Grids.ColumnType.NumberColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.PaymentMethodID = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.PAYMENTMETHODID, Grids.ColumnType.NumberColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.SalesOrderID = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.SALESORDERID, Grids.ColumnType.NumberColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleByDefault,
                                                     False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' From here on the columns have captions, ReadOnly permission and the "Sales" group. Where
    ' these columns pass a width (the 140 below, for example), ClientName and PaymentMethodName
    ' pass Nothing and instead supply 100 and 25 in a later argument.
    Grid_Columns.ClientName = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTNAME, Grids.ColumnType.TextColumn, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, 100, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' A text column, not a date column, yet it carries the same "dd MMM yyyy HH:mm" format string
    ' in both format arguments, which in .NET renders, for example, a three-letter month name and
    ' a 24-hour time.
    Grid_Columns.ReceiptDateTime = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.RECEIPTDATETIME, Grids.ColumnType.TextColumn, "Receipt Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                        False, False, False, False, Nothing, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                        ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
    Grid_Columns.PaymentMethodName = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.PAYMENTMETHODNAME, Grids.ColumnType.TextColumn, "Payment Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                          False, False, False, False, 25, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                          ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The two format strings differ here. With "#################", .NET writes 12345 as 12345
    ' with no group separators, and zero produces an empty string because every placeholder is
    ' optional. With "d0", zero shows as 0.
    Grid_Columns.SalesOrderNo = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.SALESORDERNO, Grids.ColumnType.NumberColumn, "Sale No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                     False, False, False, False, Nothing, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
    Grid_Columns.InvoiceDate = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.INVOICEDATE, Grids.ColumnType.TextColumn, "Invoice Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                    False, False, False, False, Nothing, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                    ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
    ' "c2" is the .NET currency format with two decimals in the current culture, so 1234.5 renders
    ' as 1,234.50 with the culture's currency symbol in an English culture. The receipt and
    ' allocated amounts below use the same format and width.
    Grid_Columns.NetTotalIncVAT = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.NETTOTALINCVAT, Grids.ColumnType.NumberColumn, "Invoice Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                       False, False, False, False, Nothing, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
    Grid_Columns.ReceiptAmt = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.RECEIPTAMT, Grids.ColumnType.NumberColumn, "Receipt Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                   False, False, False, False, Nothing, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                   ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
    Grid_Columns.AllocatedAmt = New Grids.GridColumn(Common.DAL.Silos.ClientReceiptReconciliation.Fields.ALLOCATEDAMT, Grids.ColumnType.NumberColumn, "Allocated Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,
                                                     False, False, False, False, Nothing, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

    ' The only button column and the only one with Edit permission and True in the eighth
    ' position. It is pinned right, the only right-pinned column. Its name "GRID_DELETEBUTTON"
    ' differs from its property name, unlike the housekeeping columns.
    Grid_Columns.DeleteButton = New Grids.GridColumn("GRID_DELETEBUTTON", Grids.ColumnType.ButtonColumn, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit,
                                                     False, True, False, False, Nothing, Nothing, Nothing, "Clients", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The key field passed here is the same CLIENTRECEIPTID constant used for the hidden
    ' ClientReceiptID column. After this line, the TabStrip is built with "Grid" as its second
    ' argument, the same text given as GridTab.Name. UseCustomKeyHandlers must run after that
    ' assignment, or Tabs would still be Nothing.
    Grid = New Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.Fields.CLIENTRECEIPTID, PermissionType.Edit,
                          False, False, False, False, False, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

    '**********************************************************************************
    ' Tabs collections
    Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")

    '****************************************************************************************************************************************************************
    ' Apply the custom key handlers to the tabs
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub


  ''' <summary>
  ''' A holder type whose members are all Shared, so its values belong to the type, not to an
  ''' instance. Fields passes it to the Grid through GetType, and being Friend keeps it visible only
  ''' inside this assembly.
  ''' </summary>
  Friend Structure Grid_Columns
    ''' <summary>
    ''' These six mirror the first six columns built in the constructor. Each is Nothing until the
    ''' first Fields is constructed, and every later construction overwrites it.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As Grids.GridColumn
    Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
    Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
    Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
    Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

    ''' <summary>
    ''' The data columns, in the same order they are assigned in the constructor; each is backed by
    ''' a ClientReceiptReconciliation.Fields constant.
    ''' </summary>
    Public Shared Property ClientID As Grids.GridColumn
    Public Shared Property ClientReceiptID As Grids.GridColumn
    Public Shared Property IsNotWWAgency As Grids.GridColumn
    Public Shared Property IsWWAgency As Grids.GridColumn
    Public Shared Property LocationID As Grids.GridColumn
    Public Shared Property PaymentMethodID As Grids.GridColumn
    Public Shared Property SalesOrderID As Grids.GridColumn
    Public Shared Property ClientName As Grids.GridColumn
    Public Shared Property ReceiptDateTime As Grids.GridColumn
    Public Shared Property PaymentMethodName As Grids.GridColumn
    Public Shared Property SalesOrderNo As Grids.GridColumn
    Public Shared Property InvoiceDate As Grids.GridColumn
    Public Shared Property NetTotalIncVAT As Grids.GridColumn
    Public Shared Property ReceiptAmt As Grids.GridColumn
    Public Shared Property AllocatedAmt As Grids.GridColumn

    ''' <summary>
    ''' Declared apart from the data columns because it is built from a literal name rather than a
    ''' Fields constant.
    ''' </summary>
    Public Shared Property DeleteButton As Grids.GridColumn
  End Structure

End Class

End Namespace
