' Builds every control of a client receipt reconciliation screen in one constructor: the header
' labels, a single tab, three buttons, five read-only currency boxes plus a read-only client name
' box with their labels, and two grids listing unallocated receipts and unallocated sales
' invoices. Controls are given captions, formats and security groups, then exposed as public
' properties for other code to lay out and fill. Grid columns are stored first in the Shared
' properties of two nested structures, and only then is each Grid built from that structure's
' type. The Configuration passed in is kept only to wire custom key handling onto the tab strip,
' which is built last.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports System.Drawing
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ClientReceipt_Balance.Details

    ''' <summary>
    ''' IFields is satisfied by the three header label properties alone, since they are the only
    ''' members carrying Implements clauses; every other control is reached through the concrete
    ''' type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ' Used Ints
        Public Property AppScreenID As Integer? = 336
        ''' <summary>
        ''' Nothing in this class assigns ClientID, so it stays Nothing until outside code sets it.
        ''' AppScreenID above is likewise a public read-write default that callers can overwrite.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        ' Property Definitions
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Unlike the title label, this one gets no caption at construction, so its text comes from
        ''' whatever code sets it later.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The caption is fixed once in the constructor from the current user, so a later change of
        ''' user or role is not reflected on an existing instance.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Assigned at the very end of the constructor and holding only MainTab, so it is Nothing
        ''' while the rest of the constructor runs.
        ''' </summary>
        Public Property Tabs As TabStrip


        ' Tabs
        Public Property MainTab As Tab


        ' Buttons - Main ------------------- 
        Public Property MainSaveButton As Button
        ''' <summary>
        ''' Cancel gets no IsDataAction flag and no security group, unlike Save and Add Adjustment,
        ''' and is the only button named "CancelButton".
        ''' </summary>
        Public Property MainCancelButton As Button
        ''' <summary>
        ''' The only control here placed in the "Clients" security group; every other grouped
        ''' control uses "Sales".
        ''' </summary>
        Public Property Main_AddClientReceipt_AdjustmentButton As Button


        ' Controls - Main 
        Public Property ClientBalanceTextBox_Label As Label
        ''' <summary>
        ''' Typed as Decimal and formatted "c2", as are the four other total boxes below; all of
        ''' them are marked read-only at design time.
        ''' </summary>
        Public Property ClientBalanceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ClientNameTextBox_Label As Label
        ''' <summary>
        ''' The only non-numeric box, so it is created without a FormatString.
        ''' </summary>
        Public Property ClientNameTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Shown to the user as "Unpaid Invoices:", not under the property's own wording.
        ''' </summary>
        Public Property UnallocatedInvoiceAmtTextBox_Label As Label
        Public Property UnallocatedInvoiceAmtTextBox As MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' Its label reads "Unallocated Receipts:", the same caption as the receipt grid's label.
        ''' </summary>
        Public Property UnallocatedReceiptAmtTextBox_Label As Label
        Public Property UnallocatedReceiptAmtTextBox As MaskedNumericTextBox(Of Decimal)

        ''' <summary>
        ''' Captioned "Receipts to Match:" on screen.
        ''' </summary>
        Public Property ClientReceiptTotalTextBox_Label As Label
        Public Property ClientReceiptTotalTextBox As MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' Captioned "Invoices to Match:" on screen.
        ''' </summary>
        Public Property SalesOrderTotalTextBox_Label As Label
        Public Property SalesOrderTotalTextBox As MaskedNumericTextBox(Of Decimal)

        ''' <summary>
        ''' Built from the Shared columns of ClientReceipt_UnallocatedGrid_Columns, so those must be
        ''' assigned first, as the constructor does.
        ''' </summary>
        Public Property ClientReceipt_UnallocatedGrid As Grid
        Public Property ClientReceipt_UnallocatedGrid_Label As Label


        ''' <summary>
        ''' Built the same way from SalesOrder_UnallocatedGrid_Columns, which has one extra edit
        ''' button column.
        ''' </summary>
        Public Property SalesOrder_UnallocatedGrid As Grid
        Public Property SalesOrder_UnallocatedGrid_Label As Label


        ' Properties------------------- 
        Private ReadOnly _cfg As Configuration

        ' Constructor
        Public Sub New(configuration As Configuration)

            ' Kept only for the UseCustomKeyHandlers call at the end of the constructor; nothing
            ' else here reads it.
            _cfg = configuration

            '---------------------------------------------------
            ' Header 
            '---------------------------------------------------

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Client Receipt Reconciliation"
            }

            ' Styled in yellow at 12 point to stand apart from the white 14 point title.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' VB's & treats a Nothing DisplayName or UserRole as an empty string, so a missing
            ' value yields something like " - Role" rather than an exception. With AutoSize off,
            ' the text sits in the top right of whatever size the layout gives the label.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }


            '---------------------------------------------------
            ' Main 
            '---------------------------------------------------

            ' Tabs
            MainTab = New Tab With {
                .Name = "Main",
                .Caption = "Client Receipt Reconciliation"
            }

            ' Puts the whole Main tab under the "Sales" security group, the same group used by
            ' most controls on it.
            MainTab.ControlPermissions.SecurityGroup = "Sales"

            ' Buttons - Main ------------------------------------------------------------

            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save has no Name, unlike Cancel and Add Adjustment, and is flagged as a data action.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

            ' At height 23 it matches the text boxes, not the 29 used by Save and Cancel. The
            ' ampersand in each caption marks the access-key letter in the usual Windows Forms
            ' way.
            Main_AddClientReceipt_AdjustmentButton = New Button With {
                .Caption = "&Add Adjustment",
                .Name = "AddClientReceipt_Adjustment",
                .Height = 23,
                .IsDataAction = True
            }
            Main_AddClientReceipt_AdjustmentButton.ControlPermissions.SecurityGroup = "Clients"



            ' Controls - Main -----------------------------------------------------------


            ClientBalanceTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ClientBalanceTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            ' Each total box follows the same pattern: a "Sales" security group plus a ReadOnly
            ' design permission, so the values are shown but not typed over.
            ClientBalanceTextBox.ControlPermissions.SecurityGroup = "Sales"
            ClientBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The label gets the same security group as its box, keeping the pair under one
            ' permission rule.
            ClientBalanceTextBox_Label = New Label With {
                .Caption = "Client Balance:"
            }
            ClientBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Gets the same security group and read-only treatment as the currency boxes, but no
            ' format string.
            ClientNameTextBox = New NonMaskedTextBox With {
                .Name = "ClientNameTextBox",
                .Height = 23
            }
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Sales"
            ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The caption reads "Client Balance Totals:" although it is paired with the name box,
            ' so a search for that on-screen text leads here.
            ClientNameTextBox_Label = New Label With {
                .Caption = "Client Balance Totals:"
            }
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


            ' The standard "c2" format prints currency with two decimals in the current culture,
            ' e.g. 1234.5 shows as 1,234.50 with the local currency symbol.
            UnallocatedInvoiceAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "UnallocatedInvoiceAmtTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            UnallocatedInvoiceAmtTextBox.ControlPermissions.SecurityGroup = "Sales"
            UnallocatedInvoiceAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            UnallocatedInvoiceAmtTextBox_Label = New Label With {
                .Caption = "Unpaid Invoices:"
            }
            UnallocatedInvoiceAmtTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


            ' Same currency format and read-only rule as the other total boxes.
            UnallocatedReceiptAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "UnallocatedReceiptAmtTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            UnallocatedReceiptAmtTextBox.ControlPermissions.SecurityGroup = "Sales"
            UnallocatedReceiptAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            UnallocatedReceiptAmtTextBox_Label = New Label With {
                .Caption = "Unallocated Receipts:"
            }
            UnallocatedReceiptAmtTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


            ' Same currency format and read-only rule as the other total boxes.
            ClientReceiptTotalTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "ClientReceiptTotalTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            ClientReceiptTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
            ClientReceiptTotalTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ClientReceiptTotalTextBox_Label = New Label With {
                .Caption = "Receipts to Match:"
            }
            ClientReceiptTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


            ' Same currency format and read-only rule as the other total boxes.
            SalesOrderTotalTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "SalesOrderTotalTextBox",
                .FormatString = "c2",
                .Height = 23
            }
            SalesOrderTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
            SalesOrderTotalTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            SalesOrderTotalTextBox_Label = New Label With {
                .Caption = "Invoices to Match:"
            }
            SalesOrderTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


            ' Detail Grid - ClientReceipt ------------------------------------


            ClientReceipt_UnallocatedGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six COLUMN_ columns use literal names rather than Fields constants, are all
            ' Hidden, and pass Nothing where visible columns pass the "Sales" security group.
            ClientReceipt_UnallocatedGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientReceipt_UnallocatedGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORBUTTON is the only bookkeeping column given a number (21) and pinned to
            ' the left; the rest pass Nothing and PinnedColumnPosition.None.
            ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from ClientReceipt_Unallocated.Fields constants, so
            ' renaming a field there moves the column with it.
            ClientReceipt_UnallocatedGrid_Columns.ClientID = New GridColumn(ClientReceipt_Unallocated.Fields.CLIENTID, ColumnType.NonUserSelect, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the same CLIENTRECEIPTID field name that is passed to the Grid constructor
            ' below, while staying hidden from the user.
            ClientReceipt_UnallocatedGrid_Columns.ClientReceiptID = New GridColumn(ClientReceipt_Unallocated.Fields.CLIENTRECEIPTID, ColumnType.NonUserSelect, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only editable column in this grid: a centred check box under the "Sales" group,
            ' and the one the user ticks to pick receipts.
            ClientReceipt_UnallocatedGrid_Columns.IsSelected = New GridColumn(ClientReceipt_Unallocated.Fields.ISSELECTED, ColumnType.CheckBox, "Select", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The date arrives already as text, so no date format string is passed, unlike
            ' InvoiceDate in the sales grid.
            ClientReceipt_UnallocatedGrid_Columns.ReceiptDateText = New GridColumn(ClientReceipt_Unallocated.Fields.RECEIPTDATETEXT, ColumnType.Text, "Date", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ClientReceipt_UnallocatedGrid_Columns.PaymentMethodName = New GridColumn(ClientReceipt_Unallocated.Fields.PAYMENTMETHODNAME, ColumnType.Text, "Method", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The three money columns use ColumnSummaryType.Sum with "c2", so rows of 100 and
            ' 250.5 give a summary of 350.50 shown in local currency.
            ClientReceipt_UnallocatedGrid_Columns.ReceiptAmt = New GridColumn(ClientReceipt_Unallocated.Fields.RECEIPTAMT, ColumnType.NonUserSelect, "Amount", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Same summed currency layout as the Amount column.
            ClientReceipt_UnallocatedGrid_Columns.TotalAllocatedAmt = New GridColumn(ClientReceipt_Unallocated.Fields.TOTALALLOCATEDAMT, ColumnType.NonUserSelect, "Allocated", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Same summed currency layout as the Amount column.
            ClientReceipt_UnallocatedGrid_Columns.TotalUnallocatedAmt = New GridColumn(ClientReceipt_Unallocated.Fields.TOTALUNALLOCATEDAMT, ColumnType.NonUserSelect, "Unallocated", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' Every column of ClientReceipt_UnallocatedGrid_Columns is assigned above before its
            ' type is handed to Grid, so the Shared properties already hold their GridColumn
            ' objects when the grid is built.
            ClientReceipt_UnallocatedGrid = New Grid("ClientReceipt_UnallocatedGrid", GetType(ClientReceipt_UnallocatedGrid_Columns), ClientReceipt_Unallocated.Fields.CLIENTRECEIPTID, PermissionType.Edit, False, False, False, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)
            ' This grid label gets no security group, unlike the text box labels.
            ClientReceipt_UnallocatedGrid_Label = New Label With {
                .Caption = "Unallocated Receipts:"
            }


            ' Detail Grid - SalesOrder ------------------------------------
            SalesOrder_UnallocatedGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same literal names as the receipt grid's bookkeeping columns, but stored in a
            ' different structure's Shared properties, so the two sets stay separate.
            SalesOrder_UnallocatedGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrder_UnallocatedGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned left with 21, matching the receipt grid's error button column.
            SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Field names here come from SalesOrder_Unallocated.Fields, not the receipt fields.
            SalesOrder_UnallocatedGrid_Columns.ClientID = New GridColumn(SalesOrder_Unallocated.Fields.CLIENTID, ColumnType.NonUserSelect, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the same SALESORDERID field name that is passed to the Grid constructor below,
            ' while staying hidden.
            SalesOrder_UnallocatedGrid_Columns.SalesOrderID = New GridColumn(SalesOrder_Unallocated.Fields.SALESORDERID, ColumnType.NonUserSelect, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only user-editable data column here, mirroring the receipt grid's check box.
            SalesOrder_UnallocatedGrid_Columns.IsSelected = New GridColumn(SalesOrder_Unallocated.Fields.ISSELECTED, ColumnType.CheckBox, "Select", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "dd MMM yyyy" gives a two-digit day, the abbreviated month name and a four-digit
            ' year, centred in the cell.
            SalesOrder_UnallocatedGrid_Columns.InvoiceDate = New GridColumn(SalesOrder_Unallocated.Fields.INVOICEDATE, ColumnType.Text, "Invoice Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            SalesOrder_UnallocatedGrid_Columns.StockTypeName = New GridColumn(SalesOrder_Unallocated.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "#################" prints digits with no group separators or leading zeros, so a
            ' value of 0 prints as an empty string; "d0" prints a whole number with no padding,
            ' e.g. 1234 as "1234".
            SalesOrder_UnallocatedGrid_Columns.SalesOrderNo = New GridColumn(SalesOrder_Unallocated.Fields.SALESORDERNO, ColumnType.NonUserSelect, "SO No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            ' Summed and formatted "c2" like the receipt grid's Amount column.
            SalesOrder_UnallocatedGrid_Columns.NetTotalIncVAT = New GridColumn(SalesOrder_Unallocated.Fields.NETTOTALINCVAT, ColumnType.NonUserSelect, "Amount", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Same summed currency layout as NetTotalIncVAT.
            SalesOrder_UnallocatedGrid_Columns.TotalAllocatedAmt = New GridColumn(SalesOrder_Unallocated.Fields.TOTALALLOCATEDAMT, ColumnType.NonUserSelect, "Allocated", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Same summed currency layout as NetTotalIncVAT.
            SalesOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt = New GridColumn(SalesOrder_Unallocated.Fields.TOTALUNALLOCATEDAMT, ColumnType.NonUserSelect, "Unallocated", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' The only column with no data field, so its name is a literal; it is a ">>" button
            ' pinned right, editable under "Sales", and the only column passing True in the first
            ' flag after the permission.
            SalesOrder_UnallocatedGrid_Columns.EditSalesOrderButton = New GridColumn("SALESORDER_UNALLOCATEDGRID_EDITSALESORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Built after all SalesOrder_UnallocatedGrid_Columns properties are set, for the same
            ' reason as the receipt grid.
            SalesOrder_UnallocatedGrid = New Grid("SalesOrder_UnallocatedGrid", GetType(SalesOrder_UnallocatedGrid_Columns), SalesOrder_Unallocated.Fields.SALESORDERID, PermissionType.Edit, False, False, False, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)
            ' Like the receipt grid label, created without a security group.
            SalesOrder_UnallocatedGrid_Label = New Label With {
                .Caption = "Unallocated Sales Invoices:"
            }


            ' Tabs 
            Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
            ' The only use of the stored configuration. "Main" in the line above matches
            ' MainTab.Name, so keep the two in step if the tab is renamed.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' The properties are Shared, so they belong to the structure type, not to any instance:
        ''' constructing a second Fields replaces the columns every other instance sees. Friend
        ''' limits them to this assembly.
        ''' </summary>
        Friend Structure ClientReceipt_UnallocatedGrid_Columns
            ''' <summary>
            ''' The first six properties hold hidden bookkeeping columns; the rest map to
            ''' ClientReceipt_Unallocated fields.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' ClientID and ClientReceiptID are hidden and not user-selectable.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property ClientReceiptID As GridColumn
            Public Shared Property IsSelected As GridColumn
            Public Shared Property ReceiptDateText As GridColumn
            Public Shared Property PaymentMethodName As GridColumn
            Public Shared Property ReceiptAmt As GridColumn
            Public Shared Property TotalAllocatedAmt As GridColumn
            Public Shared Property TotalUnallocatedAmt As GridColumn
        End Structure

        ''' <summary>
        ''' Same Shared layout as the receipt structure, so a later Fields instance overwrites these
        ''' columns too.
        ''' </summary>
        Friend Structure SalesOrder_UnallocatedGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' ClientID and SalesOrderID are hidden and not user-selectable.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property IsSelected As GridColumn
            Public Shared Property InvoiceDate As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property NetTotalIncVAT As GridColumn
            Public Shared Property TotalAllocatedAmt As GridColumn
            Public Shared Property TotalUnallocatedAmt As GridColumn
            ''' <summary>
            ''' The only column in either structure with no data field behind it.
            ''' </summary>
            Public Shared Property EditSalesOrderButton As GridColumn
        End Structure

    End Class

End Namespace
