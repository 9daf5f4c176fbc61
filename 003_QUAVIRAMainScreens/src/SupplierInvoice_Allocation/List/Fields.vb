' Builds every control a supplier invoice allocation list screen needs, fills them in as
' properties, and hands them to the CloudStreet screen framework through IFields. The constructor
' creates controls in a fixed order. First the header and filter panel labels and buttons, then
' the grid tab and its Save/Cancel buttons, then the supplier and date filter inputs. Next it
' assigns each shared Grid_Columns column, then the Grid, which receives only the Grid_Columns
' type and not the columns themselves. The tab strip comes last because it is built from the grid
' tab, and it is the only place the stored configuration is used.
Imports CloudStreet
Imports CloudStreet.WinForms

Namespace SupplierInvoice_Allocation.List

    ''' <summary>
    ''' Holds no behaviour beyond construction: the properties are created once in New and read by
    ''' whatever consumes IFields. Only the three header labels are bound to the interface
    ''' explicitly.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Kept only so the tab strip can be given it in UseCustomKeyHandlers at the end of the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Filter Panel Fields "

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Nullable screen key that defaults to 258 for every instance, unless a caller assigns
        ''' another value or Nothing after construction.
        ''' </summary>
        Public Property AppScreenID As System.Nullable(Of Int32) = 258

#End Region ' Filter Panel Fields

#Region " Main Panel Fields "

        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

        Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

        Public Property GridSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property GridCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

#End Region ' Main Panel Fields

#Region "Filter Panel"

        Public Property SupplierIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Plain nullable value with no control behind it, and nothing in this class sets it. It
        ''' starts as Nothing, separate from the text in SupplierIDFilterSelector.
        ''' </summary>
        Public Property SupplierID As System.Nullable(Of Int32)
        Public Property SupplierIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property SupplierIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property DateFromFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
        Public Property DateFromFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property DateToFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
        Public Property DateToFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label

#End Region '' Filter Panel

#Region "Grid"

        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

#End Region '' Grid

#Region "Constructor"

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

