' Builds the controls of a supplier list screen in one constructor and exposes them as properties:
' header labels, a collapsible filter panel, four filter inputs with captions, grid-tab buttons,
' column definitions and a tab strip holding a single grid tab. Every property is empty until the
' constructor runs, except AppScreenID, which has an initializer. Column definitions are stored in
' Shared properties of the nested Grid_Columns structure, so all instances of this class share
' them, and each new instance overwrites them. The columns are assigned before the Grid is
' created, and the Grid receives the structure's type rather than a list of columns.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Namespace Supplier.List
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Configuration passed to the constructor; it is read only when the tab strip's custom key
    ''' handlers are installed at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Header Panel "

    ''' <summary>
    ''' These three header labels are the only members here that implement IFields; the other
    ''' properties are public but not part of that interface.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region " Filter Panel "

    ''' <summary>
    ''' The constructor creates these buttons 29 pixels high with the captions "C&amp;lear",
    ''' "&amp;Filter", "&lt;&lt;" and "&gt;&gt;", and gives the two filter-panel labels the same
    ''' "Filters" caption, one of them with vertical text orientation.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button


#End Region

#Region " Filter_Validation "

    ''' <summary>
    ''' Starts with an empty caption.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

#End Region

#Region " Tab Strip "

    ''' <summary>
    ''' Nullable, and set by the property initializer before the constructor body runs, so it
    ''' already holds 262 when construction finishes; callers may replace it or set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 262
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    ''' <summary>
    ''' The constructor does not create this report object, so it stays Nothing until a caller
    ''' assigns it.
    ''' </summary>
    Public Property Report_TabReport As QUAVIRA.Common.Reports.Supplier.Excel.Report

#End Region

#Region " Grid Tab Buttons "
    ''' <summary>
    ''' Both buttons belong to the "Suppliers" security group; Add Supplier has IsDataAction set to
    ''' True and Export to Excel has it set to False.
    ''' </summary>
    Public Property AddSupplierButton As Button
    Public Property ExportToExcelButton As Button
#End Region

#Region " Filters "

    ''' <summary>
    ''' Each filter input is created with IsFilter True, a height of 23 and a Name equal to its
    ''' property name, and each has a white caption label beside it; every input and label is given
    ''' the Allowed design permission.
    ''' </summary>
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label
    Public Property SupplierTypeIDFilterComboBox As ComboBox
    Public Property SupplierTypeIDFilterComboBox_Label As Label
    Public Property CurrencyIDFilterComboBox As ComboBox
    Public Property CurrencyIDFilterComboBox_Label As Label
    Public Property IsActiveFilterCheckBox As CheckBox
    Public Property IsActiveFilterCheckBox_Label As Label

#End Region

