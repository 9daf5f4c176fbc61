' Builds the whole definition of the currency list screen in its constructor: header labels, one
' grid tab, save and cancel buttons, the grid's column set and the tab strip that holds the tab.
' Column definitions go into shared properties of the nested Grid_Columns structure, and the Grid
' is then created from that structure's type, so the columns must be assigned before the Grid
' line. The string "Currencies" ties the tab, save button, editable columns, delete column and
' grid to one security group. The resulting objects are exposed through the IFields properties.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports CurrencyFields = QUAVIRA.Common.DAL.Silos.Currency.Fields
Namespace Currency.List
Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Kept only to hand to the tab strip's custom key handlers as the last step of the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Sub New(configuration As Configuration)
        AppScreenID = 266
        _cfg = configuration
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Currencies"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is read once, when these fields are built, and has the form display name,
        ' space, dash, space, role, for example "Name - Role"; AutoSize is off, so the text sits
        ' top-right within whatever size the label is given.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                   .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False),
                                                   .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        ' The tab name "Grid" matches the second argument passed to the TabStrip below, so
        ' renaming one means renaming the other.
        GridTab = New Tab With {.Name = "Grid", .Caption = "Currencies"}
        GridTab.ControlPermissions.SecurityGroup = "Currencies"
        Dim cancelButton As New Button With {.Name = "CancelButton", .Caption = "&Cancel"}
        DirectCast(cancelButton, BaseControl).Height = 29
        DirectCast(cancelButton, BaseControl).DefaultTabStop = False
        GridCancelButton = cancelButton
        ' Only the save button is flagged as a data action and placed in the Currencies security
        ' group; the cancel button gets neither, though both share height 29 and DefaultTabStop
        ' False.
        Dim saveButton As New Button With {.IsDataAction = True, .Caption = "&Save"}
        DirectCast(saveButton, BaseControl).Height = 29
        DirectCast(saveButton, BaseControl).DefaultTabStop = False
        GridSaveButton = saveButton
        DirectCast(GridSaveButton, BaseControl).ControlPermissions.SecurityGroup = "Currencies"
        ' The six bookkeeping columns are all hidden text columns holding row state and error
        ' details; only the error button column is given a width, 21, and pinned to the left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The currency key stays hidden from the user, but its field name is also handed to the
        ' Grid constructor below.
        Grid_Columns.CurrencyID = New GridColumn(CurrencyFields.CURRENCYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Every editable column names the Currencies group; a vbCrLf inside a caption splits that
        ' header over two lines.
        Grid_Columns.CurrencyName = New GridColumn(CurrencyFields.CURRENCYNAME, ColumnType.Text, "Currency Name", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 25, Nothing, Nothing, "Currencies", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrencyCode = New GridColumn(CurrencyFields.CURRENCYCODE, ColumnType.Text, "Currency" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, 3, Nothing, Nothing, "Currencies", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The custom .NET pattern groups thousands and keeps up to three decimals, so 1234.5678
        ' shows as 1,234.568 and 5 shows as 5; "g3" keeps three significant digits, so the same
        ' value becomes 1.23E+03.
        Grid_Columns.ExchangeRate = New GridColumn(CurrencyFields.EXCHANGERATE, ColumnType.Numeric, "Exchange" & vbCrLf & "Rate", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 1.0E+11, "Currencies", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' With "n0" no decimals are shown and thousands are grouped, so 2000000000 reads as
        ' 2,000,000,000 under a culture that uses commas.
        Grid_Columns.SageCurrency = New GridColumn(CurrencyFields.SAGECURRENCY, ColumnType.Numeric, "Sage Currency" & vbCrLf & "No.", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 2000000000, "Currencies", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The delete column is the only Button-type column and is pinned to the right edge at
        ' width 22, opposite the left-pinned error button.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "Currencies", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Grid receives only the Grid_Columns type, not the column objects, so every shared column
        ' property above has to be assigned before this line.
        Grid = New Grid("Grid", GetType(Grid_Columns), CurrencyFields.CURRENCYID, PermissionType.Edit, False, False, False, False, False, False, "Currencies", True, Nothing, Nothing, Nothing, False, False)
        ' GridTab is the strip's only tab.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' This has to follow the strip's creation, since it is called on Tabs.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    Public Property AppScreenID As Integer?

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    Public Property GridSaveButton As Button

    Public Property GridCancelButton As Button

    Public Property Grid As Grid

    ''' <summary>
    ''' Because the properties are shared, there is one column set per process: constructing another
    ''' Fields replaces these definitions for every code path that reads them.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property CurrencyID As GridColumn
        Public Shared Property CurrencyName As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property ExchangeRate As GridColumn
        Public Shared Property SageCurrency As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
End Class
End Namespace