#Region " Filter Panel Fields "

            ' The main title and the grid tab caption use the same text. Rename both together if
            ' the screen name changes.
            Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label() With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Supplier Inv Allocations"
            }

            ' No caption is set here, so the subtitle stays blank until something outside the
            ' constructor assigns one.
            Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label() With {
               .Font = WinForms.Helpers.StyleHelper.GetFont(12),
               .ForeColor = Color.Yellow
           }

            ' The caption is read from the current user once, when this object is built, so it
            ' does not follow a later change of user. AutoSize is off so that TopRight alignment
            ' places the text against the right edge of the size the layout gives it.
            Me.HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = WinForms.Helpers.StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            Me.FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White
            }

            ' Same text and font as the expanded label but drawn vertically, so it fits the narrow
            ' strip shown when the filter panel is collapsed.
            Me.FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            Me.FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            Me.FilterPanelExpandButton = New WinForms.Controls.Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' The ampersand marks the WinForms access key: Alt+F here, Alt+L for Clear, Alt+C for
            ' Cancel and Alt+S for Save.
            Me.FilterPanelFilterButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = "&Filter",
                .Height = 29
            }

            Me.FilterPanelClearButton = New WinForms.Controls.Buttons.Button() With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Starts with an empty caption, so it takes no visible space until a message is
            ' written. FromArgb(255, 247, 91) gives a pale yellow, close to the subtitle's
            ' Color.Yellow.
            Me.Filter_ValidationLabel = New WinForms.Controls.Labels.Label With {
                .Caption = "",
                .Font = WinForms.Helpers.StyleHelper.GetFont(8, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            'We don't want labels in design mode on the filter form
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Unlike these labels, the supplier selector and its label below get Read rather than
            ' None. The date pickers and their labels get None.
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None

#End Region ' Filter Panel Fields

#Region " Main Panel Fields "

            ' The tab's Name "Grid" is also passed to the TabStrip at the end of the constructor
            ' to pick it out. Changing one without the other breaks that lookup.
            Me.GridTab = New WinForms.Layout.Tabs.Tab With {
                .Name = "Grid",
                .Caption = "Supplier Inv Allocations"
            }

            ' The tab, Save button, grid and most data columns share the "Supplier Invoices"
            ' group, so permissions for this screen are governed through that one name.
            Me.GridTab.ControlPermissions.SecurityGroup = "Supplier Invoices"

            ' DefaultTabStop is off on both grid buttons, so tabbing through the screen does not
            ' stop on them by default.
            Me.GridCancelButton = New WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save is flagged as a data action and carries a security group. Cancel has neither.
            Me.GridSaveButton = New WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Supplier Invoices"


#End Region ' Main Panel Fields

#Region "Filter Panel"
            ' IsFilter marks this box, and the two date pickers below, as filter inputs rather
            ' than grid data. Height 23 matches the date pickers.
            Me.SupplierIDFilterSelector = New WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "SupplierIDFilterSelector",
            .IsFilter = True,
            .Height = 23
            }

            Me.SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Read

            Me.SupplierIDFilterSelector_Label = New WinForms.Controls.Labels.Label() With {
                    .ForeColor = System.Drawing.Color.White,
                .Caption = "Supplier:"
            }

            Me.SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Read

            ' Same ">>" caption as the filter panel expand button, but with no height set.
            Me.SupplierIDFilterSelector_Button = New WinForms.Controls.Buttons.Button() With {
                .Caption = ">>"
            }


            ' The display format puts the day first, so the third of April shows as 03/04 followed
            ' by the year. MinValue and MaxValue are given as strings in that same day-first
            ' layout.
            Me.DateFromFilterDatePicker = New WinForms.Controls.DateTimePickers.DatePicker() With {
                .Name = "DateFromFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = "01/01/1900",
                .MaxValue = "01/01/2050",
                .IsFilter = True,
                .Height = 23
            }

            Me.DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None

            Me.DateFromFilterDatePicker_Label = New WinForms.Controls.Labels.Label() With {
                .ForeColor = System.Drawing.Color.White,
                .Caption = "From Date:"
            }

            Me.DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None

            ' Configured identically to the From picker. Nothing here checks that From is on or
            ' before To.
            Me.DateToFilterDatePicker = New WinForms.Controls.DateTimePickers.DatePicker() With {
                .Name = "DateToFilterDatePicker",
                .FormatString = "dd/MM/yyyy",
                .MinValue = "01/01/1900",
                .MaxValue = "01/01/2050",
                .IsFilter = True,
                .Height = 23
            }

            Me.DateToFilterDatePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None

            Me.DateToFilterDatePicker_Label = New WinForms.Controls.Labels.Label() With {
                .ForeColor = System.Drawing.Color.White,
                .Caption = "To Date:"
            }

            Me.DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None


#End Region '' Filter Panel


#Region "Grid"
            ' Every column must be assigned before the Grid is constructed, because the Grid is
            ' handed only the Grid_Columns type. These six virtual columns carry the row state
            ' flags and error details, and all but the error button are pinned right.
            Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:="COLUMN_ISVALID", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)
            Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:="COLUMN_HASCHANGED", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)
            Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:="COLUMN_ISDELETED", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)
            Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:="COLUMN_ERRORFLAG", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)
            ' The only column here given neither left nor right pinning, with a fixed width of 21.
            Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:="COLUMN_ERRORBUTTON", ColumnType:=Controls.Grids.ColumnType.Virtual, Width:=21, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.None)
            Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:="COLUMN_ERRORTEXT", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)

            ' InvoiceID is also the Grid's PrimaryKey below, so this column's field name must
            ' match that key.
            Grid_Columns.InvoiceID = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICEID, ColumnType:=Controls.Grids.ColumnType.[Data], PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)

            Grid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.PURCHASEORDERID, ColumnType:=Controls.Grids.ColumnType.[Data], PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)

            Grid_Columns.SupplierID = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.SUPPLIERID, ColumnType:=Controls.Grids.ColumnType.[Data], PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right)

            ' Supplier name and invoice number are capped by MaxWidth at 50 and 25, unlike the
            ' fixed Width given to the date and amount columns.
            Grid_Columns.SupplierName = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.SUPPLIERNAME, displayname:="Supplier", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, MaxWidth:=50, SecurityGroup:="Supplier Invoices")

            Grid_Columns.InvoiceNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICENO, displayname:="Invoice No", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, MaxWidth:=25, SecurityGroup:="Supplier Invoices")

            ' Shows a date such as the third of April as 03 followed by the short month name and
            ' the year. The same format is used when editing.
            Grid_Columns.InvoiceDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICEDATE, displayname:="Invoice Date", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, Width:=90, Alignment:=System.Drawing.ContentAlignment.MiddleCenter, SecurityGroup:="Supplier Invoices", FormatString:="dd MMM yyyy", EditFormatString:="dd MMM yyyy")

            ' The custom format of seventeen # placeholders shows a whole number with no group
            ' separators, so 12345 displays as 12345, and a value of zero displays as empty.
            ' Editing uses d0, plain digits with no padding.
            Grid_Columns.PurchaseOrderNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.PURCHASEORDERNO, displayname:="PO No", ColumnType:=Controls.Grids.ColumnType.[Data], PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, Alignment:=System.Drawing.ContentAlignment.MiddleRight, Width:=60, SecurityGroup:="Supplier Invoices", FormatString:="#################", EditFormatString:="d0")

            ' Includes a 24-hour time, which is why it is wider (140) than the date-only Invoice
            ' Date column (90).
            Grid_Columns.OrderDateTime = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.ORDERDATETIME, displayname:="Order Date", ColumnType:=Controls.Grids.ColumnType.Virtual, PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, Width:=140, Alignment:=System.Drawing.ContentAlignment.MiddleCenter, SecurityGroup:="Supplier Invoices", FormatString:="dd MMM yyyy HH:mm", EditFormatString:="dd MMM yyyy HH:mm")

            ' The vbCrLf splits the header over two lines. The c2 format shows the current
            ' culture's currency symbol with two decimals, so 1234.5 appears as 1,234.50 after the
            ' symbol in an English culture.
            Grid_Columns.TotalIncVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.TOTALINCVAT, displayname:="Invoice Amt" & vbCrLf & "Inc VAT", ColumnType:=Controls.Grids.ColumnType.[Data], PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, Width:=90, Alignment:=System.Drawing.ContentAlignment.MiddleRight, SecurityGroup:="Supplier Invoices", FormatString:="c2", EditFormatString:="c2")

            Grid_Columns.TotalExcVAT = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.TOTALEXCVAT, displayname:="Invoice Amt" & vbCrLf & "Exc VAT", ColumnType:=Controls.Grids.ColumnType.[Data], PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, Width:=90, Alignment:=System.Drawing.ContentAlignment.MiddleRight, SecurityGroup:="Supplier Invoices", FormatString:="c2", EditFormatString:="c2")

            ' Uses the same c2 currency format and width as the two invoice totals, so the three
            ' amount columns line up.
            Grid_Columns.AllocatedAmt = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.ALLOCATEDAMT, displayname:="Allocated Amt", ColumnType:=Controls.Grids.ColumnType.[Data], PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType:=WinForms.Security.PermissionType.Read, Width:=90, Alignment:=System.Drawing.ContentAlignment.MiddleRight, SecurityGroup:="Supplier Invoices", FormatString:="c2", EditFormatString:="c2")

            ' The only column pinned left, and the only clickable button column. Its name is a
            ' literal rather than a data layer field, so it does not come from the invoice data.
            Grid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn(GridColumnName:="GRID_DELETEBUTTON", ColumnType:=Controls.Grids.ColumnType.Button, displayname:="X", PinColumn:=Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType:=WinForms.Security.PermissionType.None, SecurityGroup:="Supplier Invoices", Width:=22, IsClickable:=True)

            ' Built from the Grid_Columns type, keyed on INVOICEID, with the same security group
            ' as the tab and Save button.
            Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid(Name:="Grid", GridColumnStruct:=GetType(Grid_Columns), PermissionType:=WinForms.Security.PermissionType.None, PrimaryKey:=QUAVIRA.Common.DAL.Silos.SupplierInvoiceReconciliation.Fields.INVOICEID, SecurityGroup:="Supplier Invoices")

#End Region '' Grid


            ' The list holds only GridTab, and its Name is passed as the second argument to pick
            ' that tab out.
            Me.Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab) From {Me.GridTab}, Me.GridTab.Name)
            ' The only use of the stored configuration in this class.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#End Region ' Constructor

#Region "Grid Columns"

        ''' <summary>
        ''' Shared properties mean one set of columns for the whole application domain. Each new
        ''' Fields replaces the column objects that any earlier instance assigned.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property InvoiceID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property InvoiceNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property InvoiceDate As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property OrderDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TotalIncVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TotalExcVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property AllocatedAmt As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeleteButton As CloudStreet.WinForms.Controls.Grids.GridColumn

        End Structure

#End Region ' Grid Columns

    End Class

End Namespace
