' Builds every control of the supplier invoice reconciliation screen in a single constructor:
' header labels, one main tab with save and cancel buttons, numeric and text boxes for the
' supplier's currency, balance and totals, and two grids of unallocated purchase orders and
' unallocated supplier invoices. Each grid's columns are first written into shared properties of a
' nested structure, and only then is the grid built and handed that structure's type, so the
' properties already hold values when the grid receives it. Most controls are tied to the
' "Supplier Invoices" security group, and every text box gets the RequiredReadWrite design
' permission. The tab strip is created last, from MainTab, and then given the configuration passed
' to the constructor. Because the column properties are Shared, each new Fields instance
' overwrites the column objects that every other instance sees through those structures.
#Region " Imports "

Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos

#End Region

Namespace SupplierInvoice_Balance.Details

  ''' <summary>
  ''' Of the properties below, only the three header labels are declared here as IFields
  ''' implementations; all other controls are plain public properties that callers read after
  ''' construction.
  ''' </summary>
  Public Class Fields : Implements IFields

#Region " Fields "

    ''' <summary>
    ''' Kept from the constructor argument; in this class its only use is the call that gives the
    ''' tab strip its custom key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Every instance starts with 337. Because the property is nullable, a caller may also set it
    ''' to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 337

    ''' <summary>
    ''' Stays Nothing until the very end of the constructor, because it is built from MainTab.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property MainTab As Tab
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    'If set on the Route object, this will automatically fill in the SupplierID field for a new object
    Public Property SupplierID As Integer? = Nothing

    Public Property CurrencyCodeTextBox_Label As Label
    Public Property CurrencyCodeTextBox As NonMaskedTextBox

    Public Property SupplierBalanceTextBox_Label As Label
    ''' <summary>
    ''' Decimal box formatted with "n2", so a value of 1234.5 displays as 1,234.50, with the group
    ''' and decimal separators taken from the current culture.
    ''' </summary>
    Public Property SupplierBalanceTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property SupplierNameTextBox_Label As Label
    Public Property SupplierNameTextBox As NonMaskedTextBox

    'Note that this textbox, although defined here, doesn't sit on the screen anywhere.
    'It's used to hold data from the database needed when linking to another screen.
    Public Property UnallocatedInvoiceAmtTextBox_Label As Label
    ''' <summary>
    ''' It is still built in the constructor with a name, the "n2" format and the same security
    ''' group and design permission as the boxes that are shown.
    ''' </summary>
    Public Property UnallocatedInvoiceAmtTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property UnallocatedOrderAmtTextBox_Label As Label
    Public Property UnallocatedOrderAmtTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property PurchaseOrderTotalTextBox_Label As Label
    Public Property PurchaseOrderTotalTextBox As MaskedNumericTextBox(Of Decimal)

    'Note that this textbox, although defined here, doesn't sit on the screen anywhere.
    'It's used in a function which returns a (single) value from the database.
    Public Property SupplierInvoiceTotalTextBox_Label As Label
    ''' <summary>
    ''' Like the unallocated-invoice box, it is fully built and permissioned in the constructor even
    ''' though it is not placed.
    ''' </summary>
    Public Property SupplierInvoiceTotalTextBox As MaskedNumericTextBox(Of Decimal)

    ''' <summary>
    ''' Rows are keyed by the PURCHASEORDERID field, and its columns come from the
    ''' PurchaseOrder_UnallocatedGrid_Columns structure.
    ''' </summary>
    Public Property PurchaseOrder_UnallocatedGrid As Grid
    Public Property PurchaseOrder_UnallocatedGrid_Label As Label

    Public Property SupplierInvoice_UnallocatedGrid As Grid
    Public Property SupplierInvoice_UnallocatedGrid_Label As Label

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The order matters only for the grids and the tab strip: each grid's columns must be assigned
    ''' before that grid is created, and MainTab must exist before Tabs is built from it.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      _cfg = configuration

      ' Caption and styling are fixed here; the title does not depend on the record being shown.
      HeaderPanelTitleLabel = New Label With
        {
          .Font = StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White,
          .Caption = "Supplier Invoice Reconciliation"
        }

      ' Receives only a font and a colour here; no caption is assigned in this class.
      HeaderPanelSubTitleLabel = New Label With
        {
          .Font = StyleHelper.GetFont(12, False, False),
          .ForeColor = Color.Yellow
        }

      ' The caption is read from WFSV.CurrentUser once, at construction, as display name and role
      ' joined by " - ", so a later change of user does not update it. With AutoSize off, the text
      ' is right-aligned inside whatever size the label is given.
      HeaderPanelUserInfoLabel = New Label With
        {
          .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
          .AutoSize = False,
          .Font = StyleHelper.GetFont(8.25, False, False),
          .ForeColor = Color.White,
          .TextAlignment = ContentAlignment.TopRight
        }

      ' The name "Main" matches the string passed to the TabStrip constructor at the end of this
      ' method.
      MainTab = New Tab With
        {
          .Name = "Main",
          .Caption = "Supplier Invoice Reconciliation"
        }

      MainTab.ControlPermissions.SecurityGroup = "Supplier Invoices"

      ' Unlike the save button, it gets a Name but no security group here.
      MainCancelButton = New Button With
        {
          .Name = "CancelButton",
          .Caption = "&Cancel",
          .Height = 29,
          .DefaultTabStop = False
        }

      ' Marked as a data action and placed under the same security group as the tab, so its
      ' permissions follow "Supplier Invoices".
      MainSaveButton = New Button With
        {
          .IsDataAction = True,
          .Caption = "&Save",
          .Height = 29,
          .DefaultTabStop = False
        }

      MainSaveButton.ControlPermissions.SecurityGroup = "Supplier Invoices"

      ' Each text box below follows the same pattern: a name, a height of 23, the "Supplier
      ' Invoices" group and RequiredReadWrite as its design permission.
      CurrencyCodeTextBox = New NonMaskedTextBox With
        {
          .Name = "CurrencyCodeTextBox",
          .Height = 23
        }

      CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
      CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredReadWrite

      ' The text box labels get the security group but no design permission type of their own.
      CurrencyCodeTextBox_Label = New Label With
        {
          .Caption = "Currency:"
        }

      CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"

      SupplierBalanceTextBox = New MaskedNumericTextBox(Of Decimal) With
        {
          .Name = "SupplierBalanceTextBox",
          .FormatString = "n2",
          .Height = 23
        }

      SupplierBalanceTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
      SupplierBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredReadWrite

      SupplierBalanceTextBox_Label = New Label With
        {
          .Caption = "Current Balance:"
        }

      SupplierBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"

      SupplierNameTextBox = New NonMaskedTextBox With
        {
          .Name = "SupplierNameTextBox",
          .Height = 23
        }

      SupplierNameTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
      SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredReadWrite

      SupplierNameTextBox_Label = New Label With
        {
          .Caption = "Supplier Name:"
        }

      SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"

      ' Uses the same "n2" decimal format as the balance box, for example 980 displays as 980.00.
      UnallocatedInvoiceAmtTextBox = New MaskedNumericTextBox(Of Decimal) With
        {
          .Name = "UnallocatedInvoiceAmtTextBox",
          .FormatString = "n2",
          .Height = 23
        }

      UnallocatedInvoiceAmtTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
      UnallocatedInvoiceAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredReadWrite

      UnallocatedInvoiceAmtTextBox_Label = New Label With
        {
          .Caption = "Unallocated Invoices:"
        }

      UnallocatedInvoiceAmtTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"

      UnallocatedOrderAmtTextBox = New MaskedNumericTextBox(Of Decimal) With
        {
          .Name = "UnallocatedOrderAmtTextBox",
          .FormatString = "n2",
          .Height = 23
        }

      UnallocatedOrderAmtTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
      UnallocatedOrderAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredReadWrite

      UnallocatedOrderAmtTextBox_Label = New Label With
        {
          .Caption = "Unallocated POs:"
        }

      UnallocatedOrderAmtTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"

      ' Captioned "Orders to Match", it is a separate box from UnallocatedOrderAmtTextBox,
      ' although both use the same format and permissions.
      PurchaseOrderTotalTextBox = New MaskedNumericTextBox(Of Decimal) With
        {
          .Name = "PurchaseOrderTotalTextBox",
          .FormatString = "n2",
          .Height = 23
        }

      PurchaseOrderTotalTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
      PurchaseOrderTotalTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredReadWrite

      PurchaseOrderTotalTextBox_Label = New Label With
        {
          .Caption = "Orders to Match:"
        }

      PurchaseOrderTotalTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"

      ' Captioned "Invoices to Match", it is a separate box from UnallocatedInvoiceAmtTextBox.
      SupplierInvoiceTotalTextBox = New MaskedNumericTextBox(Of Decimal) With
        {
          .Name = "SupplierInvoiceTotalTextBox",
          .FormatString = "n2",
          .Height = 23
        }

      SupplierInvoiceTotalTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
      SupplierInvoiceTotalTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredReadWrite

      SupplierInvoiceTotalTextBox_Label = New Label With
        {
          .Caption = "Invoices to Match:"
        }

      SupplierInvoiceTotalTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"

      ' The six COLUMN_ bookkeeping columns are hidden text columns with the same arguments,
      ' except that COLUMN_ERRORBUTTON alone gets a width of 21 and a left pin.
      PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      PurchaseOrder_UnallocatedGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Hidden numeric column whose field name is also the key field passed when the grid is
      ' created below.
      PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrder_Unallocated.Fields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      PurchaseOrder_UnallocatedGrid_Columns.SupplierID = New GridColumn(PurchaseOrder_Unallocated.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The selection checkbox is RequiredReadOnly and centred, while the visible data columns
      ' after it are RequiredReadWrite.
      PurchaseOrder_UnallocatedGrid_Columns.IsSelected = New GridColumn(PurchaseOrder_Unallocated.Fields.ISSELECTED, ColumnType.CheckBox, "Select", 60, PinnedColumnPosition.None, PermissionType.RequiredReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Both format strings give an abbreviated weekday, a two-digit day, an abbreviated month and
      ' a four-digit year, in a 140-wide centred text column.
      PurchaseOrder_UnallocatedGrid_Columns.OrderDateTime = New GridColumn(PurchaseOrder_Unallocated.Fields.ORDERDATETIME, ColumnType.Text, "PO Date", 140, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)

      ' Right-aligned numeric column using a run of # placeholders and "d0", which .NET renders as
      ' a whole number without group separators, for example 4521 as 4521.
      PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderNo = New GridColumn(PurchaseOrder_Unallocated.Fields.PURCHASEORDERNO, ColumnType.Numeric, "PO No", 60, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)

      ' Passes 3 in the argument slot where the status and invoice-number columns pass 25, and
      ' where most other columns pass Nothing.
      PurchaseOrder_UnallocatedGrid_Columns.CurrencyCode = New GridColumn(PurchaseOrder_Unallocated.Fields.CURRENCYCODE, ColumnType.Text, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, 3, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The "Amount" column reads TOTALINCCREDITEXCVAT. Both format strings give two decimals with
      ' grouping, so 1234567.8 shows as 1,234,567.80.
      PurchaseOrder_UnallocatedGrid_Columns.TotalIncCreditExcVAT = New GridColumn(PurchaseOrder_Unallocated.Fields.TOTALINCCREDITEXCVAT, ColumnType.Numeric, "Amount", 90, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

      ' Uses the same numeric formats and 90 width as the Amount column.
      PurchaseOrder_UnallocatedGrid_Columns.TotalAllocatedAmt = New GridColumn(PurchaseOrder_Unallocated.Fields.TOTALALLOCATEDAMT, ColumnType.Numeric, "Allocated", 90, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

      ' The third money column, formatted like the other two.
      PurchaseOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt = New GridColumn(PurchaseOrder_Unallocated.Fields.TOTALUNALLOCATEDAMT, ColumnType.Numeric, "Unallocated", 90, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

      ' The status is a text column that passes 25 in the same slot as InvoiceNo does.
      PurchaseOrder_UnallocatedGrid_Columns.OrderStatusName = New GridColumn(PurchaseOrder_Unallocated.Fields.ORDERSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, 25, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Button column pinned right with a width of 29. It is the only column here under the
      ' "Purchases" security group, the only one passing True as the first boolean, and its name
      ' is a literal rather than a PurchaseOrder_Unallocated.Fields constant.
      PurchaseOrder_UnallocatedGrid_Columns.EditPurchaseOrderButton = New GridColumn("PURCHASEORDER_UNALLOCATEDGRID_EDITPURCHASEORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.RequiredReadOnly,
        True, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Built only after every PurchaseOrder_UnallocatedGrid_Columns property above has been
      ' assigned. It receives that structure's type, PURCHASEORDERID as its key field,
      ' RequiredReadOnly and the "Supplier Invoices" group.
      PurchaseOrder_UnallocatedGrid = New Grid("PurchaseOrder_UnallocatedGrid",
        GetType(PurchaseOrder_UnallocatedGrid_Columns),
        PurchaseOrder_Unallocated.Fields.PURCHASEORDERID,
        PermissionType.RequiredReadOnly,
        False,
        False,
        False,
        False,
        False,
        False,
        "Supplier Invoices",
        False,
        Nothing,
        Nothing,
        Nothing,
        False,
        False)

      ' Unlike the text box labels, the two grid labels get no security group.
      PurchaseOrder_UnallocatedGrid_Label = New Label With
        {
          .Caption = "Unallocated Purchase Orders:"
        }

      ' These hidden bookkeeping columns repeat the purchase-order grid's arguments, but they are
      ' separate GridColumn objects stored in the invoice grid's own structure.
      SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Hidden numeric column whose field name is the key field given to the invoice grid below.
      SupplierInvoice_UnallocatedGrid_Columns.InvoiceID = New GridColumn(SupplierInvoice_Unallocated.Fields.INVOICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.SupplierID = New GridColumn(SupplierInvoice_Unallocated.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' As in the purchase-order grid, the selection checkbox is RequiredReadOnly while the
      ' visible data columns are RequiredReadWrite.
      SupplierInvoice_UnallocatedGrid_Columns.IsSelected = New GridColumn(SupplierInvoice_Unallocated.Fields.ISSELECTED, ColumnType.CheckBox, "Select", 60, PinnedColumnPosition.None, PermissionType.RequiredReadOnly,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The invoice date format has no weekday, so this column is 90 wide against 140 for the
      ' purchase-order date.
      SupplierInvoice_UnallocatedGrid_Columns.InvoiceDate = New GridColumn(SupplierInvoice_Unallocated.Fields.INVOICEDATE, ColumnType.Text, "Invoice Date", 90, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

      ' The invoice number is a text column, unlike the numeric purchase-order number column.
      SupplierInvoice_UnallocatedGrid_Columns.InvoiceNo = New GridColumn(SupplierInvoice_Unallocated.Fields.INVOICENO, ColumnType.Text, "Invoice No", Nothing, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, 25, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.CurrencyCode = New GridColumn(SupplierInvoice_Unallocated.Fields.CURRENCYCODE, ColumnType.Text, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, 3, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The "Amount" column reads TOTALEXCVAT, while the purchase-order grid's Amount reads
      ' TOTALINCCREDITEXCVAT; both use the same two-decimal formats.
      SupplierInvoice_UnallocatedGrid_Columns.TotalExcVAT = New GridColumn(SupplierInvoice_Unallocated.Fields.TOTALEXCVAT, ColumnType.Numeric, "Amount", 90, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.TotalAllocatedAmt = New GridColumn(SupplierInvoice_Unallocated.Fields.TOTALALLOCATEDAMT, ColumnType.Numeric, "Allocated", 90, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

      SupplierInvoice_UnallocatedGrid_Columns.TotalUnallocatedAmt = New GridColumn(SupplierInvoice_Unallocated.Fields.TOTALUNALLOCATEDAMT, ColumnType.Numeric, "Unallocated", 90, PinnedColumnPosition.None, PermissionType.RequiredReadWrite,
        False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

      ' Built after all SupplierInvoice_UnallocatedGrid_Columns properties are set, with INVOICEID
      ' as the key field and the same permission arguments as the purchase-order grid. This grid
      ' has no edit-button column.
      SupplierInvoice_UnallocatedGrid = New Grid("SupplierInvoice_UnallocatedGrid",
        GetType(SupplierInvoice_UnallocatedGrid_Columns),
        SupplierInvoice_Unallocated.Fields.INVOICEID,
        PermissionType.RequiredReadOnly,
        False,
        False,
        False,
        False,
        False,
        False,
        "Supplier Invoices",
        False,
        Nothing,
        Nothing,
        Nothing,
        False,
        False)

      SupplierInvoice_UnallocatedGrid_Label = New Label With
        {
          .Caption = "Unallocated Supplier Invoices:"
        }

      ' The strip holds only MainTab, and it also receives the string "Main", which is the tab's
      ' name.
      Tabs = New TabStrip(New List(Of Tab) From {MainTab}, "Main")
      ' This is the only place _cfg is used, and it has to follow the line above because it is a
      ' call on the newly created strip.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region " Grid Columns "

    ''' <summary>
    ''' All members are Shared, so there is one set of columns per application, reassigned by every
    ''' Fields constructor. The grid is given this structure's type rather than a list of column
    ''' objects.
    ''' </summary>
    Friend Structure PurchaseOrder_UnallocatedGrid_Columns

      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property PurchaseOrderID As GridColumn
      Public Shared Property SupplierID As GridColumn

      Public Shared Property IsSelected As GridColumn

      Public Shared Property OrderDateTime As GridColumn
      Public Shared Property PurchaseOrderNo As GridColumn
      Public Shared Property CurrencyCode As GridColumn
      Public Shared Property TotalIncCreditExcVAT As GridColumn
      Public Shared Property TotalAllocatedAmt As GridColumn
      Public Shared Property TotalUnallocatedAmt As GridColumn
      Public Shared Property OrderStatusName As GridColumn

      Public Shared Property EditPurchaseOrderButton As GridColumn

    End Structure

    ''' <summary>
    ''' Mirrors the purchase-order column structure, with invoice fields in place of order fields
    ''' and no edit-button member.
    ''' </summary>
    Friend Structure SupplierInvoice_UnallocatedGrid_Columns

      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property InvoiceID As GridColumn
      Public Shared Property SupplierID As GridColumn

      Public Shared Property IsSelected As GridColumn

      Public Shared Property InvoiceDate As GridColumn
      Public Shared Property InvoiceNo As GridColumn
      Public Shared Property CurrencyCode As GridColumn
      Public Shared Property TotalExcVAT As GridColumn
      Public Shared Property TotalAllocatedAmt As GridColumn
      Public Shared Property TotalUnallocatedAmt As GridColumn

    End Structure

#End Region

  End Class

End Namespace
