' Creates and configures the controls for a purchase order delivery check-in list screen: header
' labels, a filter panel with expanded and collapsed captions, the filter inputs with their
' captions, a bulk action button, two tabs and a two-level grid of orders over their lines. All
' the work happens in the constructor, in a fixed order: loose controls first, then the shared
' column properties of the nested Grid_Columns structure, then the Grid, and last the tab strip.
' The Grid is handed only the structure's type, so the columns are filled before it is built. The
' tab strip wraps the two tabs made earlier. Nothing here loads data, and the nullable id
' properties and the report property stay Nothing until other code sets them.
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList
Namespace PurchaseOrder_DeliveryCheckIn.List
''' <summary>
''' Exposes every control as a public property so screen code can reach them after construction.
''' Only the three header labels are bound to IFields members; the other properties belong to this
''' class alone.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Kept only so the constructor's final step can pass it to the tab strip's key handling; no
    ''' other shown member reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The six filter panel controls below are all created in the constructor. The two "Filters"
    ''' labels differ only in that the collapsed one is drawn with vertical text orientation.
    ''' </summary>
    Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Starts with a blank caption and a small bold font; nothing in this class writes a message
    ''' into it.
    ''' </summary>
    Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Nullable, but each new instance starts at 301 unless a caller overwrites it; nothing in this
    ''' class reads or changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 301
    ''' <summary>
    ''' Built last in the constructor, because it takes the already created GridTab and
    ''' DeliveryCheckInReportTab as its contents.
    ''' </summary>
    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
    Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property DeliveryCheckInReportTab As CloudStreet.WinForms.Layout.Tabs.Tab
    ''' <summary>
    ''' Not assigned by the constructor, so it is Nothing until other code supplies a report object
    ''' for the second tab.
    ''' </summary>
    Public Property DeliveryCheckInReport_TabReport As QUAVIRA.Common.Reports.DeliveryCheckIn.Custom.Report
    Public Property AddPurchaseOrder_DeliveryCheckInMultiButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DeliveryLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property DeliveryLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The selector is a plain text box with a separate "&gt;&gt;" button; the supplier's numeric
    ''' id is held apart from it in SupplierID.
    ''' </summary>
    Public Property SupplierIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Nullable and never set here, so it stays Nothing, meaning no supplier chosen, until screen
    ''' code assigns it.
    ''' </summary>
    Public Property SupplierID As Integer?
    Public Property SupplierIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SupplierIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Typed Of Integer, so the purchase order number filter holds whole numbers only; the bounds
    ''' set in the constructor fit inside the Integer range.
    ''' </summary>
    Public Property PurchaseOrderNoFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property PurchaseOrderNoFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryFromDateFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DeliveryFromDateFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DeliveryToDateFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DeliveryToDateFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Nullable order id that nothing in this class sets; it stays Nothing after construction.
    ''' </summary>
    Public Property DeliveryCheckInReport_PurchaseOrderIDFilter As Integer?
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' All members are Shared, so there is one set of column objects for the whole process, not one
    ''' per Fields instance. Each time a Fields is constructed it replaces every column here, and
    ''' any earlier instance then sees the newer objects.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ properties hold state and error columns. They are named by literal
        ''' strings rather than by data access field constants.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Order-level columns; each of them is built from a field constant of the
        ''' PurchaseOrder_DeliveryCheckInList fields type.
        ''' </summary>
        Public Shared Property DeliveryLocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderNo As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PurchaseOrderNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ScheduledDeliveryDate As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SupplierName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property OrderStatusName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ViewPurchaseOrder_DeliveryButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditPurchaseOrder_DeliveryCheckInButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Line-level columns. Each one is built from a field constant of the
        ''' PurchaseOrderLine_DeliveryCheckInList fields type, so a change to one of these columns
        ''' goes with the line list, not the order list.
        ''' </summary>
        Public Structure Child
            Public Shared Property DeliveryLocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PurchaseOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeliveryDefaultStockLocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeliveryQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property FaultyQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property RejectQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property NonDeliveryQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property OutstandingQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortNotes As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeliveryStatusName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditPurchaseOrderLine_DeliveryCheckInButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure
    End Structure
    ''' <summary>
    ''' Runs every setup step in one pass. After it returns, every property is populated except
    ''' SupplierID, DeliveryCheckInReport_PurchaseOrderIDFilter, DeliveryCheckInReport_TabReport and
    ''' any value already defaulted in its declaration.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' The title and subtitle use fonts of 14 and 12 points from StyleHelper. The subtitle gets
        ' no caption here, so it starts empty of text.
        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Delivery Check-In"}
        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption is read from the current user once, at construction, as display name, a
        ' spaced hyphen, then role; it does not follow later changes to the user. AutoSize is off,
        ' so the label keeps its given size and the text sits at the top right.
        Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

        Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
        Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' Every filter panel button here is 29 high, matching the bulk action button further down,
        ' while the filter inputs use 23.
        Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
        ' The ampersands follow the WinForms mnemonic convention, marking F in "Filter", L in
        ' "Clear" and, further down, R in "Mark All Delivered".
        Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        ' The three-argument FromArgb takes red, green and blue at full opacity, so 255, 247, 91
        ' gives a pale yellow that stands out against the white filter captions.
        Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' The two "Filters" captions and the validation label are given permission type None,
        ' unlike the supplier selector, which gets ReadOnly.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' The Name "Grid" is the same string the TabStrip constructor receives at the end of the
        ' constructor, so renaming this tab means changing both.
        Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Delivery Check-In"}
        ' Both tabs, the bulk button and every captioned grid column carry the same "Deliveries"
        ' security group, so one group covers all of them.
        Me.GridTab.ControlPermissions.SecurityGroup = "Deliveries"
        Me.DeliveryCheckInReportTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {.Name = "DeliveryCheckInReport", .Caption = "Delivery Check-In Sheet"}
        Me.DeliveryCheckInReportTab.ControlPermissions.SecurityGroup = "Deliveries"


        ' IsDataAction is set only on this button among the controls created here. Its Name drops
        ' the "Button" suffix that the property name carries.
        Me.AddPurchaseOrder_DeliveryCheckInMultiButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "Ma&rk All Delivered", .Name = "AddPurchaseOrder_DeliveryCheckInMulti", .Height = 29, .IsDataAction = True}
        Me.AddPurchaseOrder_DeliveryCheckInMultiButton.ControlPermissions.SecurityGroup = "Deliveries"

        ' The only filter marked IsRequired. Its label caption ends in an asterisk to match, while
        ' every other filter is optional.
        Me.DeliveryLocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "DeliveryLocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        Me.DeliveryLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.DeliveryLocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Delivery Depot: *"}
        Me.DeliveryLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        ' The selector and its label get permission type ReadOnly, while every other filter input
        ' and label gets None.
        Me.SupplierIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
        Me.SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.SupplierIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
        Me.SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ' Unlike the other filter controls, the selector's ">>" button gets no Name, no height and
        ' no permission setting here.
        Me.SupplierIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>"}
        ' "d0" shows whole numbers without padding, so 1234 displays as 1234. The bounds of plus
        ' and minus 2,000,000,000 sit inside the Integer limits of about 2,147,483,647. The
        ' placeholder text shows while the box is empty.
        Me.PurchaseOrderNoFilterTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "PurchaseOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
        Me.PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.PurchaseOrderNoFilterTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "PO No:"}
        Me.PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' The "dd/MM/yyyy" format puts the day first. Both bounds are written as 01/01, so CDate
        ' reads them as the first of January in 1900 and 2050 whatever the culture's day and month
        ' order.
        Me.DeliveryFromDateFilterDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "DeliveryFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        Me.DeliveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.DeliveryFromDateFilterDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Delivery Date From:"}
        Me.DeliveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        ' Uses the same format and bounds as the From picker. Nothing here checks that the To date
        ' falls on or after the From date.
        Me.DeliveryToDateFilterDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "DeliveryToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        Me.DeliveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None
        Me.DeliveryToDateFilterDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.ForeColor = Color.White, .Caption = "Delivery Date To:"}
        Me.DeliveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.None

        ' The state and error columns share one argument pattern: Field type, no caption, no
        ' pinning, permission Full and middle-left alignment.
        Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Field, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Field, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Field, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Field, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' COLUMN_ERRORBUTTON is the only one of the six with a value, 21, in the fourth argument
        ' and the only one pinned to the left.
        Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Field, Nothing, 21, PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Field, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The data access Fields types are written out in full because this class is also named
        ' Fields. Both imported namespaces reach a member of that name as well.
        Grid_Columns.DeliveryLocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.DELIVERYLOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PurchaseOrderNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.SUPPLIERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These Child key columns repeat the order-level key names but read them from the line
        ' list's fields, and they add PURCHASEORDERLINEID, which has no order-level equivalent.
        Grid_Columns.Child.DeliveryLocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.DELIVERYLOCATIONID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PURCHASEORDERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.PurchaseOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PURCHASEORDERLINEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.PurchaseOrderNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PURCHASEORDERNO, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.SupplierID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.SUPPLIERID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.TrafficLightID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.TRAFFICLIGHTID, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The captioned columns are read-only for the "Deliveries" group. A caption string is
        ' passed as the third argument, and a number such as 21 or 50 is passed in the eleventh
        ' slot.
        Grid_Columns.PurchaseOrderNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERNOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Order No", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "dd MMM yyyy" renders a two-digit day, the culture's abbreviated month name and a
        ' four-digit year. The same pattern is passed in both format slots and the column is
        ' centred.
        Grid_Columns.ScheduledDeliveryDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.SCHEDULEDDELIVERYDATE, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Scheduled Delivery", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.SupplierName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.SUPPLIERNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Supplier", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OrderStatusName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.ORDERSTATUSNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "PO Status", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PURCHASEORDERLINENOTEXT, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Line No", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PRODUCTFULLNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Product", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 156, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf embeds a line break between the two caption words; the quantity captions
        ' below use the same device.
        Grid_Columns.Child.DeliveryDefaultStockLocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.DELIVERYDEFAULTSTOCKLOCATIONNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Delivery" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The first format, "#####,###,###,###,##0.###", adds group separators, always shows at
        ' least one integer digit and keeps up to three decimals. With a culture that groups by
        ' comma, 1234.5 shows as 1,234.5 and 0 shows as 0. The second, "g3", keeps three
        ' significant digits, so 12.345 becomes 12.3 and 1234.5 becomes 1.23E+03.
        Grid_Columns.Child.ItemQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.ITEMQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, "Order" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.Child.DeliveryQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.DELIVERYQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, "Delivered" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.Child.FaultyQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.FAULTYQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, "Faulty" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.Child.RejectQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.REJECTQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, "Rejected" & vbCrLf & "Item Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.Child.NonDeliveryQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.NONDELIVERYQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, "Non-delivery" & vbCrLf & "Qty", 90, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Unlike the other quantity columns it is 60 wide rather than 90, and it uses "n0" in both
        ' slots. That format rounds to a whole number with group separators, so 12345 shows as
        ' 12,345 where commas group digits.
        Grid_Columns.Child.OutstandingQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.OUTSTANDINGQTY, CloudStreet.WinForms.Controls.Grids.ColumnType.Number, "Outstanding" & vbCrLf & "Item Qty", 60, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.Child.ShortNotes = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.SHORTNOTES, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Notes", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Child.DeliveryStatusName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.DELIVERYSTATUSNAME, CloudStreet.WinForms.Controls.Grids.ColumnType.Field, "Status", Nothing, PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A button column pinned to the right, 128 wide, with permission None. Its seventh and
        ' eighth arguments are False, unlike the two "Delivered >>" buttons.
        Grid_Columns.ViewPurchaseOrder_DeliveryButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_VIEWPURCHASEORDER_DELIVERYBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Check-In Sheet >>", 128, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The order-level "Delivered >>" button differs from the "Check-In Sheet >>" button in its
        ' seventh and eighth arguments, which are True, True.
        Grid_Columns.EditPurchaseOrder_DeliveryCheckInButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_EDITPURCHASEORDER_DELIVERYCHECKINBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Delivered >>", 95, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.None, True, True, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The line-level twin of the order-level "Delivered >>" button, with identical arguments
        ' apart from its name, so the same settings apply to both grid levels.
        Grid_Columns.Child.EditPurchaseOrderLine_DeliveryCheckInButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_EDITPURCHASEORDERLINE_DELIVERYCHECKINBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "Delivered >>", 95, PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.None, True, True, False, False, Nothing, Nothing, Nothing, "Deliveries", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid receives GetType(Grid_Columns) rather than column objects, so the link to its
        ' columns runs through the shared properties filled above; those assignments must stay
        ' ahead of this line. The later arguments name the line list's PURCHASEORDERLINEID and the
        ' PURCHASEORDERID field from both lists. Keep them in step with the Child columns, which
        ' read from the line list.
        Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERID, CloudStreet.WinForms.Security.PermissionType.None, False, True, True, True, False, False, "Deliveries", False, QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PURCHASEORDERLINEID, QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERID, QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.Fields.PURCHASEORDERID, False, False)
        ' The tab list fixes the order as grid first, report second. The trailing "Grid" matches
        ' GridTab's Name.
        Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {GridTab, DeliveryCheckInReportTab}, "Grid")
        ' Called only after the tab strip exists, and passes the configuration stored at the start
        ' of the constructor; this is the one place the shown code uses _cfg.
        Me.Tabs.UseCustomKeyHandlers(_cfg)


    End Sub

End Class

End Namespace
