' Builds every control of a Sage sync screen in one constructor pass: three header labels, seven
' tabs, three action buttons and seven grids, one grid per tab. The configuration is stored first,
' then labels, tabs and buttons are created. Each grid's shared column holders are assigned next,
' and only then is that grid built from the holder's Type, its key field and the "Sage Export"
' security group. A TabStrip is built last from the tabs and receives the stored configuration for
' key handling, so construction order matters. Three public nullable flags start as Nothing.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SageExport.Details
Partial Public Class Fields
    Implements IFields

#Region "Declarations"
    ' Global
    Public AppScreenID As Nullable(Of Integer) = 294
    ''' <summary>
    ''' This flag and the two below start as Nothing, a third state separate from False. In VB an If
    ''' on a Nothing Nullable(Of Boolean) takes the Else branch. Not Nothing is also Nothing, so "If
    ''' Not HasPendingTaskList Then" skips its body too. Code that must treat "unknown" like False
    ''' or True has to test HasValue or use GetValueOrDefault.
    ''' </summary>
    Public HasPendingTaskList As Nullable(Of Boolean) = Nothing
    ''' <summary>
    ''' The constructor below never assigns this flag. HasValue stays False until some caller sets
    ''' it, and a test such as IsAllPending = True yields Nothing rather than False while it is
    ''' unset.
    ''' </summary>
    Public IsAllPending As Nullable(Of Boolean) = Nothing
    ''' <summary>
    ''' Like the two flags above, this is a public instance field. Each Fields object carries its
    ''' own copy, and it is left as Nothing at construction.
    ''' </summary>
    Public IsCriticalError As Nullable(Of Boolean) = Nothing
#End Region

#Region "New"

    ''' <summary>
    ''' Builds all controls in a fixed order. Later steps read values set by earlier ones: _cfg is
    ''' read in the last line, the IsNotQueued column is read by the edit-button column, and every
    ''' column set is read through its Type by the Grid built right after it. Moving a block below
    ''' its consumer would hand that consumer Nothing or an older value. Every call to New reassigns
    ''' the shared column holders, so the most recent construction decides what those shared fields
    ''' hold.
    ''' </summary>
    Public Sub New(ByVal configuration As CloudStreet.WinForms.Base.Configuration)
        ' Stored before anything else because the final step, UseCustomKeyHandlers(_cfg), passes
        ' this value to the TabStrip. If the assignment moved below that call, the TabStrip would
        ' get whatever _cfg held before, which is Nothing on a fresh instance.
        Me._cfg = configuration

        ' HEADER PANEL
        Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False),
                                           .ForeColor = Color.White,
                                           .Caption = "Sage Sync"}

        ' Created with a font and colour but no Caption. Its text stays empty until something
        ' assigns one, so the yellow colour only shows once a caption is set.
        Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False),
                                              .ForeColor = Color.Yellow}

        ' The caption is built once, here, as DisplayName, a space-hyphen-space and UserRole. For
        ' example, a display name "Admin User" with role "Manager" gives "Admin User - Manager".
        ' It is a plain string copy, so later changes to WFSV.CurrentUser do not update it unless
        ' the caption is reset. AutoSize False keeps the label at its assigned size, which lets
        ' TopRight alignment place the text against the label's right edge. Its 8.25 size matches
        ' the usual WinForms default font size.
        Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                              .AutoSize = False,
                                              .Font = StyleHelper.GetFont(8.25F, False, False),
                                              .ForeColor = Color.White,
                                              .TextAlignment = ContentAlignment.TopRight}

        ' TABS
        Me.Sage_ExportCustomerTab = New Tab() With {.Name = "Sage_ExportCustomer",
                                        .Caption = "Customers"}
        ' The security group is set in a separate statement because a VB object initializer can
        ' only assign direct members of the new object, not a nested member like
        ' ControlPermissions.SecurityGroup. The same pattern repeats for every tab and button
        ' below. All seven tabs and all three buttons use the same group string, so changing the
        ' group means changing each of these lines.
        Me.Sage_ExportCustomerTab.ControlPermissions.SecurityGroup = "Sage Export"

        ' Tab Names follow the Sage_Export entity names while Captions are the short labels the
        ' user sees. A Name of this form is what the TabStrip at the end uses to choose its
        ' starting tab, so a Name must stay in step with any string that refers to it.
        Me.Sage_ExportSupplierTab = New Tab() With {.Name = "Sage_ExportSupplier",
                                          .Caption = "Suppliers"}
        Me.Sage_ExportSupplierTab.ControlPermissions.SecurityGroup = "Sage Export"

        ' Named after the sales-invoice entity but captioned "Sales". The Name, not the Caption,
        ' is the identifier, so renaming the caption has no effect on references by name.
        Me.Sage_ExportSalesInvoiceTab = New Tab() With {.Name = "Sage_ExportSalesInvoice",
                                             .Caption = "Sales"}
        Me.Sage_ExportSalesInvoiceTab.ControlPermissions.SecurityGroup = "Sage Export"

        ' The Receipts tab carries the client-receipt entity name, matching the
        ' Sage_ExportClientReceipt grid built further down.
        Me.Sage_ExportClientReceiptTab = New Tab() With {.Name = "Sage_ExportClientReceipt",
                                                   .Caption = "Receipts"}
        Me.Sage_ExportClientReceiptTab.ControlPermissions.SecurityGroup = "Sage Export"

        ' Captioned "Purchases" although its Name and grid follow the supplier-invoice entity.
        ' Searching for "Purchases" in code finds only this caption.
        Me.Sage_ExportSupplierInvoiceTab = New Tab() With {.Name = "Sage_ExportSupplierInvoice",
                                                     .Caption = "Purchases"}
        Me.Sage_ExportSupplierInvoiceTab.ControlPermissions.SecurityGroup = "Sage Export"


        ' Journal tab, paired with the Sage_ExportJournal grid. Its Name and Caption differ only
        ' in wording.
        Me.Sage_ExportJournalTab = New Tab() With {.Name = "Sage_ExportJournal",
                                             .Caption = "Journal Entries"}
        Me.Sage_ExportJournalTab.ControlPermissions.SecurityGroup = "Sage Export"

        ' Unlike the other six tabs, its Name is not an entity name. The grid it pairs with is
        ' built from EventLog_Sage, so "EventLog" here does not match that entity name.
        Me.EventLogTab = New Tab() With {.Name = "EventLog",
                                   .Caption = "Event Log"}
        Me.EventLogTab.ControlPermissions.SecurityGroup = "Sage Export"


        ' INFO BUTTONS
        Me.QuickSyncButton = New Button() With {.Caption = "&Quick Sync",
                                                .Name = "QuickSync",
                                                .Height = 29,
                                                .IsDataAction = True}

        ' All three buttons are built the same way: Name without the ampersand, a fixed Height of
        ' 29, IsDataAction True, and the shared "Sage Export" group set afterwards. In the
        ' WinForms caption convention the ampersand marks the next letter as the mnemonic, which
        ' gives Q here.
        Me.QuickSyncButton.ControlPermissions.SecurityGroup = "Sage Export"

        ' The ampersand falls before the second letter, so the mnemonic is U rather than F. That
        ' keeps it distinct from Q on Quick Sync and X on Export To Sage.
        Me.FullSyncButton = New Button() With {.Caption = "F&ull Sync",
                                               .Name = "FullSync",
                                               .Height = 29,
                                               .IsDataAction = True}

        Me.FullSyncButton.ControlPermissions.SecurityGroup = "Sage Export"

        ' The mnemonic is X, taken from the ampersand inside "Export". The three buttons therefore
        ' use three different access letters.
        Me.ExportToSageButton = New Button() With {.Caption = "E&xport To Sage",
                                                   .Name = "ExportToSage",
                                                   .Height = 29,
                                                   .IsDataAction = True}

        ' Same security group as the tabs, so a user outside "Sage Export" is governed by one
        ' permission setting for tabs, buttons and secured columns alike.
        Me.ExportToSageButton.ControlPermissions.SecurityGroup = "Sage Export"

        ' GRIDS
        ' Sage_ExportCustomer (Customers) Grid
        Sage_ExportCustomerGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Every grid opens with the same six columns, this and the ones around it. They are named
        ' by string literals rather than an entity Fields constant, with no caption,
        ' PermissionType.None and no security group. A rename has to touch the literal in all
        ' seven grids. GridColumn takes 25 positional arguments: name first, ColumnType second,
        ' caption third, PinnedColumnPosition fifth, PermissionType sixth, security group
        ' fourteenth, alignment nineteenth, two format strings twenty-third and twenty-fourth. The
        ' slot order is easy to misalign when editing.
        Sage_ExportCustomerGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from its five siblings in two places: 21 in the fourth slot and
        ' PinnedColumnPosition.Left. A Telerik column pinned left stays in view while the rest of
        ' the grid scrolls horizontally. The same pinned column appears in each of the seven
        ' grids.
        Sage_ExportCustomerGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The key column, named by the entity's ID constant and typed Numeric. The same constant
        ' is passed as the third argument of the Grid built below, so the two must name the same
        ' field.
        Sage_ExportCustomerGrid_Columns.ID = New GridColumn(Sage_ExportCustomer.Fields.ID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' First visible column. Text columns like this put their number in the eleventh slot and
        ' leave the fourth as Nothing. The columns with format strings further down do the
        ' reverse, with a number in the fourth slot and Nothing in the eleventh. That pattern
        ' holds for every column in this constructor.
        Sage_ExportCustomerGrid_Columns.ACCOUNT_REF = New GridColumn(Sage_ExportCustomer.Fields.ACCOUNT_REF, ColumnType.String, "Sage Ref", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' From here on each visible column pairs PermissionType.Secured with the "Sage Export"
        ' group in the fourteenth slot, while the bookkeeping columns above use None with no
        ' group.
        Sage_ExportCustomerGrid_Columns.NAME = New GridColumn(Sage_ExportCustomer.Fields.NAME, ColumnType.String, "Name", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.ADDRESS_1 = New GridColumn(Sage_ExportCustomer.Fields.ADDRESS_1, ColumnType.String, "Street 1", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.ADDRESS_2 = New GridColumn(Sage_ExportCustomer.Fields.ADDRESS_2, ColumnType.String, "Street 2", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The five ADDRESS fields are numbered but captioned by role: 1 and 2 are "Street 1" and
        ' "Street 2", 3 is "Town", 4 is "County", 5 is "Post Code". The supplier grid repeats the
        ' same mapping. Changing one caption means changing both grids to keep them alike.
        Sage_ExportCustomerGrid_Columns.ADDRESS_3 = New GridColumn(Sage_ExportCustomer.Fields.ADDRESS_3, ColumnType.String, "Town", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.ADDRESS_4 = New GridColumn(Sage_ExportCustomer.Fields.ADDRESS_4, ColumnType.String, "County", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.ADDRESS_5 = New GridColumn(Sage_ExportCustomer.Fields.ADDRESS_5, ColumnType.String, "Post Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Contact, telephone and fax columns all carry 30 in the eleventh slot, where the name and
        ' address columns carry 60.
        Sage_ExportCustomerGrid_Columns.CONTACT_NAME = New GridColumn(Sage_ExportCustomer.Fields.CONTACT_NAME, ColumnType.String, "Contact Name", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.TELEPHONE = New GridColumn(Sage_ExportCustomer.Fields.TELEPHONE, ColumnType.String, "Telephone", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportCustomerGrid_Columns.FAX = New GridColumn(Sage_ExportCustomer.Fields.FAX, ColumnType.String, "Fax", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Uses a different header and number slot from its neighbours. vbCrLf splits the header
        ' across two lines, "Credit" over "Limit". The first format, "#####,###,###,###,##0.###",
        ' groups thousands and keeps up to three decimals, so 1234567.8912 shows as
        ' "1,234,567.891" and 5 as "5". The second, "g3", keeps three significant digits, so
        ' 0.8537 gives "0.854" and 1234.5 gives "1.23E+03". Right alignment matches the other
        ' numeric columns.
        Sage_ExportCustomerGrid_Columns.CREDIT_LIMIT = New GridColumn(Sage_ExportCustomer.Fields.CREDIT_LIMIT, ColumnType.Numeric, "Credit" & vbCrLf & "Limit", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Another two-line header built with vbCrLf: "VAT" above "Number". The supplier grid has
        ' an identical column.
        Sage_ExportCustomerGrid_Columns.VAT_REG_NUMBER = New GridColumn(Sage_ExportCustomer.Fields.VAT_REG_NUMBER, ColumnType.String, "VAT" & vbCrLf & "Number", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Customers carry a default nominal code. The supplier grid has no such column and shows a
        ' default tax code in its place.
        Sage_ExportCustomerGrid_Columns.DEF_NOM_CODE = New GridColumn(Sage_ExportCustomer.Fields.DEF_NOM_CODE, ColumnType.String, "Nominal" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid gets the holder's Type rather than column objects, so the columns it can reach
        ' are the Shared fields of that class, which are assigned just above. The third argument
        ' names the key field and must match the ID column. The seventh argument is False here and
        ' in five other grids; only the event-log grid passes True.
        Me.Sage_ExportCustomerGrid = New Grid("Sage_ExportCustomerGrid", GetType(Sage_ExportCustomerGrid_Columns), Sage_ExportCustomer.Fields.ID, PermissionType.View, False, False, False, False, False, False, "Sage Export", False, Nothing, Nothing, Nothing, False, False)

        ' Sage_ExportSupplier (Suppliers) Grid
        Sage_ExportSupplierGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same six bookkeeping columns as the customer grid, assigned into the supplier holder.
        ' The two sets are separate Shared fields, so changing one grid's bookkeeping column does
        ' not change the other's.
        Sage_ExportSupplierGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Key column for suppliers. It pairs with Sage_ExportSupplier.Fields.ID passed to the Grid
        ' below, so both need updating together.
        Sage_ExportSupplierGrid_Columns.ID = New GridColumn(Sage_ExportSupplier.Fields.ID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.ACCOUNT_REF = New GridColumn(Sage_ExportSupplier.Fields.ACCOUNT_REF, ColumnType.String, "Sage Ref", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.NAME = New GridColumn(Sage_ExportSupplier.Fields.NAME, ColumnType.String, "Name", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.ADDRESS_1 = New GridColumn(Sage_ExportSupplier.Fields.ADDRESS_1, ColumnType.String, "Street 1", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.ADDRESS_2 = New GridColumn(Sage_ExportSupplier.Fields.ADDRESS_2, ColumnType.String, "Street 2", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.ADDRESS_3 = New GridColumn(Sage_ExportSupplier.Fields.ADDRESS_3, ColumnType.String, "Town", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.ADDRESS_4 = New GridColumn(Sage_ExportSupplier.Fields.ADDRESS_4, ColumnType.String, "County", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.ADDRESS_5 = New GridColumn(Sage_ExportSupplier.Fields.ADDRESS_5, ColumnType.String, "Post Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.CONTACT_NAME = New GridColumn(Sage_ExportSupplier.Fields.CONTACT_NAME, ColumnType.String, "Contact Name", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.TELEPHONE = New GridColumn(Sage_ExportSupplier.Fields.TELEPHONE, ColumnType.String, "Telephone", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.FAX = New GridColumn(Sage_ExportSupplier.Fields.FAX, ColumnType.String, "Fax", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Built exactly like the customer VAT column: String type, two-line header, 30 in the
        ' eleventh slot, secured.
        Sage_ExportSupplierGrid_Columns.VAT_REG_NUMBER = New GridColumn(Sage_ExportSupplier.Fields.VAT_REG_NUMBER, ColumnType.String, "VAT" & vbCrLf & "Number", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Holds 3 in the eleventh slot, the smallest text value in this grid. The receipts grid
        ' stores its own tax code as text with 1. The sales, purchases and receipt tax-code
        ' columns each differ in type or slot.
        Sage_ExportSupplierGrid_Columns.DEF_TAX_CODE = New GridColumn(Sage_ExportSupplier.Fields.DEF_TAX_CODE, ColumnType.String, "Tax" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 3, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The four bank columns follow the address block and appear only in the supplier grid.
        ' They are plain secured text columns with values of 60, 60, 10 and 60 in the eleventh
        ' slot.
        Sage_ExportSupplierGrid_Columns.BANK_NAME = New GridColumn(Sage_ExportSupplier.Fields.BANK_NAME, ColumnType.String, "Bank Name", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.BANK_ADDRESS_1 = New GridColumn(Sage_ExportSupplier.Fields.BANK_ADDRESS_1, ColumnType.String, "Bank Address", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The sort code is kept as text, not Numeric, so a leading zero in a value such as
        ' "01-02-03" is preserved as typed.
        Sage_ExportSupplierGrid_Columns.BANK_SORT_CODE = New GridColumn(Sage_ExportSupplier.Fields.BANK_SORT_CODE, ColumnType.String, "Sort Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 10, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierGrid_Columns.BANK_ACCOUNT_NUMBER = New GridColumn(Sage_ExportSupplier.Fields.BANK_ACCOUNT_NUMBER, ColumnType.String, "Account Number", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the text columns around it, CURRENCY is Numeric with "n0" in both format slots.
        ' n0 groups thousands and shows no decimals, so 1234.6 appears as "1,235". A code held as
        ' a number is shown with grouping once it reaches four digits.
        Sage_ExportSupplierGrid_Columns.CURRENCY = New GridColumn(Sage_ExportSupplier.Fields.CURRENCY, ColumnType.Numeric, "Currency", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' Built like the customer grid, with the supplier holder's Type, the supplier ID key and
        ' all other flags identical.
        Me.Sage_ExportSupplierGrid = New Grid("Sage_ExportSupplierGrid", GetType(Sage_ExportSupplierGrid_Columns), Sage_ExportSupplier.Fields.ID, PermissionType.View, False, False, False, False, False, False, "Sage Export", False, Nothing, Nothing, Nothing, False, False)

        ' Sage_ExportSalesInvoice (Sales) Grid
        Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same six bookkeeping columns again, this time for sales invoices. Each of the seven
        ' holders is filled with its own fresh GridColumn objects.
        Sage_ExportSalesInvoiceGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSalesInvoiceGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Key column for sales invoices. It must name the same field as the Grid's third argument
        ' further down.
        Sage_ExportSalesInvoiceGrid_Columns.ID = New GridColumn(Sage_ExportSalesInvoice.Fields.ID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TYPE is Numeric with "n0", so a value of 3 shows as "3" and a value of 1000 as "1,000".
        ' Right alignment is paired with the numeric format here, as in every numeric column in
        ' this file.
        Sage_ExportSalesInvoiceGrid_Columns.TYPE = New GridColumn(Sage_ExportSalesInvoice.Fields.TYPE, ColumnType.Numeric, "Type", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Captioned "A/C" where the customer and supplier grids say "Sage Ref", although all three
        ' use an ACCOUNT_REF field with 8 in the eleventh slot.
        Sage_ExportSalesInvoiceGrid_Columns.ACCOUNT_REF = New GridColumn(Sage_ExportSalesInvoice.Fields.ACCOUNT_REF, ColumnType.String, "A/C", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSalesInvoiceGrid_Columns.INV_REF = New GridColumn(Sage_ExportSalesInvoice.Fields.INV_REF, ColumnType.String, "Invoice No", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "c2" is the currency format with two decimals and follows the current culture. Under
        ' en-GB, 1234.5 shows as "£1,234.50" and -3 as "-£3.00". The same format is used for every
        ' amount column in the sales, receipts, purchases and journal grids.
        Sage_ExportSalesInvoiceGrid_Columns.NET_AMOUNT = New GridColumn(Sage_ExportSalesInvoice.Fields.NET_AMOUNT, ColumnType.Numeric, "Amount", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Declared as ColumnType.String while carrying a date pattern in both format slots. "dd
        ' MMM yyyy" gives a two-digit day, the abbreviated month name and a four-digit year with
        ' no time part. The member is named SaleDate while the field constant is SALEDATE, so the
        ' holder member and the field constant differ in case.
        Sage_ExportSalesInvoiceGrid_Columns.SaleDate = New GridColumn(Sage_ExportSalesInvoice.Fields.SALEDATE, ColumnType.String, "Date", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Sage_ExportSalesInvoiceGrid_Columns.DETAILS = New GridColumn(Sage_ExportSalesInvoice.Fields.DETAILS, ColumnType.String, "Details", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Department number is Numeric with "n0", so 12 shows as "12". The receipts grid has a
        ' column built the same way.
        Sage_ExportSalesInvoiceGrid_Columns.DEPT_NUMBER = New GridColumn(Sage_ExportSalesInvoice.Fields.DEPT_NUMBER, ColumnType.Numeric, "Dept" & vbCrLf & "No", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Numeric in this grid with "n0" and a 60 in the fourth slot, whereas the receipts grid
        ' builds its TAX_CODE as a String column. Code comparing the two must allow for one being
        ' a number and the other text.
        Sage_ExportSalesInvoiceGrid_Columns.TAX_CODE = New GridColumn(Sage_ExportSalesInvoice.Fields.TAX_CODE, ColumnType.Numeric, "Tax" & vbCrLf & "Code", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Nominal code is text with 8 in the eleventh slot, the same as the customer default
        ' nominal code and the purchases NOMINAL_CODE.
        Sage_ExportSalesInvoiceGrid_Columns.NOMINAL_CODE = New GridColumn(Sage_ExportSalesInvoice.Fields.NOMINAL_CODE, ColumnType.String, "Nominal" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Sales grid, keyed on the sales-invoice ID, with the same flag pattern as the customer
        ' and supplier grids.
        Me.Sage_ExportSalesInvoiceGrid = New Grid("Sage_ExportSalesInvoiceGrid", GetType(Sage_ExportSalesInvoiceGrid_Columns), Sage_ExportSalesInvoice.Fields.ID, PermissionType.View, False, False, False, False, False, False, "Sage Export", False, Nothing, Nothing, Nothing, False, False)

        ' Sage_ExportClientReceipt (Receipts) Grid
        Sage_ExportClientReceiptGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Bookkeeping columns for the receipts grid, identical in every argument to those of the
        ' other grids.
        Sage_ExportClientReceiptGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportClientReceiptGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportClientReceiptGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportClientReceiptGrid_Columns.ID = New GridColumn(Sage_ExportClientReceipt.Fields.ID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TYPE again Numeric with "n0" and right-aligned, the same as in the sales, purchases and
        ' journal grids.
        Sage_ExportClientReceiptGrid_Columns.TYPE = New GridColumn(Sage_ExportClientReceipt.Fields.TYPE, ColumnType.Numeric, "Type", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Sage_ExportClientReceiptGrid_Columns.ACCOUNT_REF = New GridColumn(Sage_ExportClientReceipt.Fields.ACCOUNT_REF, ColumnType.String, "A/C", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportClientReceiptGrid_Columns.INV_REF = New GridColumn(Sage_ExportClientReceipt.Fields.INV_REF, ColumnType.String, "Invoice No", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Receipts show both the invoice reference and their own INTERNAL_REF, captioned "Receipt
        ' No". Both are text with 30 in the eleventh slot.
        Sage_ExportClientReceiptGrid_Columns.INTERNAL_REF = New GridColumn(Sage_ExportClientReceipt.Fields.INTERNAL_REF, ColumnType.String, "Receipt No", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportClientReceiptGrid_Columns.NET_AMOUNT = New GridColumn(Sage_ExportClientReceipt.Fields.NET_AMOUNT, ColumnType.Numeric, "Amount", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Unlike the sales and purchase dates, this pattern includes time. "dd MMM yyyy HH:mm"
        ' adds hours and minutes on a 24-hour clock, so a quarter past three in the afternoon
        ' shows as "15:15" after the date. The fourth slot is 140 rather than 90, matching the
        ' other date-time columns in the journal and event-log grids.
        Sage_ExportClientReceiptGrid_Columns.ReceiptDate = New GridColumn(Sage_ExportClientReceipt.Fields.RECEIPTDATE, ColumnType.String, "Date", 140, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Sage_ExportClientReceiptGrid_Columns.DEPT_NUMBER = New GridColumn(Sage_ExportClientReceipt.Fields.DEPT_NUMBER, ColumnType.Numeric, "Dept" & vbCrLf & "No", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' TAX_CODE here is a String with 1 in the eleventh slot and left alignment. In the sales
        ' and purchases grids the same field name is Numeric with "n0" and right alignment.
        Sage_ExportClientReceiptGrid_Columns.TAX_CODE = New GridColumn(Sage_ExportClientReceipt.Fields.TAX_CODE, ColumnType.String, "Tax" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 1, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Bank code is text with 4 in the eleventh slot. The journal grid builds its BANK_CODE the
        ' same way, apart from a single-line header.
        Sage_ExportClientReceiptGrid_Columns.BANK_CODE = New GridColumn(Sage_ExportClientReceipt.Fields.BANK_CODE, ColumnType.String, "Bank" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 4, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Details uses 60 in the eleventh slot, the same as sales and purchases. Only the journal
        ' grid gives its DETAILS column 49.
        Sage_ExportClientReceiptGrid_Columns.DETAILS = New GridColumn(Sage_ExportClientReceipt.Fields.DETAILS, ColumnType.String, "Details", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Receipts grid, keyed on the client-receipt ID. The holder's columns must all be set
        ' above this line.
        Me.Sage_ExportClientReceiptGrid = New Grid("Sage_ExportClientReceiptGrid", GetType(Sage_ExportClientReceiptGrid_Columns), Sage_ExportClientReceipt.Fields.ID, PermissionType.View, False, False, False, False, False, False, "Sage Export", False, Nothing, Nothing, Nothing, False, False)

        ' Sage_ExportSupplierInvoice (Purchases) Grid
        Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Bookkeeping columns for purchases, built the same way as in the other grids.
        Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.ID = New GridColumn(Sage_ExportSupplierInvoice.Fields.ID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.TYPE = New GridColumn(Sage_ExportSupplierInvoice.Fields.TYPE, ColumnType.Numeric, "Type", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.ACCOUNT_REF = New GridColumn(Sage_ExportSupplierInvoice.Fields.ACCOUNT_REF, ColumnType.String, "A/C", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportSupplierInvoiceGrid_Columns.INV_REF = New GridColumn(Sage_ExportSupplierInvoice.Fields.INV_REF, ColumnType.String, "Invoice No", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 30, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Captioned "Net Amount" here where the sales, receipt and journal grids say "Amount".
        ' Format "c2" is culture-dependent, as in those grids.
        Sage_ExportSupplierInvoiceGrid_Columns.NET_AMOUNT = New GridColumn(Sage_ExportSupplierInvoice.Fields.NET_AMOUNT, ColumnType.Numeric, "Net Amount", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' Not currency-formatted, so no symbol appears. "#####,###,###,###,##0.00" always shows
        ' two decimals, so 1234.5 gives "1,234.50" and 0.5 gives "0.50", since the 0 before the
        ' point keeps a leading zero. The second format "n2" gives the same "1,234.50" with
        ' culture separators.
        Sage_ExportSupplierInvoiceGrid_Columns.FOREIGN_NET_AMOUNT = New GridColumn(Sage_ExportSupplierInvoice.Fields.FOREIGN_NET_AMOUNT, ColumnType.Numeric, "Foreign" & vbCrLf & "Amount", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        ' Same date-only pattern and 90 in the fourth slot as the sales date. It is String-typed
        ' like every date column in this constructor.
        Sage_ExportSupplierInvoiceGrid_Columns.InvoiceDate = New GridColumn(Sage_ExportSupplierInvoice.Fields.INVOICEDATE, ColumnType.String, "Date", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' Same pair of formats as the customer credit limit. "#####,###,###,###,##0.###" shows up
        ' to three decimals, so 1.23456 gives "1.235". "g3" keeps three significant digits, so
        ' 0.8537 gives "0.854" and 1234.5 gives "1.23E+03".
        Sage_ExportSupplierInvoiceGrid_Columns.FOREIGN_RATE = New GridColumn(Sage_ExportSupplierInvoice.Fields.FOREIGN_RATE, ColumnType.Numeric, "Exchange" & vbCrLf & "Rate", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Numeric with "n0" like the supplier CURRENCY column, but its header reads "Currency"
        ' over "Code" via vbCrLf, where the supplier grid says only "Currency".
        Sage_ExportSupplierInvoiceGrid_Columns.CURRENCY = New GridColumn(Sage_ExportSupplierInvoice.Fields.CURRENCY, ColumnType.Numeric, "Currency" & vbCrLf & "Code", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Numeric tax code with "n0" and right alignment, matching the sales grid rather than the
        ' text tax code of the receipts grid.
        Sage_ExportSupplierInvoiceGrid_Columns.TAX_CODE = New GridColumn(Sage_ExportSupplierInvoice.Fields.TAX_CODE, ColumnType.Numeric, "Tax" & vbCrLf & "Code", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Nominal code stored as text with 8 in the eleventh slot, the same as the sales
        ' NOMINAL_CODE.
        Sage_ExportSupplierInvoiceGrid_Columns.NOMINAL_CODE = New GridColumn(Sage_ExportSupplierInvoice.Fields.NOMINAL_CODE, ColumnType.String, "Nominal" & vbCrLf & "Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 8, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Details column for purchases, text with 60 in the eleventh slot.
        Sage_ExportSupplierInvoiceGrid_Columns.DETAILS = New GridColumn(Sage_ExportSupplierInvoice.Fields.DETAILS, ColumnType.String, "Details", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 60, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Purchases grid, built from the supplier-invoice holder and keyed on its ID.
        Me.Sage_ExportSupplierInvoiceGrid = New Grid("Sage_ExportSupplierInvoiceGrid", GetType(Sage_ExportSupplierInvoiceGrid_Columns), Sage_ExportSupplierInvoice.Fields.ID, PermissionType.View, False, False, False, False, False, False, "Sage Export", False, Nothing, Nothing, Nothing, False, False)

        ' Sage_ExportJournal (Journal Entries) Grid
        Sage_ExportJournalGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Bookkeeping columns for the journal grid, identical to those of the other grids.
        Sage_ExportJournalGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportJournalGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportJournalGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportJournalGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportJournalGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Sage_ExportJournalGrid_Columns.ID = New GridColumn(Sage_ExportJournal.Fields.ID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Journal TYPE is Numeric with "n0", as in the sales, receipt and purchase grids.
        Sage_ExportJournalGrid_Columns.TYPE = New GridColumn(Sage_ExportJournal.Fields.TYPE, ColumnType.Numeric, "Type", 60, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Unlike the receipts bank code, the header here is single-line, "Bank Code", with no
        ' vbCrLf. The text value 4 in the eleventh slot is the same.
        Sage_ExportJournalGrid_Columns.BANK_CODE = New GridColumn(Sage_ExportJournal.Fields.BANK_CODE, ColumnType.String, "Bank Code", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 4, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Date and time with "dd MMM yyyy HH:mm", like the receipt date, using 140 in the fourth
        ' slot.
        Sage_ExportJournalGrid_Columns.JournalDate = New GridColumn(Sage_ExportJournal.Fields.JOURNALDATE, ColumnType.String, "Date", 140, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' Amount formatted with "c2", the same as the other amount columns.
        Sage_ExportJournalGrid_Columns.NET_AMOUNT = New GridColumn(Sage_ExportJournal.Fields.NET_AMOUNT, ColumnType.Numeric, "Amount", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' The only DETAILS column with 49 in the eleventh slot. The sales, receipts and purchases
        ' grids all use 60.
        Sage_ExportJournalGrid_Columns.DETAILS = New GridColumn(Sage_ExportJournal.Fields.DETAILS, ColumnType.String, "Details", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 49, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Journal grid, keyed on the journal entity's ID.
        Me.Sage_ExportJournalGrid = New Grid("Sage_ExportJournalGrid", GetType(Sage_ExportJournalGrid_Columns), Sage_ExportJournal.Fields.ID, PermissionType.View, False, False, False, False, False, False, "Sage Export", False, Nothing, Nothing, Nothing, False, False)

        ' EventLog_Sage (Event Log) Grid
        EventLog_SageGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The event-log grid still receives all six bookkeeping columns, with arguments identical
        ' to the entity grids.
        EventLog_SageGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_SageGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_SageGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_SageGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_SageGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Key column here is EventLogID, not ID. The Grid below takes
        ' EventLog_Sage.Fields.EVENTLOGID as its key, and the two must stay the same field.
        EventLog_SageGrid_Columns.EventLogID = New GridColumn(EventLog_Sage.Fields.EVENTLOGID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only Bool column in the file. It is also passed as the last argument of the
        ' edit-button column below, so it must be assigned before that line runs. Moved lower, it
        ' would hand the button Nothing instead of this column.
        EventLog_SageGrid_Columns.IsNotQueued = New GridColumn(EventLog_Sage.Fields.ISNOTQUEUED, ColumnType.Bool, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Numeric with no caption, PermissionType.None and no group, which puts it with the
        ' bookkeeping columns rather than the secured, captioned ones.
        EventLog_SageGrid_Columns.TrafficLightID = New GridColumn(EventLog_Sage.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Job name with 200 in the eleventh slot, the largest such value in the file. Username has
        ' 100 and schedule names 50.
        EventLog_SageGrid_Columns.JobDisplayName = New GridColumn(EventLog_Sage.Fields.JOBDISPLAYNAME, ColumnType.String, "Job", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 200, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Start and end times both use "dd MMM yyyy HH:mm" with 140 in the fourth slot and centred
        ' alignment, like the receipt and journal dates.
        EventLog_SageGrid_Columns.StartLocalDateTime = New GridColumn(EventLog_Sage.Fields.STARTLOCALDATETIME, ColumnType.String, "Start Date/Time", 140, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        EventLog_SageGrid_Columns.EndLocalDateTime = New GridColumn(EventLog_Sage.Fields.ENDLOCALDATETIME, ColumnType.String, "End Date/Time", 140, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' "#####,###,###,###,##0.#" shows at most one decimal, so 12.34 seconds gives "12.3" and 4
        ' gives "4". "g1" keeps one significant digit, so 7.6 gives "8" and 12.34 gives "1E+01".
        ' The header reads "Duration" over "(secs)".
        EventLog_SageGrid_Columns.EventSeconds = New GridColumn(EventLog_Sage.Fields.EVENTSECONDS, ColumnType.Numeric, "Duration" & vbCrLf & "(secs)", 90, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)
        ' Status name is text with 55 in the eleventh slot, secured under "Sage Export".
        EventLog_SageGrid_Columns.CompositeEventStatusName = New GridColumn(EventLog_Sage.Fields.COMPOSITEEVENTSTATUSNAME, ColumnType.String, "Event Status", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 55, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Username is a text column with 100 in the eleventh slot.
        EventLog_SageGrid_Columns.UserName = New GridColumn(EventLog_Sage.Fields.USERNAME, ColumnType.String, "Username", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 100, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Schedule name and scheduler name both use 50, while the schedule time between them uses
        ' the same date-time pattern as the start and end columns.
        EventLog_SageGrid_Columns.ScheduleName = New GridColumn(EventLog_Sage.Fields.SCHEDULENAME, ColumnType.String, "Schedule", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_SageGrid_Columns.ScheduleDateTime = New GridColumn(EventLog_Sage.Fields.SCHEDULEDATETIME, ColumnType.String, "Schedule Date/Time", 140, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        EventLog_SageGrid_Columns.SchedulerName = New GridColumn(EventLog_Sage.Fields.SCHEDULERNAME, ColumnType.String, "Scheduler", Nothing, PinnedColumnPosition.None, PermissionType.Secured, False, False, False, False, 50, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only Button column. It is named by a literal that joins grid and column names in
        ' upper case, with caption ">>" and 29 in the fourth slot. It is pinned right, so it stays
        ' at the right edge while the grid scrolls horizontally, mirroring the left-pinned error
        ' button. It is the only column with PermissionType.View and the only one with True in the
        ' seventh slot. Its last argument is the IsNotQueued column object assigned above.
        EventLog_SageGrid_Columns.EditEventLogButton = New GridColumn("EVENTLOG_SAGEGRID_EDITEVENTLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.View, True, False, False, False, Nothing, Nothing, Nothing, "Sage Export", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, EventLog_SageGrid_Columns.IsNotQueued)

        ' Keyed on EVENTLOGID, and the only grid with True as its seventh argument. All other
        ' flags and the security group match the six entity grids.
        Me.EventLog_SageGrid = New Grid("EventLog_SageGrid", GetType(EventLog_SageGrid_Columns), EventLog_Sage.Fields.EVENTLOGID, PermissionType.View, False, False, True, False, False, False, "Sage Export", False, Nothing, Nothing, Nothing, False, False)

        ' The list order fixes the order in which the seven tabs reach the TabStrip. The second
        ' argument "Sage_ExportCustomer" matches the Name of the Customers tab, not its caption
        ' "Customers". Renaming that tab's Name without changing this string would leave the
        ' TabStrip with an unmatched tab name.
        Me.Tabs = New TabStrip(New List(Of Tab)({Sage_ExportCustomerTab,
                                                 Sage_ExportSupplierTab,
                                                 Sage_ExportSalesInvoiceTab,
                                                 Sage_ExportClientReceiptTab,
                                                 Sage_ExportSupplierInvoiceTab,
                                                 Sage_ExportJournalTab,
                                                 EventLogTab}), "Sage_ExportCustomer")
        ' Called after the TabStrip exists and holds all seven tabs. Called earlier, there would
        ' be no strip to call it on.
        Me.Tabs.ShowTabNav()
        ' Passes the configuration stored in the first line of the constructor, which is why _cfg
        ' is assigned before anything else.
        Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#End Region

#If False Then ' repeat: Tabs is declared in Fields.vb; [Shared].Fields names no type and nothing uses it
    Public SharedFields As [Shared].Fields

    Public Tabs As TabStrip
#End If

End Class

#Region "Grid Columns"
#If False Then ' repeat: the column sets are the Friend Structures of Fields.CustomerSupplierSalesInvoiceGridColumns.vb, Fields.ReceiptSupplierInvoiceJournalGridColumns.vb and SageExport_Fields.vb (BusinessLogic reads them), the grids the properties of Fields.vb
Partial Public Class Fields

    ' Sage_ExportCustomerGrid_Columns
    Private Class Sage_ExportCustomerGrid_Columns

        Public Shared COLUMN_ISVALID As GridColumn
        Public Shared COLUMN_HASCHANGED As GridColumn
        Public Shared COLUMN_ISDELETED As GridColumn
        Public Shared COLUMN_ERRORFLAG As GridColumn
        Public Shared COLUMN_ERRORBUTTON As GridColumn
        Public Shared COLUMN_ERRORTEXT As GridColumn
        Public Shared ID As GridColumn
        Public Shared ACCOUNT_REF As GridColumn
        Public Shared NAME As GridColumn
        Public Shared ADDRESS_1 As GridColumn
        Public Shared ADDRESS_2 As GridColumn
        Public Shared ADDRESS_3 As GridColumn
        Public Shared ADDRESS_4 As GridColumn
        Public Shared ADDRESS_5 As GridColumn
        Public Shared CONTACT_NAME As GridColumn
        Public Shared TELEPHONE As GridColumn
        Public Shared FAX As GridColumn
        Public Shared CREDIT_LIMIT As GridColumn
        Public Shared VAT_REG_NUMBER As GridColumn
        Public Shared DEF_NOM_CODE As GridColumn

    End Class
    Public Shared Sage_ExportCustomerGrid As Grid

    ' Sage_ExportSupplierGrid_Columns
    Private Class Sage_ExportSupplierGrid_Columns

        Public Shared COLUMN_ISVALID As GridColumn
        Public Shared COLUMN_HASCHANGED As GridColumn
        Public Shared COLUMN_ISDELETED As GridColumn
        Public Shared COLUMN_ERRORFLAG As GridColumn
        Public Shared COLUMN_ERRORBUTTON As GridColumn
        Public Shared COLUMN_ERRORTEXT As GridColumn
        Public Shared ID As GridColumn
        Public Shared ACCOUNT_REF As GridColumn
        Public Shared NAME As GridColumn
        Public Shared ADDRESS_1 As GridColumn
        Public Shared ADDRESS_2 As GridColumn
        Public Shared ADDRESS_3 As GridColumn
        Public Shared ADDRESS_4 As GridColumn
        Public Shared ADDRESS_5 As GridColumn
        Public Shared CONTACT_NAME As GridColumn
        Public Shared TELEPHONE As GridColumn
        Public Shared FAX As GridColumn
        Public Shared VAT_REG_NUMBER As GridColumn
        Public Shared DEF_TAX_CODE As GridColumn
        Public Shared BANK_NAME As GridColumn
        Public Shared BANK_ADDRESS_1 As GridColumn
        Public Shared BANK_SORT_CODE As GridColumn
        Public Shared BANK_ACCOUNT_NUMBER As GridColumn
        Public Shared CURRENCY As GridColumn

    End Class
    Public Shared Sage_ExportSupplierGrid As Grid

    ' Sage_ExportSalesInvoiceGrid_Columns
    Private Class Sage_ExportSalesInvoiceGrid_Columns

        Public Shared COLUMN_ISVALID As GridColumn
        Public Shared COLUMN_HASCHANGED As GridColumn
        Public Shared COLUMN_ISDELETED As GridColumn
        Public Shared COLUMN_ERRORFLAG As GridColumn
        Public Shared COLUMN_ERRORBUTTON As GridColumn
        Public Shared COLUMN_ERRORTEXT As GridColumn
        Public Shared ID As GridColumn
        Public Shared TYPE As GridColumn
        Public Shared ACCOUNT_REF As GridColumn
        Public Shared INV_REF As GridColumn
        Public Shared NET_AMOUNT As GridColumn
        Public Shared SaleDate As GridColumn
        Public Shared DETAILS As GridColumn
        Public Shared DEPT_NUMBER As GridColumn
        Public Shared TAX_CODE As GridColumn
        Public Shared NOMINAL_CODE As GridColumn

    End Class
    Public Shared Sage_ExportSalesInvoiceGrid As Grid

    ' Sage_ExportClientReceiptGrid_Columns
    Private Class Sage_ExportClientReceiptGrid_Columns

        Public Shared COLUMN_ISVALID As GridColumn
        Public Shared COLUMN_HASCHANGED As GridColumn
        Public Shared COLUMN_ISDELETED As GridColumn
        Public Shared COLUMN_ERRORFLAG As GridColumn
        Public Shared COLUMN_ERRORBUTTON As GridColumn
        Public Shared COLUMN_ERRORTEXT As GridColumn
        Public Shared ID As GridColumn
        Public Shared TYPE As GridColumn
        Public Shared ACCOUNT_REF As GridColumn
        Public Shared INV_REF As GridColumn
        Public Shared INTERNAL_REF As GridColumn
        Public Shared NET_AMOUNT As GridColumn
        Public Shared ReceiptDate As GridColumn
        Public Shared DEPT_NUMBER As GridColumn
        Public Shared TAX_CODE As GridColumn
        Public Shared BANK_CODE As GridColumn
        Public Shared DETAILS As GridColumn

    End Class
    Public Shared Sage_ExportClientReceiptGrid As Grid

    ' Sage_ExportSupplierInvoiceGrid_Columns
    Private Class Sage_ExportSupplierInvoiceGrid_Columns

        Public Shared COLUMN_ISVALID As GridColumn
        Public Shared COLUMN_HASCHANGED As GridColumn
        Public Shared COLUMN_ISDELETED As GridColumn
        Public Shared COLUMN_ERRORFLAG As GridColumn
        Public Shared COLUMN_ERRORBUTTON As GridColumn
        Public Shared COLUMN_ERRORTEXT As GridColumn
        Public Shared ID As GridColumn
        Public Shared TYPE As GridColumn
        Public Shared ACCOUNT_REF As GridColumn
        Public Shared INV_REF As GridColumn
        Public Shared NET_AMOUNT As GridColumn
        Public Shared FOREIGN_NET_AMOUNT As GridColumn
        Public Shared InvoiceDate As GridColumn
        Public Shared FOREIGN_RATE As GridColumn
        Public Shared CURRENCY As GridColumn
        Public Shared TAX_CODE As GridColumn
        Public Shared NOMINAL_CODE As GridColumn
        Public Shared DETAILS As GridColumn

    End Class
    Public Shared Sage_ExportSupplierInvoiceGrid As Grid

    ' Sage_ExportJournalGrid_Columns
    Private Class Sage_ExportJournalGrid_Columns

        Public Shared COLUMN_ISVALID As GridColumn
        Public Shared COLUMN_HASCHANGED As GridColumn
        Public Shared COLUMN_ISDELETED As GridColumn
        Public Shared COLUMN_ERRORFLAG As GridColumn
        Public Shared COLUMN_ERRORBUTTON As GridColumn
        Public Shared COLUMN_ERRORTEXT As GridColumn
        Public Shared ID As GridColumn
        Public Shared TYPE As GridColumn
        Public Shared BANK_CODE As GridColumn
        Public Shared JournalDate As GridColumn
        Public Shared NET_AMOUNT As GridColumn
        Public Shared DETAILS As GridColumn

    End Class
    Public Shared Sage_ExportJournalGrid As Grid

    ' EventLog_SageGrid_Columns
    Private Class EventLog_SageGrid_Columns

        Public Shared COLUMN_ISVALID As GridColumn
        Public Shared COLUMN_HASCHANGED As GridColumn
        Public Shared COLUMN_ISDELETED As GridColumn
        Public Shared COLUMN_ERRORFLAG As GridColumn
        Public Shared COLUMN_ERRORBUTTON As GridColumn
        Public Shared COLUMN_ERRORTEXT As GridColumn
        Public Shared EventLogID As GridColumn
        Public Shared IsNotQueued As GridColumn
        Public Shared TrafficLightID As GridColumn
        Public Shared JobDisplayName As GridColumn
        Public Shared StartLocalDateTime As GridColumn
        Public Shared EndLocalDateTime As GridColumn
        Public Shared EventSeconds As GridColumn
        Public Shared CompositeEventStatusName As GridColumn
        Public Shared UserName As GridColumn
        Public Shared ScheduleName As GridColumn
        Public Shared ScheduleDateTime As GridColumn
        Public Shared SchedulerName As GridColumn
        Public Shared EditEventLogButton As GridColumn

    End Class
    Public Shared EventLog_SageGrid As Grid

End Class
#End If
#End Region

End Namespace
