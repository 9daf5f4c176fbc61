Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports Telerik.WinControls.UI

Namespace ExciseCode.List
''' <summary>
''' The controls of the excise codes list: header and the read-only grid.
''' </summary>
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Passed to Tabs.UseCustomKeyHandlers when the tab strip is built.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Integer? = Nothing

  Public Property Tabs As TabStrip
  Public Property GridTab As Tab
  Public Property Grid As Grid

  ''' <summary>
  ''' Shared properties, so each Fields construction replaces the column objects for every reader of
  ''' the type. This covers the Grid built from GetType(Grid_Columns) and DataBinder, which reads
  ''' the bookkeeping ColumnName values.
  ''' </summary>
  Friend Structure Grid_Columns
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn
    Public Shared Property ExciseCodeID As GridColumn
    Public Shared Property ExciseCode As GridColumn
    Public Shared Property ExciseCategoryName As GridColumn
    Public Shared Property ProductTypeName As GridColumn
    Public Shared Property ProductCategoryName As GridColumn
    Public Shared Property ExciseRate As GridColumn
    Public Shared Property IsNotZeroDuty As GridColumn
  End Structure

  ''' <summary>
  ''' Columns are assigned before the Grid is created from the structure's type, and the tab before
  ''' the TabStrip that lists it.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' The title is fixed; the subtitle has no caption here.
    HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Excise Codes"}
    HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
    ' Shows the current user as "DisplayName - UserRole", right-aligned at a fixed size since
    ' AutoSize is off.
    HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

    ' The name "Grid" must match the name View uses with AddTabToTabDock and SelectTab, and the
    ' name Configuration.Refresh matches on.
    GridTab = New Tab() With {.Name = "Grid", .Caption = "Excise Codes"}
    GridTab.ControlPermissions.SecurityGroup = "Excise Codes"

    ' All bookkeeping columns are hidden by design; the first five names match the data columns
    ' DataBinder adds before binding.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, designPermissionType:=PermissionType.Hidden)
    ' Error button column: 21 wide, pinned left, hidden, with no caption; DataBinder adds no data
    ' column of this name.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
    ' The key column is a hidden number; its field name is also the grid's key argument below.
    Grid_Columns.ExciseCodeID = New GridColumn(QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECODEID, ColumnType.Number, designPermissionType:=PermissionType.Hidden)
    ' Visible columns are read-only and use the "Excise Codes" security group shared with the tab
    ' and grid. The category column gets Nothing for its width, unlike the fixed 90- and 150-pixel
    ' ones.
    Grid_Columns.ExciseCode = New GridColumn(QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECODE, ColumnType.String, "Excise Code", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Excise Codes", horizontalAlignment:=ContentAlignment.MiddleLeft)
    Grid_Columns.ExciseCategoryName = New GridColumn(QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECATEGORYNAME, ColumnType.String, "Excise Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Excise Codes", horizontalAlignment:=ContentAlignment.MiddleLeft)
    Grid_Columns.ProductTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.PRODUCTTYPENAME, ColumnType.String, "Product Type", 150, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Excise Codes", horizontalAlignment:=ContentAlignment.MiddleLeft)
    Grid_Columns.ProductCategoryName = New GridColumn(QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.PRODUCTCATEGORYNAME, ColumnType.String, "Product Category", 150, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Excise Codes", horizontalAlignment:=ContentAlignment.MiddleLeft)
    ' "n4" is the .NET numeric format with four decimals and group separators, so 1234.5 displays
    ' as 1,234.5000 under a culture that uses commas.
    Grid_Columns.ExciseRate = New GridColumn(QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISERATE, ColumnType.Number, "Excise Rate", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Excise Codes", horizontalAlignment:=ContentAlignment.MiddleRight, formatString:="n4")
    ' Shown as a 60-wide check box captioned "Duty?".
    Grid_Columns.IsNotZeroDuty = New GridColumn(QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.ISNOTZERODUTY, ColumnType.CheckBox, "Duty?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, securityGroup:="Excise Codes", horizontalAlignment:=ContentAlignment.MiddleCenter)

    ' The grid is keyed on the excise code ID, read-only, and in the same security group as its
    ' columns.
    Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ExciseCode.Fields.EXCISECODEID, PermissionType.ReadOnly, securityGroup:="Excise Codes")

    ' One tab only, with "Grid" as the default that SelectDefaultTab falls back to.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
    Tabs.UseCustomKeyHandlers(_cfg)
  End Sub
End Class
End Namespace
