' Defines the controls of a screen that lists WooCommerce export event log entries: three header
' labels, two action buttons, a single tab and a grid. The constructor builds every control, fills
' the shared column properties of the nested structure, and only then creates the Grid, passing it
' that structure's type along with the event log ID as the key field. The tab, both buttons, the
' grid and its visible columns are each given a security group name. The stored Configuration is
' used only to attach custom key handlers to the tab strip.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace WooCommerceExport.Details

Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Kept from the constructor; in this class it is read only by Tabs.UseCustomKeyHandlers.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' Not part of IFields. It is nullable and starts with a fixed screen number, so a caller can
  ''' replace it or clear it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4093

  Public Property Tabs As TabStrip
  Public Property EventLog_WooCommerceTab As Tab
  Public Property ExportToWebButton As Button
  Public Property SyncPreviewButton As Button
  Public Property EventLog_WooCommerceGrid As Grid


  Public Sub New(configuration As Configuration)
    _cfg = configuration

    HeaderPanelTitleLabel = New Label With {
      .Font = StyleHelper.GetFont(14.0F, False, False),
      .ForeColor = Color.White,
      .Caption = "WooCommerce Export"}

    ' No caption is given here, so the subtitle starts out empty.
    HeaderPanelSubTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(12.0F, False, False),
        .ForeColor = Color.Yellow
    }

    ' The caption is read from WFSV.CurrentUser once, at construction, in the form "DisplayName -
    ' UserRole". A later change of user is not shown unless the caption is set again. AutoSize is
    ' off, so the label keeps its given width and the text sits in the top-right corner.
    HeaderPanelUserInfoLabel = New Label With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = StyleHelper.GetFont(8.25F, False, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight
    }

    EventLog_WooCommerceTab = New Tab With {
      .Name = "EventLog_WooCommerce",
      .Caption = "WooCommerce Export"}

    ' "WooCommerce Sync" is the same group string used for the grid and its visible columns, so
    ' the whole screen is tied to one group.
    EventLog_WooCommerceTab.ControlPermissions.SecurityGroup = "WooCommerce Sync"


    ' Neither button is flagged as a data action. The two buttons get different groups: Admin for
    ' export and System for the preview.
    ExportToWebButton = New Button With {.Caption = "E&xport to Web", .Name = "ExportToWeb", .Height = 29, .IsDataAction = False}
    ExportToWebButton.ControlPermissions.SecurityGroup = "Admin"


    SyncPreviewButton = New Button With {.Caption = "F&ull Sync Preview", .Name = "SyncPreview", .Height = 29, .IsDataAction = False}
    SyncPreviewButton.ControlPermissions.SecurityGroup = "System"

    ' These six status columns have no caption and use the Hidden permission. Only
    ' COLUMN_ERRORBUTTON gets a width, 21, and it is pinned to the left.
    EventLog_WooCommerceGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.FlagIcon, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    EventLog_WooCommerceGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.FlagIcon, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    EventLog_WooCommerceGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.FlagIcon, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    EventLog_WooCommerceGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.FlagIcon, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    EventLog_WooCommerceGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.FlagIcon, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
    EventLog_WooCommerceGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.FlagIcon, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)


    ' EventLogID is a hidden numeric column. The same field name is passed to the Grid below as
    ' its key field.
    EventLog_WooCommerceGrid_Columns.EventLogID = New GridColumn(EventLog_WooCommerce.Fields.EVENTLOGID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    EventLog_WooCommerceGrid_Columns.TrafficLightID = New GridColumn(EventLog_WooCommerce.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
    EventLog_WooCommerceGrid_Columns.JobDisplayName = New GridColumn(EventLog_WooCommerce.Fields.JOBDISPLAYNAME, ColumnType.FlagIcon, "Job", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 200, , , "WooCommerce Sync")
    ' Every date column uses width 140, centered text and the pattern "dd MMM yyyy HH:mm" for both
    ' format arguments, so seconds are never shown.
    EventLog_WooCommerceGrid_Columns.StartLocalDateTime = New GridColumn(EventLog_WooCommerce.Fields.STARTLOCALDATETIME, ColumnType.FlagIcon, "Start Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "WooCommerce Sync", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")
    EventLog_WooCommerceGrid_Columns.EndLocalDateTime = New GridColumn(EventLog_WooCommerce.Fields.ENDLOCALDATETIME, ColumnType.FlagIcon, "End Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "WooCommerce Sync", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")
    ' vbCrLf splits the header over two lines. The .NET pattern groups thousands and keeps at most
    ' one decimal. For example, 1234.56 shows as "1,234.6" with a comma group separator, and 12
    ' shows as "12" with no trailing point.
    EventLog_WooCommerceGrid_Columns.EventSeconds = New GridColumn(EventLog_WooCommerce.Fields.EVENTSECONDS, ColumnType.Number, "Duration" & vbCrLf & "(secs)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "WooCommerce Sync", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.#", "g1")
    EventLog_WooCommerceGrid_Columns.CompositeEventStatusName = New GridColumn(EventLog_WooCommerce.Fields.COMPOSITEEVENTSTATUSNAME, ColumnType.FlagIcon, "Event Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 55, , , "WooCommerce Sync")
    EventLog_WooCommerceGrid_Columns.UserName = New GridColumn(EventLog_WooCommerce.Fields.USERNAME, ColumnType.FlagIcon, "Username", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 100, , , "WooCommerce Sync")
    EventLog_WooCommerceGrid_Columns.ScheduleName = New GridColumn(EventLog_WooCommerce.Fields.SCHEDULENAME, ColumnType.FlagIcon, "Schedule", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "WooCommerce Sync")
    EventLog_WooCommerceGrid_Columns.ScheduleDateTime = New GridColumn(EventLog_WooCommerce.Fields.SCHEDULEDATETIME, ColumnType.FlagIcon, "Schedule Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , , , , "WooCommerce Sync", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")
    EventLog_WooCommerceGrid_Columns.SchedulerName = New GridColumn(EventLog_WooCommerce.Fields.SCHEDULERNAME, ColumnType.FlagIcon, "Scheduler", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, , , , , 50, , , "WooCommerce Sync")


    ' This is the only column with Edit permission: a ">>" button, 29 wide and pinned to the
    ' right. The extra True argument sets an option the other columns leave at its default.
    EventLog_WooCommerceGrid_Columns.EditEventLogButton = New GridColumn("EVENTLOG_WOOCOMMERCEGRID_EDITEVENTLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, , , , , , , "WooCommerce Sync")

    ' This must follow the column assignments above, because the Grid receives the column
    ' structure's type. EVENTLOGID is passed as the key field, and the grid uses the same security
    ' group as its columns.
    EventLog_WooCommerceGrid = New Grid("EventLog_WooCommerceGrid", GetType(EventLog_WooCommerceGrid_Columns),
                                        EventLog_WooCommerce.Fields.EVENTLOGID, PermissionType.Edit, , , True, , , , "WooCommerce Sync")

    ' The strip holds just the one tab. The second argument matches that tab's Name,
    ' "EventLog_WooCommerce".
    Tabs = New TabStrip(New List(Of Tab)({EventLog_WooCommerceTab}), "EventLog_WooCommerce")
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub

  ''' <summary>
  ''' All members are Shared, so every Fields instance uses the same column objects. Each new Fields
  ''' constructor overwrites them, and the most recent construction wins.
  ''' </summary>
  Friend Structure EventLog_WooCommerceGrid_Columns
    Shared Property COLUMN_ISVALID As GridColumn
    Shared Property COLUMN_HASCHANGED As GridColumn
    Shared Property COLUMN_ISDELETED As GridColumn
    Shared Property COLUMN_ERRORFLAG As GridColumn
    Shared Property COLUMN_ERRORBUTTON As GridColumn
    Shared Property COLUMN_ERRORTEXT As GridColumn


    Shared Property EventLogID As GridColumn
    Shared Property TrafficLightID As GridColumn
    Shared Property JobDisplayName As GridColumn
    Shared Property StartLocalDateTime As GridColumn
    Shared Property EndLocalDateTime As GridColumn
    Shared Property EventSeconds As GridColumn
    Shared Property CompositeEventStatusName As GridColumn
    Shared Property UserName As GridColumn
    Shared Property ScheduleName As GridColumn
    Shared Property ScheduleDateTime As GridColumn
    Shared Property SchedulerName As GridColumn


    Shared Property EditEventLogButton As GridColumn


  End Structure

End Class

End Namespace
