' Builds the controls of the product price import screen: header labels, two tabs, three action
' buttons and two read-only grids for imported rows, then a tab strip that holds both tabs. The
' constructor fills the shared column properties of the nested structures before it creates each
' Grid, and hands each Grid the structure's type rather than an instance. The column definitions
' therefore live in shared state, not in the Fields instance. Building a second Fields replaces
' the GridColumn objects held by those shared properties for every reader. The configuration
' passed in is used only at the end, to set up the tab strip's key handling.
Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings.WFSV
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Main.Screens.ProductPriceImport.Details
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ProductPriceImport.Details
''' <summary>
''' Control holder for the import screen. The constructor creates every control, and the properties
''' expose them through IFields plus extra members that IFields does not cover.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept only so the constructor can hand it to Tabs.UseCustomKeyHandlers after the tab strip
    ''' exists.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Each instance starts at 327. Because the property is nullable and writable, callers can
    ''' replace or clear it after construction.
    ''' </summary>
    Public Property AppScreenID As Integer? = 327

    Public Property Tabs() As TabStrip
    Public Property ProductPrice_ValidImportTab() As Tab
    Public Property ProductPrice_InvalidImportTab() As Tab
    Public Property EditExcelImport_ProductPriceButton() As Button
    Public Property CommitImportedRecordsButton() As Button
    Public Property ProductPriceImport_DeleteButton() As Button
    ''' <summary>
    ''' Both counts stay Nothing until something outside this class assigns them. Nothing is not the
    ''' same as 0, so readers need HasValue or a null check before using them as numbers.
    ''' </summary>
    Public Property INVALIDROWSCOUNT As Integer? = Nothing
    Public Property VALIDROWSCOUNT As Integer? = Nothing
    Public Property ProductPrice_ValidImportGrid() As Grid
    Public Property ProductPrice_InvalidImportGrid() As Grid


    ''' <summary>
    ''' Step order matters. Each grid's columns are assigned to the shared structure properties
    ''' before the Grid that receives that structure's type is created. Both tabs exist before the
    ''' TabStrip is built from them, and the key handlers are attached last.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed here. The subtitle gets only its font and colour, so its text
        ' stays empty until something else sets Caption.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Product Price Import"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' CurrentUser is read once, when the constructor runs. The label shows the name and role
        ' as they were then and does not follow later changes. Example: display name "A" and role
        ' "B" give the caption "A - B". AutoSize is off, so with TopRight alignment the text sits
        ' in the top-right corner of whatever size the layout gives the label.
        HeaderPanelUserInfoLabel = New Label With {.Caption = CurrentUser.DisplayName & " - " & CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' This Name must stay identical to the second argument of the TabStrip constructor at the
        ' end, which passes the same string.
        ProductPrice_ValidImportTab = New Tab With {.Name = "ProductPrice_ValidImport", .Caption = "Valid Records"}
        ProductPrice_ValidImportTab.ControlPermissions.SecurityGroup = "Product Prices"

        ' Same security group as the valid tab and the buttons, so every control on the screen
        ' shares one permission setting.
        ProductPrice_InvalidImportTab = New Tab With {.Name = "ProductPrice_InvalidImport", .Caption = "Invalid Records"}
        ProductPrice_InvalidImportTab.ControlPermissions.SecurityGroup = "Product Prices"

        EditExcelImport_ProductPriceButton = New Button With {.Caption = "&Upload File", .Name = "EditExcelImport_ProductPrice"}
        ' The DirectCast reaches Height and ControlPermissions through BaseControl. If Button ever
        ' stops deriving from BaseControl, the cast throws InvalidCastException at run time, not
        ' at compile time. All three buttons get the same height of 29.
        DirectCast(EditExcelImport_ProductPriceButton, BaseControl).Height = 29
        ' All three buttons are flagged the same way, so anything that treats data actions
        ' differently treats upload, commit and cancel alike.
        EditExcelImport_ProductPriceButton.IsDataAction = True
        DirectCast(EditExcelImport_ProductPriceButton, BaseControl).ControlPermissions.SecurityGroup = "Product Prices"

        CommitImportedRecordsButton = New Button With {.Caption = "Commit &Data", .Name = "CommitImportedRecords"}
        DirectCast(CommitImportedRecordsButton, BaseControl).Height = 29
        CommitImportedRecordsButton.IsDataAction = True
        DirectCast(CommitImportedRecordsButton, BaseControl).ControlPermissions.SecurityGroup = "Product Prices"

        ProductPriceImport_DeleteButton = New Button With {.Caption = "Cancel &Import", .Name = "ProductPriceImport_Delete"}
        DirectCast(ProductPriceImport_DeleteButton, BaseControl).Height = 29
        ProductPriceImport_DeleteButton.IsDataAction = True
        DirectCast(ProductPriceImport_DeleteButton, BaseControl).ControlPermissions.SecurityGroup = "Product Prices"

        ' The six COLUMN_ columns are hidden text columns. They are built identically for both
        ' grids, and each name string matches its property name.
        ProductPrice_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other COLUMN_ entries only by the 21 in the fourth slot and by being
        ' pinned left while still hidden.
        ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The same field constant is passed as the third argument of the Grid constructor below,
        ' so the column and the grid refer to one field. The column itself stays hidden.
        ProductPrice_ValidImportGrid_Columns.ProductPriceID = New GridColumn(ProductPrice_validImport.Fields.PRODUCTPRICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the caption over two lines. "n0" is a standard .NET numeric format: 1234
        ' is shown as 1,234 in a culture that groups with commas, with no decimals. Pinning it
        ' left keeps it in view while the unpinned columns scroll.
        ProductPrice_ValidImportGrid_Columns.RowNo = New GridColumn(ProductPrice_validImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' A 5-wide separator pinned left directly after RowNo, so both stay together in the frozen
        ' area. The numeric suffix in the name differs between the two grids, and in each grid the
        ' string matches its property name.
        ProductPrice_ValidImportGrid_Columns.PostSeparator95224 = New GridColumn("PostSeparator95224", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The text columns pass Nothing in the fourth slot and a number in the eleventh slot,
        ' unlike the numeric columns, which do the opposite. Each one uses its own number, which
        ' is repeated unchanged in the invalid grid.
        ProductPrice_ValidImportGrid_Columns.ProductFullName = New GridColumn(ProductPrice_validImport.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 156, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_ValidImportGrid_Columns.ProductTypeName = New GridColumn(ProductPrice_validImport.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_ValidImportGrid_Columns.ClientTypeName = New GridColumn(ProductPrice_validImport.Fields.CLIENTTYPENAME, ColumnType.Text, "Client Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 15, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_ValidImportGrid_Columns.StockTypeName = New GridColumn(ProductPrice_validImport.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 20, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "c4" is the standard currency format with four decimals in the current culture. Example:
        ' 12.5 is shown as 12.5000 with the culture's currency symbol. RRP below uses "c2" and
        ' shows 12.50 instead, so the three price columns do not share a precision.
        ProductPrice_ValidImportGrid_Columns.ItemCostPrice = New GridColumn(ProductPrice_validImport.Fields.ITEMCOSTPRICE, ColumnType.Numeric, "Avg Cost" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c4", "c4", Nothing)
        ProductPrice_ValidImportGrid_Columns.RRP = New GridColumn(ProductPrice_validImport.Fields.RRP, ColumnType.Numeric, "RRP", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Price appears only in the valid grid. The invalid grid's column list stops at RRP and
        ' adds the error details button instead.
        ProductPrice_ValidImportGrid_Columns.ItemPrice = New GridColumn(ProductPrice_validImport.Fields.ITEMPRICE, ColumnType.Numeric, "Price", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c4", "c4", Nothing)
        ' Built only after every ProductPrice_ValidImportGrid_Columns property has been assigned.
        ' The grid-level permission is InsertOrUpdate even though every visible column is ViewOnly
        ' or Hidden, so editing is limited by the column settings.
        ProductPrice_ValidImportGrid = New Grid("ProductPrice_ValidImportGrid", GetType(ProductPrice_ValidImportGrid_Columns), ProductPrice_validImport.Fields.PRODUCTPRICEID, PermissionType.InsertOrUpdate, False, False, False, False, False, False, "Product Prices", False, Nothing, Nothing, Nothing, False, False)

        ' The invalid grid repeats the valid grid's hidden housekeeping columns with the same
        ' names. Because the two structures are separate types, the assignments do not overwrite
        ' each other.
        ProductPrice_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Present only in the invalid grid, and hidden. The message is carried with each row
        ' rather than displayed as a column.
        ProductPrice_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(ProductPrice_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.ProductPriceID = New GridColumn(ProductPrice_InvalidImport.Fields.PRODUCTPRICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same caption, width, pinning and "n0" format as the valid grid's row number, so the two
        ' tabs line up column for column on the left.
        ProductPrice_InvalidImportGrid_Columns.RowNo = New GridColumn(ProductPrice_InvalidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ProductPrice_InvalidImportGrid_Columns.PostSeparator9053 = New GridColumn("PostSeparator9053", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.ProductFullName = New GridColumn(ProductPrice_InvalidImport.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 156, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.ProductTypeName = New GridColumn(ProductPrice_InvalidImport.Fields.PRODUCTTYPENAME, ColumnType.Text, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.ClientTypeName = New GridColumn(ProductPrice_InvalidImport.Fields.CLIENTTYPENAME, ColumnType.Text, "Client Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 15, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ProductPrice_InvalidImportGrid_Columns.StockTypeName = New GridColumn(ProductPrice_InvalidImport.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 20, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same "c4" and "c2" formats as in the valid grid, so a value looks the same whichever tab
        ' shows its row.
        ProductPrice_InvalidImportGrid_Columns.ItemCostPrice = New GridColumn(ProductPrice_InvalidImport.Fields.ITEMCOSTPRICE, ColumnType.Numeric, "Avg Cost" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c4", "c4", Nothing)
        ProductPrice_InvalidImportGrid_Columns.RRP = New GridColumn(ProductPrice_InvalidImport.Fields.RRP, ColumnType.Numeric, "RRP", 90, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' The only Button-type column. It is also the only visible column with InsertOrUpdate and
        ' True in the seventh slot, and it is pinned right so it stays reachable while the other
        ' columns scroll. Its name string is upper case and does not match the property name,
        ' unlike the other columns.
        ProductPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton = New GridColumn("PRODUCTPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.InsertOrUpdate, True, False, False, False, Nothing, Nothing, Nothing, "Product Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Created only after the last invalid-grid column above has been assigned. It uses the
        ' invalid import field constant for the third argument, matching its hidden ProductPriceID
        ' column.
        ProductPrice_InvalidImportGrid = New Grid("ProductPrice_InvalidImportGrid", GetType(ProductPrice_InvalidImportGrid_Columns), ProductPrice_InvalidImport.Fields.PRODUCTPRICEID, PermissionType.InsertOrUpdate, False, False, False, False, False, False, "Product Prices", False, Nothing, Nothing, Nothing, False, False)

        ' The list order puts the valid tab first. The second argument repeats the valid tab's
        ' Name, so renaming that tab means changing both strings.
        Tabs = New TabStrip(New List(Of Tab)({ProductPrice_ValidImportTab, ProductPrice_InvalidImportTab}), "ProductPrice_ValidImport")
        ' Called after the TabStrip holds both tabs, with the configuration stored by the
        ' constructor. This is the only use of _cfg shown.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub


    ''' <summary>
    ''' Used only as a type handed to the Grid constructor through GetType and as a home for shared
    ''' column properties. No instance is created here, so the values belong to the type and are
    ''' shared by every Fields instance.
    ''' </summary>
    Friend Structure ProductPrice_ValidImportGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ProductPriceID As GridColumn
        Public Shared Property RowNo As GridColumn
        Public Shared Property PostSeparator95224 As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property ProductTypeName As GridColumn
        Public Shared Property ClientTypeName As GridColumn
        Public Shared Property StockTypeName As GridColumn
        Public Shared Property ItemCostPrice As GridColumn
        Public Shared Property RRP As GridColumn
        Public Shared Property ItemPrice As GridColumn
    End Structure


    ''' <summary>
    ''' Same pattern as the valid grid's structure. It adds ErrorMessage and ViewErrorDetailsButton
    ''' and has no ItemPrice. The constructor assigns every property declared here before creating
    ''' the invalid grid.
    ''' </summary>
    Friend Structure ProductPrice_InvalidImportGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ErrorMessage As GridColumn
        Public Shared Property ProductPriceID As GridColumn
        Public Shared Property RowNo As GridColumn
        Public Shared Property PostSeparator9053 As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property ProductTypeName As GridColumn
        Public Shared Property ClientTypeName As GridColumn
        Public Shared Property StockTypeName As GridColumn
        Public Shared Property ItemCostPrice As GridColumn
        Public Shared Property RRP As GridColumn
        Public Shared Property ViewErrorDetailsButton As GridColumn
    End Structure

End Class
End Namespace
