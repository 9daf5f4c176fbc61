Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports Telerik.WinControls.UI

Namespace DirectDebitScheduleType.List
''' <summary>
''' The controls of the dd schedule types list: header and the read-only grid.
''' </summary>
Public Class Fields
  Implements IFields

  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Integer? = Nothing

  Public Property Tabs As TabStrip
  Public Property GridTab As Tab
  Public Property Grid As Grid

  ''' <summary>
  ''' These are Shared properties, so there is one set per type, not per screen. Each new Fields
  ''' overwrites them, and the Grid is given this type rather than an instance.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property DirectDebitScheduleTypeID As GridColumn
    Public Shared Property DirectDebitScheduleTypeName As GridColumn
    Public Shared Property IsDirectDebit As GridColumn
  End Structure

  ''' <summary>
  ''' The columns are assigned before the Grid is built from the Grid_Columns type, and the tab is
  ''' created before the TabStrip that lists it.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "DD Schedule Types"}
    HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
    ' The caption joins the display name and the role with " - ", so a name X and role Y show as
    ' "X - Y". AutoSize is off and the text is aligned to the top right of its cell.
    HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

    GridTab = New Tab() With {.Name = "Grid", .Caption = "DD Schedule Types"}
    ' "Clients" is the security group used throughout this screen: on the tab, the two visible
    ' columns and the grid itself.
    GridTab.ControlPermissions.SecurityGroup = "Clients"

    ' The bookkeeping columns that DataBinder fills are all hidden at design level.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    ' The error button column is 21 wide, pinned left and hidden, and it has no header text.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
    ' The ID column is hidden. The same field name is passed to the Grid below as its key column.
    Grid_Columns.DirectDebitScheduleTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPEID, ColumnType.Number, designPermissionType:=PermissionType.Hidden)
    ' The name column has no fixed width, is read-only and left aligned. The Direct Debit column
    ' is a centred 90-wide check box, also read-only.
    Grid_Columns.DirectDebitScheduleTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPENAME, ColumnType.String, "Schedule Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Clients", horizontalAlignment:=ContentAlignment.MiddleLeft)
    Grid_Columns.IsDirectDebit = New GridColumn(QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.ISDIRECTDEBIT, ColumnType.CheckBox, "Direct Debit?", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Clients", horizontalAlignment:=ContentAlignment.MiddleCenter)

    ' The grid as a whole is read-only, so both visible columns are only for display.
    Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPEID, PermissionType.ReadOnly, securityGroup:="Clients")

    ' The single tab's default is "Grid", the one case Configuration.Refresh handles.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    ' The TabStrip is given the configuration for its custom key handling, so this runs once _cfg
    ' is set at the top of the constructor.
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub
End Class
End Namespace