#Region " Grid "

    Public Property Grid As Grid

    ''' <summary>
    ''' Holds one Shared GridColumn per grid column, so the values belong to the type, not to a
    ''' Fields instance; nothing here creates an instance of the structure, and its type is what the
    ''' Grid receives.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ columns are text columns with no caption and the Denied permission; only
        ''' the error-button column has a width (21) and a pinned position (left).
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property CurrencyID As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property SupplierTypeID As GridColumn
        Public Shared Property SupplierName As GridColumn
        Public Shared Property ShortAddressText As GridColumn
        Public Shared Property SupplierTypeName As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property AWRSCode As GridColumn
        Public Shared Property EditSupplierButton As GridColumn
    End Structure

#End Region

    ''' <summary>
    ''' Builds every control in a fixed order: header, filter panel, validation label, tab and
    ''' buttons, filters, grid columns, the grid and then the tab strip. The tab strip is built last
    ''' because it needs GridTab, which must already exist.
    ''' </summary>
    Sub New(ByVal configuration As CloudStreet.WinForms.Base.Configuration)
        _cfg = configuration

        Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Suppliers"}
        Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is read from the current user once, at construction; a display name "A" and
        ' role "B" produce "A - B", and later changes to the current user do not update it.
        Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        Me.FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        Me.FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' In each caption, the ampersand comes before the letter that serves as the access key,
        ' following the WinForms caption convention, so "&Filter" uses F and "C&lear" uses l.
        Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}


        ' The three-argument FromArgb call takes red 255, green 247 and blue 91, giving a pale
        ' yellow close to the yellow of the subtitle label.
        Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' These labels are given the Allowed design permission explicitly, as is each filter input
        ' and its label below; the header labels and panel buttons are not.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Allowed

        ' The tab, both buttons, the visible columns and the grid all use the same "Suppliers"
        ' security group string, so renaming it means changing every occurrence.
        Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Suppliers"} : GridTab.ControlPermissions.SecurityGroup = "Suppliers"
        Me.AddSupplierButton = New Button() With {.Caption = "&Add Supplier", .Name = "AddSupplier", .Height = 29, .IsDataAction = True} : Me.AddSupplierButton.ControlPermissions.SecurityGroup = "Suppliers"
        ' IsDataAction is set in a separate statement after the initializer, with the same effect
        ' as putting it in the With block.
        Me.ExportToExcelButton = New Button() With {.Caption = "&Export to Excel", .Name = "ExportToExcel", .Height = 29} : Me.ExportToExcelButton.IsDataAction = False : Me.ExportToExcelButton.ControlPermissions.SecurityGroup = "Suppliers"
        Me.DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.IsFilter = True, .Height = 23, .Name = "DBSearchTextFilterTextBox"} : Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Search:"} : Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.SupplierTypeIDFilterComboBox = New ComboBox() With {.IsFilter = True, .Height = 23, .Name = "SupplierTypeIDFilterComboBox"} : Me.SupplierTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.SupplierTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier Type:"} : Me.SupplierTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.CurrencyIDFilterComboBox = New ComboBox() With {.IsFilter = True, .Height = 23, .Name = "CurrencyIDFilterComboBox"} : Me.CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.CurrencyIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Currency:"} : Me.CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.IsActiveFilterCheckBox = New CheckBox() With {.IsFilter = True, .Height = 23, .Name = "IsActiveFilterCheckBox"} : Me.IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Allowed
        Me.IsActiveFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Active Only?:"} : Me.IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Allowed


        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The ID columns and IsActive take their names from the Supplier_List field constants and
        ' share the no-caption, Denied setup of the COLUMN_ columns; IsActive is the only
        ' check-box column.
        Grid_Columns.CurrencyID = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.CURRENCYID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsActive = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible columns get captions, the Inherit permission and the "Suppliers" security
        ' group; only the eleventh argument differs among them, taking the values 50, 164, 25, 3
        ' and 15.
        Grid_Columns.SupplierName = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortAddressText = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.SHORTADDRESSTEXT, ColumnType.Text, "Address", Nothing, PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, 164, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERTYPENAME, ColumnType.Text, "Type", Nothing, PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, 25, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrencyCode = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.CURRENCYCODE, ColumnType.Text, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, 3, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AWRSCode = New GridColumn(QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.AWRSCODE, ColumnType.Text, "AWRS Code", Nothing, PinnedColumnPosition.None, PermissionType.Inherit, False, False, False, False, 15, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only button column and the only column with the Allowed permission. Its name is a
        ' literal rather than a Supplier_List field constant, its caption is ">>", and it is 29
        ' wide and pinned right. Its seventh argument is True, while every other column has False
        ' there.
        Grid_Columns.EditSupplierButton = New GridColumn("GRID_EDITSUPPLIERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Allowed, True, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid receives the Grid_Columns type and uses the SUPPLIERID field constant, the same
        ' name as the SupplierID column, as its key field.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Supplier_List.Fields.SUPPLIERID, PermissionType.Allowed, False, False, False, False, True, False, "Suppliers", False, Nothing, Nothing, Nothing, False, False)
        ' The strip holds only GridTab, and "Grid" matches that tab's Name. This is the only place
        ' where the stored configuration is used.
        Me.Tabs = New TabStrip(New List(Of Tab) From {Me.GridTab}, "Grid") : Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub
End Class
End Namespace
