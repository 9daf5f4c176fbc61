' Builds every control definition a client type list screen uses, all inside the constructor:
' header labels, one grid tab, cancel and save buttons, grid columns and the grid, with the tab
' wrapped in a tab strip. Column definitions live in shared properties of the nested Grid_Columns
' structure, and the grid receives that structure's type. The constructor therefore fills those
' properties before it creates the grid. The tab, the save button, the grid and most visible
' columns all carry the same "Client Types" security group string.
Imports QUAVIRA.Common

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Tools

Imports Telerik.WinControls.UI


Namespace ClientType.List

	Public Class Fields
		Implements Interfaces.IFields


#Region " Declarations "


		''' <summary>
		''' Kept so the constructor can pass it to the tab strip's custom key handlers; nothing else
		''' in this class reads it.
		''' </summary>
		Private ReadOnly _cfg As Configuration


#End Region
#Region " Constructor "

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Types"}
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
			' The caption is computed once, from the current user's display name and role joined
			' by " - ", so it does not follow a later change of user.
			HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			GridTab = New Tab With {.Name = "Grid", .Caption = "Client Types"}
			' This is the same group string given to the save button, the grid and the named data
			' columns.
			GridTab.ControlPermissions.SecurityGroup = "Client Types"

			GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			GridSaveButton.ControlPermissions.SecurityGroup = "Client Types"

			' Six bookkeeping columns, all text, keyed by literal names rather than data-layer
			' field constants. Only the error button column gets a width (21), and it is pinned to
			' the left.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text)

			' Data columns are keyed by field name constants from the data layer. The two ID
			' columns get no caption or security group, unlike the named columns below.
			Grid_Columns.ClientTypeID = New GridColumn(DAL.Silos.ClientType.Fields.CLIENTTYPEID, ColumnType.Number)
			Grid_Columns.ParentClientTypeID = New GridColumn(DAL.Silos.ClientType.Fields.PARENTCLIENTTYPEID, ColumnType.Number)
			Grid_Columns.ClientTypeName = New GridColumn(DAL.Silos.ClientType.Fields.CLIENTTYPENAME, ColumnType.Text, "Client Type", Nothing, , PermissionType.View, False, False, False, False, 15, Nothing, Nothing, "Client Types")
			Grid_Columns.ParentClientTypeName = New GridColumn(DAL.Silos.ClientType.Fields.PARENTCLIENTTYPENAME, ColumnType.Text, "Parent Client Type", Nothing, , PermissionType.View, False, False, False, False, 15, Nothing, Nothing, "Client Types")
			Grid_Columns.PromotionText = New GridColumn(DAL.Silos.ClientType.Fields.PROMOTIONTEXT, ColumnType.Text, "Promotion Text", , , PermissionType.Edit, , , , , 500, , , "Client Types")
			' Range limits of 0 and 100000000000.0 are passed positionally. "p2" is the standard
			' .NET percent format, so a stored 0.125 displays as 12.50 %.
			Grid_Columns.MarginFloorPercent = New GridColumn(DAL.Silos.ClientType.Fields.MARGINFLOORPERCENT, ColumnType.Number, "SOL Margin" & vbNewLine & "Floor", 90, , PermissionType.Edit, , , , True, , 0, 100000000000.0, "Client Types", , , , , ContentAlignment.MiddleRight, , , , "p2", "p2")
			Grid_Columns.MarginInclDeliveryFloorPercent = New GridColumn(DAL.Silos.ClientType.Fields.MARGININCLDELIVERYFLOORPERCENT, ColumnType.Number, "Margin Incl" & vbNewLine & "Delivery Floor", 90, , PermissionType.Edit, , , , True, , 0, 100000000000.0, "Client Types", , , , , ContentAlignment.MiddleRight, , , , "p2", "p2")
			Grid_Columns.NominalCode = New GridColumn(DAL.Silos.ClientType.Fields.NOMINALCODE, ColumnType.Text, "Sage Nominal Code", , , PermissionType.View, , , , , 10, , , "Client Types")
			' "n0" shows a whole number with group separators, so 1234 appears as 1,234 under an
			' English culture.
			Grid_Columns.DepartmentCode = New GridColumn(DAL.Silos.ClientType.Fields.DEPARTMENTCODE, ColumnType.Number, "Sage Department Code", 60, , PermissionType.View, , , , , , , , "Client Types", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")

			' Created after all Grid_Columns assignments, because the grid receives that
			' structure's type and those lines fill its shared properties. CLIENTTYPEID is passed
			' as the key field.
			Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.ClientType.Fields.CLIENTTYPEID, PermissionType.Edit, False, False, False, False, False, False, "Client Types", False, Nothing, Nothing, Nothing, False, False)

			' The string "Grid" matches GridTab's Name.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub


#End Region
#Region " Header Panel "

		Public Property HeaderPanelTitleLabel As Label Implements Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' Nullable and not part of the IFields members implemented here. It defaults to 264 for
		''' every instance.
		''' </summary>
		Public Property AppScreenID As Integer? = 264


#End Region
#Region " Tab Strip "

		Public Property Tabs As TabStrip

		Public Property GridTab As Tab


#End Region
#Region " Custom Buttons "

		Public Property GridCancelButton As Button
		Public Property GridSaveButton As Button


#End Region
#Region " Grid "

		Public Property Grid As Grid

		''' <summary>
		''' The properties are Shared, so constructing a second Fields instance replaces the column
		''' objects seen through this structure by every instance.
		''' </summary>
		Friend Structure Grid_Columns

			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property ClientTypeID As GridColumn
			Public Shared Property ParentClientTypeID As GridColumn
			Public Shared Property ClientTypeName As GridColumn
			Public Shared Property ParentClientTypeName As GridColumn
			Public Shared Property PromotionText As GridColumn
			Public Shared Property MarginFloorPercent As GridColumn
			Public Shared Property MarginInclDeliveryFloorPercent As GridColumn
			Public Shared Property NominalCode As GridColumn
			Public Shared Property DepartmentCode As GridColumn
		End Structure


#End Region

	End Class

End Namespace
