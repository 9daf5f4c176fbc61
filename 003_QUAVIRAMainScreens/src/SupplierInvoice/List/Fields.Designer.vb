Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports <xmlns:ns="CloudStreet.WinForms.Controls"> ' REQUIRED for XML CODE Generator

Namespace SupplierInvoice.List

  Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

#Region "Static Fields"

    ' ****************************
    ' * Don't Add Anything Here. *
    ' ****************************

#End Region

#Region "Header Panel Controls"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel Controls"

    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label

#End Region

#Region "Screen Controls"

    Public Property AppScreenID As Integer? = 251

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    Public Property AddSupplierInvoiceButton As Button

    Public Property ExportReportButton As Button

#End Region

#Region "Filter Field Selectors"

    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox

    Public Property DBSearchTextFilterTextBox_Label As Label

    Public Property SupplierIDFilterSelector As NonMaskedTextBox

    Public Property SupplierID As Integer?

    Public Property SupplierIDFilterSelector_Button As Button

    Public Property SupplierIDFilterSelector_Label As Label

    Public Property CurrencyIDFilterComboBox As ComboBox

    Public Property CurrencyIDFilterComboBox_Label As Label

    Public Property DateFromFilterDatePicker As DatePicker

    Public Property DateFromFilterDatePicker_Label As Label

    Public Property DateToFilterDatePicker As DatePicker

    Public Property DateToFilterDatePicker_Label As Label

#End Region

    Public Property Grid As Grid

    Public Sub New(configuration As Configuration)
      _cfg = configuration

#Region "Header Initialization"

      HeaderPanelTitleLabel = New Label With {
                     .Font = StyleHelper.GetFont(14, False, False),
                     .ForeColor = Color.White,
                     .Caption = "Supplier Invoices"
                  }

      HeaderPanelSubTitleLabel = New Label With {
                     .Font = StyleHelper.GetFont(12, False, False),
                     .ForeColor = Color.Yellow
                  }

      HeaderPanelUserInfoLabel = New Label With {
                     .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
                     .AutoSize = False,
                     .Font = StyleHelper.GetFont(8.25, False, False),
                     .ForeColor = Color.White,
                     .TextAlignment = ContentAlignment.TopRight
                  }
#End Region

#Region "Filter Panel Initialization"

      FilterPanelExpandedFilterLabel = New Label With {
                      .Caption = "Filters",
                      .Font = StyleHelper.GetFont(14, False, False),
                      .ForeColor = Color.White
                   }

      FilterPanelCollapsedFilterLabel = New Label With {
                     .Caption = "Filters",
                     .Font = StyleHelper.GetFont(14, False, False),
                     .ForeColor = Color.White,
                     .TextOrientation = Orientation.Vertical
                  }

      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

      Filter_ValidationLabel = New Label With {
        .Caption = "",                                            ' NOTE: do not allow user to change
        .Font = StyleHelper.GetFont(8, True, False),
        .ForeColor = Color.FromArgb(255, 247, 91)
      }

#End Region

#Region "Screen Controls Initialization"

      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      GridTab = New Tab With {.Name = "Grid", .Caption = "Supplier Invoices"}
      GridTab.ControlPermissions.SecurityGroup = "Supplier Invoices"

      AddSupplierInvoiceButton = New Button With {.Caption = "&Add Supplier Invoice", .Height = 29, .Name = "AddSupplierInvoice", .IsDataAction = True}
      AddSupplierInvoiceButton.ControlPermissions.SecurityGroup = "Supplier Invoices"

      ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Height = 29, .Name = "ExportReport", .IsDataAction = False}
      ExportReportButton.ControlPermissions.SecurityGroup = "Supplier Invoices"

#End Region

#Region "Filter Controls Initialization"

      DBSearchTextFilterTextBox = New NonMaskedTextBox With {.IsFilter = True, .Height = 23, .Name = "DBSearchTextFilterTextBox"}
      DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
      DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      SupplierIDFilterSelector = New NonMaskedTextBox With {.IsFilter = True, .Height = 23, .Name = "SupplierIDFilterSelector"}
      SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.GetFromCaller

      SupplierIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Supplier:"}
      SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.GetFromCaller

      SupplierIDFilterSelector_Button = New Button With {.Caption = ">>"}

      CurrencyIDFilterComboBox = New ComboBox With {.IsFilter = True, .Height = 23, .Name = "CurrencyIDFilterComboBox"}
      CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      CurrencyIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Currency:"}
      CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      DateFromFilterDatePicker = New DatePicker With {.IsFilter = True, .Height = 23, .Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
      DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      DateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "From Date:"}
      DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      DateToFilterDatePicker = New DatePicker With {.IsFilter = True, .Height = 23, .Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
      DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

      DateToFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "To Date:"}
      DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.DenyAccess

#End Region

#Region "Grid Initialization"

      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.CurrencyID = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.CURRENCYID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.InvoiceID = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.INVOICEID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SupplierID = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.SUPPLIERID, ColumnType.Decimal, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.InvoiceNo = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.INVOICENO, ColumnType.Text, "Invoice" & vbCrLf & "No", Nothing, PinnedColumnPosition.None, PermissionType.GetFromCaller, False, False, False, False, 25, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.InvoiceDate = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.INVOICEDATE, ColumnType.Text, "Invoice Date", 90, PinnedColumnPosition.None, PermissionType.GetFromCaller, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      Grid_Columns.SupplierName = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier Name", Nothing, PinnedColumnPosition.None, PermissionType.GetFromCaller, False, False, False, False, 50, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.CurrencyCode = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.CURRENCYCODE, ColumnType.Text, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.GetFromCaller, False, False, False, False, 3, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.TotalExcVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.TOTALEXCVAT, ColumnType.Decimal, "Total Exc VAT", 90, PinnedColumnPosition.None, PermissionType.GetFromCaller, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      Grid_Columns.TotalVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.TOTALVAT, ColumnType.Decimal, "Total VAT", 90, PinnedColumnPosition.None, PermissionType.GetFromCaller, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
      Grid_Columns.TotalIncVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.TOTALINCVAT, ColumnType.Decimal, "Total Inc VAT", 90, PinnedColumnPosition.None, PermissionType.GetFromCaller, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

      Grid_Columns.EditSupplierInvoiceButton = New GridColumn("GRID_EDITSUPPLIERINVOICEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.DenyAccess, True, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.SupplierInvoice.Fields.INVOICEID, PermissionType.DenyAccess, False, False, False, False, False, False, "Supplier Invoices", False, Nothing, Nothing, Nothing, False, False)

      Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
      Tabs.UseCustomKeyHandlers(_cfg)

#End Region

    End Sub

    Friend Structure Grid_Columns

      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property CurrencyID As GridColumn
      Public Shared Property InvoiceID As GridColumn
      Public Shared Property SupplierID As GridColumn
      Public Shared Property InvoiceNo As GridColumn
      Public Shared Property InvoiceDate As GridColumn
      Public Shared Property SupplierName As GridColumn
      Public Shared Property CurrencyCode As GridColumn
      Public Shared Property TotalExcVAT As GridColumn
      Public Shared Property TotalVAT As GridColumn
      Public Shared Property TotalIncVAT As GridColumn

      Public Shared Property EditSupplierInvoiceButton As GridColumn

    End Structure

  End Class

End Namespace
