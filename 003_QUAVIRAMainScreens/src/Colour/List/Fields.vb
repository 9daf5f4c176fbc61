' Builds the controls and grid column definitions for a colour list screen. Header labels, a
' single-tab strip, Save and Cancel buttons and a grid are all created in the constructor. The
' grid columns are stored as shared properties of a nested structure, and that structure's type is
' passed to the Grid. The tab, the Save button, the grid and its editable columns all use the same
' "Colours" security group. The stored configuration is used once, to set key handling on the tab
' strip.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces

Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos

Namespace Colour.List
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Kept only to pass to the tab strip's custom key handlers at the end of the constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' Starts with a fixed value; because it is nullable, callers can replace it or clear it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 265

  Public Property Tabs As TabStrip

  Public Property GridTab As Tab

  Public Property GridSaveButton As Button

  Public Property GridCancelButton As Button

  Public Property Grid As Grid

  ''' <summary>
  ''' These properties are Shared, so each new Fields instance overwrites the columns that every
  ''' instance sees.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    Public Shared Property ColourID As GridColumn
    Public Shared Property ColourName As GridColumn

    Public Shared Property DeleteButton As GridColumn
  End Structure

  ''' <summary>
  ''' Order matters: all Grid_Columns members are assigned before the Grid receives the structure's
  ''' type, and the tab strip is built after GridTab exists.
  ''' </summary>
  Public Sub New(configuration as Configuration)
    _cfg = configuration

    HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Colours"
            }

    HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
            }

    ' The caption joins the current user's display name and role with " - ". It is computed once
    ' here, so later changes to the user are not shown.
    HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25!),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
            }

    GridTab = New Tab() With {
            .Name = "Grid",
            .Caption = "Colours"
            }
    GridTab.ControlPermissions.SecurityGroup = "Colours"

    ' Unlike Save, Cancel has no security group and is not marked as a data action.
    GridCancelButton = New Button() With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
            }

    GridSaveButton = New Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
            }
    GridSaveButton.ControlPermissions.SecurityGroup = "Colours"

    ' The six status columns share one pattern: String type, View permission, no caption and no
    ' pinning.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This column differs from its status siblings only by the value 21 and by being pinned to the
    ' left.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Its name comes from the Colour silo's field constant rather than a literal. It is the only
    ' Number column and is view-only.
    Grid_Columns.ColourID = New GridColumn(Global.QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This is the only data column with Edit permission. It also sets the caption "Name", the
    ' value 15 and the "Colours" group.
    Grid_Columns.ColourName = New GridColumn(Global.QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURNAME, ColumnType.String, "Name", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 15, Nothing, Nothing, "Colours", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' A Button column captioned "X", pinned to the right, with value 22 and the "Colours" group.
    ' Its name is a literal rather than a silo field.
    Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Colours", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The grid gets the column structure's type, the silo's COLOURID field name, Edit permission
    ' and the shared "Colours" group.
    Grid = New Grid("Grid", GetType(Grid_Columns), Global.QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID, PermissionType.Edit, False, False, False, False, False, False, "Colours", True, Nothing, Nothing, Nothing, False, False)

    ' The "Grid" argument matches GridTab.Name.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub
End Class
End Namespace
