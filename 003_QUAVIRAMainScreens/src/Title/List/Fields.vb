' Describes the titles list screen for the shared form framework: header labels, one grid tab with
' Save and Cancel buttons, and a grid whose columns are defined as shared properties of
' Grid_Columns. The constructor fills those column properties before it creates the Grid, because
' the Grid is given the Grid_Columns type rather than column objects. The tab strip is built last
' from the finished tab and wired to the stored configuration for key handling. The "Titles"
' security group is applied to the tab, the Save button, the title and delete columns, and the
' grid.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Base
Imports Telerik.WinControls.UI

Namespace Title.List

  Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region " Private Data "
    ''' <summary>
    ''' Kept from the constructor; in this class it is only used to set up the tab strip's custom
    ''' key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructor "

    Public Sub New(configuration As Configuration)

      Me.AppScreenID = 270
      _cfg = configuration
      Me.HeaderPanelTitleLabel = New Label() With {
        .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
        .ForeColor = System.Drawing.Color.White,
        .Caption = "Titles"
      }
      Me.HeaderPanelSubTitleLabel = New Label() With {
        .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
        .ForeColor = System.Drawing.Color.Yellow
      }
      ' The caption is read once, when the object is built, so it shows the user who was current
      ' at that moment. AutoSize is off so that the TopRight alignment places the text at the
      ' right edge of a fixed-size box.
      Me.HeaderPanelUserInfoLabel = New Label() With {
        .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
        .ForeColor = System.Drawing.Color.White,
        .TextAlignment = System.Drawing.ContentAlignment.TopRight
      }

      Me.GridTab = New Tab() With {
        .Name = "Grid",
        .Caption = "Titles"
      }
      ' The same "Titles" group is used for the Save button, the title and delete columns and the
      ' grid, so a single permission setting covers the whole screen.
      Me.GridTab.ControlPermissions.SecurityGroup = "Titles"
      Me.GridCancelButton = New Button() With {
          .Name = "CancelButton",
          .Caption = "&Cancel",
          .Height = 29,
          .DefaultTabStop = False
      }

      ' Only Save is marked as a data action; Cancel is not.
      Me.GridSaveButton = New Button() With {
          .IsDataAction = True,
          .Caption = "&Save",
          .Height = 29,
          .DefaultTabStop = False
      }

      Me.GridSaveButton.ControlPermissions.SecurityGroup = "Titles"

      'Grid** Name:  	        Description:                                           Col?:   Col Type:                     Width:  Dbl-Click?:   Sorting?:  Fix Cols?:  Pinned:                 Sec Perm:            Export?:    Security Group:   SummaryType: SummaryIcon?:   (PIN_ID:Grid Header Text)
      Grid_Columns.COLUMN_ISVALID =   New GridColumn("COLUMN_ISVALID",     ColumnType.textbox,     Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False)
      ' The status and error columns have no header text and no width. Of them, only the error
      ' button column gets a size and a pinned position.
      Grid_Columns.COLUMN_HASCHANGED =   New GridColumn("COLUMN_HASCHANGED",     ColumnType.textbox,     Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False)
      Grid_Columns.COLUMN_ISDELETED =   New GridColumn("COLUMN_ISDELETED",     ColumnType.textbox,     Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False)
      Grid_Columns.COLUMN_ERRORFLAG =   New GridColumn("COLUMN_ERRORFLAG",     ColumnType.textbox,     Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False)
      ' The error button is pinned left at width 21 and the delete button is pinned right at width
      ' 22, so both stay in view when the grid scrolls sideways.
      Grid_Columns.COLUMN_ERRORBUTTON =   New GridColumn("COLUMN_ERRORBUTTON",     ColumnType.textbox,     Nothing, 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False)
      Grid_Columns.COLUMN_ERRORTEXT =   New GridColumn("COLUMN_ERRORTEXT",     ColumnType.textbox,     Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False)
      ' The hidden TitleID column uses the same field name that the Grid constructor takes as its
      ' key column.
      Grid_Columns.TitleID =            New GridColumn(QUAVIRA.Common.DAL.Silos.Title.Fields.TITLEID,          ColumnType.hidden,      Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadWrite, False, False, False, False)
      Grid_Columns.TitleName =          New GridColumn(QUAVIRA.Common.DAL.Silos.Title.Fields.TITLENAME,        ColumnType.textbox,     "Title", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Read, False, False, False, True, 15, Nothing, Nothing, "Titles", Nothing, Nothing, False)
      Grid_Columns.DeleteButton =      New GridColumn("GRID_DELETEBUTTON", ColumnType.deletebutton, "X", 22, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Read, False, True, False, False, Nothing, Nothing, Nothing, "Titles")

      ' The Grid gets the Grid_Columns type, not the columns themselves, so every shared property
      ' above has to be assigned before this call.
      Me.Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Title.Fields.TITLEID, CloudStreet.WinForms.Security.PermissionType.Read, False, False, False, False, False, False, "Titles")

      ' The second argument, "Grid", matches the Name given to GridTab.
      Me.Tabs = New TabStrip(New List(Of Tab) From {Me.GridTab}, "Grid")
      Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region " Properties "

    Public Property HeaderPanelTitleLabel() As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID() As Integer?
    Public Property Tabs() As TabStrip
    Public Property GridTab() As Tab
    Public Property GridSaveButton() As Button
    Public Property GridCancelButton() As Button
    Public Property Grid() As Grid

#End Region

#Region " Grid Columns "

    ''' <summary>
    ''' Because these properties are Shared, all Fields instances share one set of columns, and
    ''' building a new Fields replaces the set the last one created.
    ''' </summary>
    Friend Structure Grid_Columns
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      Public Shared Property TitleID As GridColumn
      Public Shared Property TitleName As GridColumn
      Public Shared Property DeleteButton As GridColumn
    End Structure

#End Region

  End Class


End Namespace
