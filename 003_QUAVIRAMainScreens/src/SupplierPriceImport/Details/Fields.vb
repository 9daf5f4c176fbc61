' Builds the widgets for a supplier price import screen: three header labels, two tabs, an upload
' button, a commit button and two grids that show imported rows. Everything is created once in the
' constructor, and the order matters: each grid's columns are assigned before the Grid that
' receives that column structure's type is built, and the tab strip exists before its key handlers
' are attached using the configuration. Every tab, button, grid and visible column is placed in
' the same "Supplier Prices" security group. The column definitions live in Shared properties of
' two nested structures, so they are shared by every instance of the class.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SupplierPriceImport.Details
    ''' <summary>
    ''' Holds the screen's controls as public properties so other code can reach them. Only the
    ''' three header labels are bound to IFields members through Implements clauses; the other
    ''' properties stand on their own.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' The constructor stores the configuration here and uses it only once, when it attaches
        ''' the tab strip's custom key handlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' This property has no Implements clause, so it is not part of the IFields contract. Its
        ''' starting value is fixed when the object is built, and any code may change it afterwards
        ''' because the setter is public.
        ''' </summary>
        Public Property AppScreenID As Integer? = 316

        ''' <summary>
        ''' Every control property is assigned in this constructor, so all of them are set once
        ''' construction finishes. The column structures are Shared, so building a second instance
        ''' replaces the GridColumn objects that earlier instances' grids were given.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title is the only header label with a fixed caption. The 14.0! literal is a
            ' Single, which matches the type of font size that StyleHelper.GetFont is given.
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14.0!, False, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "Supplier Price Import"
                }

            ' The subtitle label is created without a Caption, so it shows no text until some
            ' other code sets one. It is yellow so that it stands apart from the white title.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12.0!, False, False),
                .ForeColor = Drawing.Color.Yellow
                }

            ' The caption is read from WFSV.CurrentUser only once, when the label is built. It
            ' joins the display name and the role with " - ", so "Buyer One" and "Manager" produce
            ' "Buyer One - Manager". A later change of the current user does not update it.
            ' AutoSize is off, so the label keeps the size it is given, and the text sits in its
            ' top-right corner.
            HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25!, False, False),
                .ForeColor = Drawing.Color.White,
                .TextAlignment = Drawing.ContentAlignment.TopRight
                }

            ' The tab Name "Valid" is the same string that the TabStrip constructor receives
            ' below. If this name changes, that argument has to change with it.
            ValidTab = New Tab With {
                .Name = "Valid",
                .Caption = "Valid Records"
                }
            ' Tabs, buttons and columns each set their own SecurityGroup. Making every one of them
            ' "Supplier Prices" keeps the whole screen under one permission group.
            ValidTab.ControlPermissions.SecurityGroup = "Supplier Prices"

            ' This tab is named "Grid" even though its caption reads "Invalid Records". Any code
            ' that finds it by Name has to use "Grid".
            GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "Invalid Records"
                }
            GridTab.ControlPermissions.SecurityGroup = "Supplier Prices"

            ' The ampersand in the caption marks U as the keyboard access letter, and the Name
            ' leaves out the "Button" suffix that the property has. The height of 29 and
            ' IsDataAction = True are the same on both buttons.
            EditExcelImport_SupplierPriceButton = New Button With {
                .Caption = "&Upload File",
                .Name = "EditExcelImport_SupplierPrice",
                .Height = 29,
                .IsDataAction = True
                }
            EditExcelImport_SupplierPriceButton.ControlPermissions.SecurityGroup = "Supplier Prices"

            ' "Commit &Data" makes D the access letter, so it does not clash with U on the upload
            ' button.
            CommitImportedRecordsButton = New Button With {
                .Caption = "Commit &Data",
                .Name = "CommitImportedRecords",
                .Height = 29,
                .IsDataAction = True
                }
            CommitImportedRecordsButton.ControlPermissions.SecurityGroup = "Supplier Prices"

            ' The first six columns of each grid share one shape: a literal name, Text type, no
            ' caption, PermissionType.Hidden and no security group. The only exception is
            ' COLUMN_ERRORBUTTON, which gets a width of 21 and is pinned to the left.
            SupplierPrice_ValidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The record key column is hidden and numeric. Its field name is the same one passed
            ' to the Grid constructor below as the third argument.
            SupplierPrice_ValidImportGrid_Columns.SupplierPriceID = New GridColumn(SupplierPrice_ValidImport.Fields.SUPPLIERPRICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The vbCrLf splits the header into two lines, "Excel" and "Row No". "n0" is a
            ' standard .NET format: 1234 shows as 1,234 with no decimals. Because the column is
            ' pinned left, it stays in view while the grid scrolls sideways.
            SupplierPrice_ValidImportGrid_Columns.RowNo = New GridColumn(SupplierPrice_ValidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' A 5-wide separator column is pinned left beside RowNo. This places it between the
            ' pinned row number and the columns that scroll.
            SupplierPrice_ValidImportGrid_Columns.PostSeparator9009 = New GridColumn("PostSeparator9009", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Text columns carry an integer in the eleventh argument: 50 for supplier, 25 for
            ' quote, 20 for stock type, 156 for product and 3 for currency. Numeric columns leave
            ' that slot as Nothing and set a width in the fourth argument instead.
            SupplierPrice_ValidImportGrid_Columns.SupplierName = New GridColumn(SupplierPrice_ValidImport.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.SupplierQuoteName = New GridColumn(SupplierPrice_ValidImport.Fields.SUPPLIERQUOTENAME, ColumnType.Text, "Supplier Quote", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 25, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.StockTypeName = New GridColumn(SupplierPrice_ValidImport.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 20, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_ValidImportGrid_Columns.ProductFullName = New GridColumn(SupplierPrice_ValidImport.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 156, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two format strings behave differently. The custom pattern shows 1234.5 as
            ' 1,234.5 and 0.25 as 0.25, with at most three decimals. "g3" keeps three significant
            ' digits, so 1234.5 becomes 1.23E+03.
            SupplierPrice_ValidImportGrid_Columns.ProductVolume = New GridColumn(SupplierPrice_ValidImport.Fields.PRODUCTVOLUME, ColumnType.Numeric, "Product" & vbCrLf & "Volume", 90, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            SupplierPrice_ValidImportGrid_Columns.BatchSize = New GridColumn(SupplierPrice_ValidImport.Fields.BATCHSIZE, ColumnType.Numeric, "Case Size", 60, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' "c4" uses the current culture's currency format with four decimals, so 12.5 shows as
            ' 12.5000 plus the culture's symbol. Only the valid grid has this column.
            SupplierPrice_ValidImportGrid_Columns.BatchPrice = New GridColumn(SupplierPrice_ValidImport.Fields.BATCHPRICE, ColumnType.Numeric, "Case Price", 90, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c4", "c4", Nothing)
            ' The currency text column has 3 in the eleventh argument, the smallest value among
            ' the text columns.
            SupplierPrice_ValidImportGrid_Columns.CurrencyCode = New GridColumn(SupplierPrice_ValidImport.Fields.CURRENCYCODE, ColumnType.Text, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 3, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' All of the valid grid's columns are already assigned at this point, and the Grid is
            ' given the structure's type together with SUPPLIERPRICEID. The grid itself is
            ' PermissionType.Deny, while its visible columns are Allow.
            SupplierPrice_ValidImportGrid = New Grid("SupplierPrice_ValidImportGrid", GetType(SupplierPrice_ValidImportGrid_Columns), SupplierPrice_ValidImport.Fields.SUPPLIERPRICEID, PermissionType.Deny, False, False, False, False, False, False, "Supplier Prices", False, Nothing, Nothing, Nothing, False, False)

            ' This block repeats the valid grid's hidden columns one for one. It uses field names
            ' from SupplierPrice_InvalidImport instead of SupplierPrice_ValidImport.
            SupplierPrice_InvalidImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error message column is hidden. It is the only data column that exists in the
            ' invalid grid but not in the valid one.
            SupplierPrice_InvalidImportGrid_Columns.ErrorMessage = New GridColumn(SupplierPrice_InvalidImport.Fields.ERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.SupplierPriceID = New GridColumn(SupplierPrice_InvalidImport.Fields.SUPPLIERPRICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.RowNo = New GridColumn(SupplierPrice_InvalidImport.Fields.ROWNO, ColumnType.Numeric, "Excel" & vbCrLf & "Row No", 60, PinnedColumnPosition.Left, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The separator has the same shape as in the valid grid, but a different name,
            ' PostSeparator8999, which its property name matches.
            SupplierPrice_InvalidImportGrid_Columns.PostSeparator8999 = New GridColumn("PostSeparator8999", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.SupplierName = New GridColumn(SupplierPrice_InvalidImport.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 50, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.SupplierQuoteName = New GridColumn(SupplierPrice_InvalidImport.Fields.SUPPLIERQUOTENAME, ColumnType.Text, "Supplier Quote", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 25, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.StockTypeName = New GridColumn(SupplierPrice_InvalidImport.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 20, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.ProductFullName = New GridColumn(SupplierPrice_InvalidImport.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 156, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SupplierPrice_InvalidImportGrid_Columns.ProductVolume = New GridColumn(SupplierPrice_InvalidImport.Fields.PRODUCTVOLUME, ColumnType.Numeric, "Product" & vbCrLf & "Volume", 90, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' This grid has no case price column, so the visible data columns end with case size
            ' and currency.
            SupplierPrice_InvalidImportGrid_Columns.BatchSize = New GridColumn(SupplierPrice_InvalidImport.Fields.BATCHSIZE, ColumnType.Numeric, "Case Size", 60, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            SupplierPrice_InvalidImportGrid_Columns.CurrencyCode = New GridColumn(SupplierPrice_InvalidImport.Fields.CURRENCYCODE, ColumnType.Text, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.Allow, False, False, False, False, 3, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column whose first boolean argument is True, and the only one of
            ' Button type. It is pinned right at width 121, so it stays at the right edge. Its
            ' PermissionType is Deny, while the other visible columns are Allow. Its name is an
            ' upper-case literal rather than a field constant.
            SupplierPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton = New GridColumn("SUPPLIERPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON", ColumnType.Button, "Error Details >>", 121, PinnedColumnPosition.Right, PermissionType.Deny, True, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This is built the same way as the valid grid, after every invalid column has been
            ' assigned, and it is keyed on the invalid import's SUPPLIERPRICEID.
            SupplierPrice_InvalidImportGrid = New Grid("SupplierPrice_InvalidImportGrid", GetType(SupplierPrice_InvalidImportGrid_Columns), SupplierPrice_InvalidImport.Fields.SUPPLIERPRICEID, PermissionType.Deny, False, False, False, False, False, False, "Supplier Prices", False, Nothing, Nothing, Nothing, False, False)

            ' The tabs appear in list order, valid then invalid. The "Valid" argument matches
            ' ValidTab's Name.
            Tabs = New TabStrip(New List(Of Tab)(New Tab() {
                ValidTab,
                GridTab
                }), "Valid")

            ' This has to run after Tabs is assigned, or the call would be made on Nothing. It is
            ' the one place where the stored configuration is used.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' The tab, tab strip and button properties have public setters, so code outside the class
        ''' can replace the instances the constructor built.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property ValidTab As Tab
        Public Property GridTab As Tab
        Public Property EditExcelImport_SupplierPriceButton As Button
        Public Property CommitImportedRecordsButton As Button

        ''' <summary>
        ''' Both counts start as Nothing, and nothing in this class assigns them. Nothing here
        ''' therefore tells an unset count apart from a real zero.
        ''' </summary>
        Public Property INVALIDROWSCOUNT As Integer? = Nothing
        Public Property VALIDROWSCOUNT As Integer? = Nothing

        Public Property SupplierPrice_ValidImportGrid As Grid
        ''' <summary>
        ''' Every member is Shared, so the structure acts only as a named set of column slots. The
        ''' valid grid is given this type, and the constructor fills each slot before that grid is
        ''' built.
        ''' </summary>
        Friend Structure SupplierPrice_ValidImportGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property SupplierPriceID As GridColumn

            Public Shared Property RowNo As GridColumn
            Public Shared Property PostSeparator9009 As GridColumn
            Public Shared Property SupplierName As GridColumn
            Public Shared Property SupplierQuoteName As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property ProductVolume As GridColumn
            Public Shared Property BatchSize As GridColumn
            Public Shared Property BatchPrice As GridColumn
            Public Shared Property CurrencyCode As GridColumn
        End Structure

        Public Property SupplierPrice_InvalidImportGrid As Grid
        ''' <summary>
        ''' This set mirrors the valid grid's structure, without BatchPrice and with ErrorMessage
        ''' and ViewErrorDetailsButton added. Every instance of the class writes to the same Shared
        ''' slots.
        ''' </summary>
        Friend Structure SupplierPrice_InvalidImportGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ErrorMessage As GridColumn
            Public Shared Property SupplierPriceID As GridColumn

            Public Shared Property RowNo As GridColumn
            Public Shared Property PostSeparator8999 As GridColumn
            Public Shared Property SupplierName As GridColumn
            Public Shared Property SupplierQuoteName As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property ProductVolume As GridColumn
            ''' <summary>
            ''' This column's caption is "Case Size", and the constructor formats it with "n0".
            ''' </summary>
            Public Shared Property BatchSize As GridColumn 'CASESIZE
            Public Shared Property CurrencyCode As GridColumn

            ''' <summary>
            ''' This column is assigned last, just before the invalid grid is constructed.
            ''' </summary>
            Public Shared Property ViewErrorDetailsButton As GridColumn
        End Structure

    End Class
End Namespace
