Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace RemoteServer.List
	''' <summary>
	''' Controls of the remote server list: the Add button and the grid of servers with an edit
	''' button per row. The list has no filters.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Kept so that Tabs.UseCustomKeyHandlers, on the last line of New, can receive it. It is
		''' assigned before anything else in New for that reason.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Builds everything in a fixed order: the header labels, the tab and the Add button, then
		''' every grid column, then the grid, and last the tab strip. The grid receives only
		''' GetType(Grid_Columns), not the column objects, so all of that type's shared properties
		''' must be assigned before the grid line. The strip takes the tab that already exists.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Remote Servers"}
			HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
			' The caption is built once, from WFSV.CurrentUser at construction. A later change of
			' the current user does not reach this label unless the caption is set again.
			HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			' The Name "Grid" must stay equal to the default-tab name given to the TabStrip below
			' (NameOf(Grid), which is "Grid") and to the "Grid" key that View passes to
			' AddTabToTabDock. Renaming only one of the three leaves the others naming no tab.
			GridTab = New Tab() With {.Name = "Grid", .Caption = "Remote Servers"}
			' The tab, the button, every visible column and the grid all carry the literal
			' "System" as their security group. Renaming the group means changing every copy.
			GridTab.ControlPermissions.SecurityGroup = "System"

			' The & makes A the access key. IsDataAction is True, as it is for the Sage export
			' buttons.
			AddRemoteServerButton = New Button() With {.Caption = "&Add Remote Server", .Name = "AddRemoteServer", .Height = 29, .IsDataAction = True}
			AddRemoteServerButton.ControlPermissions.SecurityGroup = "System"

			' The six COLUMN_ status columns have no caption and use PermissionType.Hidden. Their
			' literal names match the status columns that open each Sage export grid.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only status column with a fourth argument (21) and pinned to the left. The other
			' five have neither.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' A hidden Numeric column holding the same REMOTESERVERID field that the grid takes as
			' its key below. The two must name the same field.
			Grid_Columns.RemoteServerID = New GridColumn(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only column whose field comes from RemoteServerType rather than
			' RemoteServer.Fields.
			Grid_Columns.ServerTypeName = New GridColumn(RemoteServerType.Fields.SERVERTYPENAME, ColumnType.Text, "Server Type", 120, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.RemoteServerName = New GridColumn(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERNAME, ColumnType.Text, "Name", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ServerName = New GridColumn(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.SERVERNAME, ColumnType.Text, "Server", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' d0 shows the whole number with no grouping, so 8080 shows as 8080 rather than 8,080
			' under n0. It is right-aligned in a fixed 60 width.
			Grid_Columns.Port = New GridColumn(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.PORT, ColumnType.Numeric, "Port", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "d0", "d0", Nothing)
			Grid_Columns.UserName = New GridColumn(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.USERNAME, ColumnType.Text, "User Name", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.DisplayName = New GridColumn(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME, ColumnType.Text, "Display Name", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' A CheckBox column, centred in a fixed 60 width.
			Grid_Columns.IsSecure = New GridColumn(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.ISSECURE, ColumnType.CheckBox, "Secure", 60, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Its name is a literal rather than a RemoteServer field. It is the only Button
			' column, the only one pinned right and the only one with PermissionType.Enabled. Its
			' seventh argument is True where the data columns pass False. Its last argument is
			' Nothing, where the Sage event log button passes its IsNotQueued column.
			Grid_Columns.EditRemoteServerButton = New GridColumn("GRID_EDITREMOTESERVERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' NameOf(Grid) yields "Grid". The third argument names the same key field as the
			' RemoteServerID column. The seventh argument is True, where six of the seven Sage
			' export grids pass False; only the event log grid also passes True.
			Grid = New Grid(NameOf(Grid), GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, PermissionType.View, False, False, True, False, False, False, "System", False, Nothing, Nothing, Nothing, False, False)

			' The list holds one tab, and the second argument must equal that tab's Name.
			Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), NameOf(Grid))
			' Needs _cfg, which is why _cfg is set on the first line of New.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' Has no initial value, so it stays Nothing until something assigns it. The Sage export
		''' Fields starts its AppScreenID at 294.
		''' </summary>
		Public Property AppScreenID As Integer?

		''' <summary>
		''' These three labels satisfy IFields and are placed in the header panel by
		''' View.CreateScreen.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		Public Property Tabs As TabStrip
		Public Property GridTab As Tab

		Public Property AddRemoteServerButton As Button

		Public Property Grid As Grid

		''' <summary>
		''' The members are Shared properties, so the application holds one set of columns. Every
		''' new Fields reassigns them all. Each member stays Nothing until New assigns it.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			''' <summary>
			''' Adding a member here means adding its assignment in New above the grid line.
			''' Otherwise it is still Nothing when the grid reads this type.
			''' </summary>
			Public Shared Property RemoteServerID As GridColumn
			Public Shared Property ServerTypeName As GridColumn
			Public Shared Property RemoteServerName As GridColumn
			Public Shared Property ServerName As GridColumn
			Public Shared Property Port As GridColumn
			Public Shared Property UserName As GridColumn
			Public Shared Property DisplayName As GridColumn
			Public Shared Property IsSecure As GridColumn
			Public Shared Property EditRemoteServerButton As GridColumn
		End Structure

	End Class
End Namespace
