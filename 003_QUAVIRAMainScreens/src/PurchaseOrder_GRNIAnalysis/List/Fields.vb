' Builds every control of the GRNI analysis list screen in one constructor: header labels, a
' collapsible filter panel, three filter inputs, an export button, a one-tab strip and a grid.
' Every control is created with captions, fonts and sizes and given its permission settings, and
' most visible items are tied to the "Purchases" security group. Grid columns are stored as shared
' properties on the nested Grid_Columns structure, and the grid receives that structure's type
' rather than a list of columns. All control properties stay Nothing until the constructor has
' run, so it must complete before any of them is read.
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls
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
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace PurchaseOrder_GRNIAnalysis.List

	Public Class Fields
		Implements IFields

		''' <summary>
		''' Nullable and writable, starting at 214 for each new instance; nothing in this class
		''' changes it.
		''' </summary>
		Public Property AppScreenID As Integer? = 214


		''' <summary>
		''' ReadOnly, so only the constructor can set it; within this class its one use is the tab
		''' strip's key handlers at the end of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration


		Public Sub New(ByVal configuration As Configuration)
			' Assigned first so that the configuration is held before the tab strip setup at the
			' end of the constructor needs it.
			_cfg = configuration

			' HeaderPanel
			HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "GRNI Analysis"}
			' Created without a caption, so the subtitle shows nothing until a caption is assigned
			' elsewhere.
			HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
			' The caption is built once, as display name, a spaced dash, then role, from
			' CurrentUser at construction, so later changes to the current user are not reflected.
			' AutoSize is off so the TopRight alignment places the text against the right edge of
			' the label's fixed width.
			HeaderPanelUserInfoLabel = New Label() With {.Caption = CurrentUser.DisplayName & " - " & CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}


			' FilterPanel
			FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
			' The collapsed label shows the same "Filters" caption as the expanded one but with
			' vertical text, to fit a narrow collapsed panel.
			FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			' The "<<" and ">>" buttons come as a pair for collapsing and expanding the panel;
			' their click handling is not set here.
			FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
			' In the Windows mnemonic convention, the ampersand makes the next letter the access
			' key, giving F for Filter and L for Clear.
			FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
			' Starts with an empty caption, so no message shows until one is set; bold 8pt in an
			' opaque yellow to stand out on the panel.
			Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

			' Control permissions
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
			' Only the three filter-panel labels get PermissionType.None here; the four panel
			' buttons keep their default permission settings.
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None


			' Tabs
			GridTab = New Tab() With {.Name = "Grid", .Caption = "GRNI Analysis"}
			' Same "Purchases" group string as the export button, the visible columns and the
			' grid, so the spelling must match in all of them.
			GridTab.ControlPermissions.SecurityGroup = "Purchases"

			' Buttons
			ExportReportButton = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}

			' Button permissions
			ExportReportButton.ControlPermissions.SecurityGroup = "Purchases"

			' Filters
			SupplierIDFilterSelector = New NonMaskedTextBox() With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
			' Supplier filter is a plain text box with a ">>" button beside it; the numeric
			' supplier id is held separately in the SupplierID property. Its box and label use
			' PermissionType.Menu, unlike the currency and date filters, which use None.
			SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Menu
			SupplierIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
			SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Menu
			' Unlike the other filter controls, this button gets no Name and no permission
			' settings.
			SupplierIDFilterSelector_Button = New Button() With {.Caption = ">>"}

			' No items are loaded into the combo box here.
			CurrencyIDFilterComboBox = New ComboBox() With {.Name = "CurrencyIDFilterComboBox", .IsFilter = True, .Height = 23}
			CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			CurrencyIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Currency:"}
			CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
			' Required, and limited to 1900 through 2050. Both bounds are the first of January, so
			' CDate gives the same dates whichever day/month order the current culture uses.
			OrderFromDateFilterDatePicker = New DatePicker() With {.Name = "OrderFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
			OrderFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
			' The trailing asterisk matches IsRequired on the picker above.
			OrderFromDateFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Order Date From: *"}
			OrderFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' Grid Columns
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only bookkeeping column with a width (21) and a pinned position (left).
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The four id columns are numeric and hidden. PurchaseOrderID's field name is also
			' passed to the grid as its key field, so renaming that constant affects both.
			Grid_Columns.CurrencyID = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.CURRENCYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SupplierID = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Arguments are positional. Visible columns set a caption third, an optional width
			' fourth, PermissionType.Menu sixth and the "Purchases" group fourteenth, so any new
			' column must keep this order.
			Grid_Columns.PurchaseOrderNoText = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.PURCHASEORDERNOTEXT, ColumnType.Text, "Order No", Nothing, PinnedColumnPosition.None, PermissionType.Menu, False, False, False, False, 21, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Declared as a Text column but given the "dd MMM yyyy HH:mm" format twice, and
			' centred, unlike the other text columns.
			Grid_Columns.OrderDateTime = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.ORDERDATETIME, ColumnType.Text, "Order Date", 140, PinnedColumnPosition.None, PermissionType.Menu, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			Grid_Columns.AddedByUserDisplayName = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Text, "Purchase By", Nothing, PinnedColumnPosition.None, PermissionType.Menu, False, False, False, False, 30, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SupplierName = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Menu, False, False, False, False, 50, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OrderStatusName = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.ORDERSTATUSNAME, ColumnType.Text, "Order Status", Nothing, PinnedColumnPosition.None, PermissionType.Menu, False, False, False, False, 25, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf splits the header into two lines, "PO Total" over "Inc Credit"; "c2" is the
			' .NET currency format with two decimals, right-aligned.
			Grid_Columns.TotalIncCreditExcVAT = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.TOTALINCCREDITEXCVAT, ColumnType.Numeric, "PO Total" & vbCrLf & "Inc Credit", 90, PinnedColumnPosition.None, PermissionType.Menu, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
			' The only column with ColumnSummaryType.Sum, with its summary also formatted "c2", so
			' GRNI values get a total where the grid shows summaries.
			Grid_Columns.GRNIValue = New GridColumn(PurchaseOrder_GRNIAnalysisList.Fields.GRNIVALUE, ColumnType.Numeric, "GRNI Value", 90, PinnedColumnPosition.None, PermissionType.Menu, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
			' The edit button column is named by a literal string, pinned right at width 29, and
			' is the only column with True in the seventh argument and PermissionType.None.
			Grid_Columns.EditPurchaseOrderButton = New GridColumn("GRID_EDITPURCHASEORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Grid
			Grid = New Grids.Grid(NameOf(Grid), GetType(Grid_Columns), PurchaseOrder_GRNIAnalysisList.Fields.PURCHASEORDERID, PermissionType.None, False, False, True, False, False, False, "Purchases", False, Nothing, Nothing, Nothing, False, False)

			' NameOf(Grid) yields "Grid", which matches the grid's own name and the tab's Name, so
			' the single tab and the grid refer to each other by that string.
			Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), NameOf(Grid))
			' Needs _cfg, which is why the configuration is stored at the top of the constructor.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub


#Region "Controls"


#Region "Header Panel"
		''' <summary>
		''' Only these three header labels implement IFields members; every other control property
		''' is reachable only through the Fields type.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Filter Panel"
		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		Public Property Filter_ValidationLabel As Label
#End Region

#Region "Tabs"
		Public Property Tabs As TabStrip
		Public Property GridTab As Tab
#End Region

		Public Property ExportReportButton As Button

#Region "Filters"
		Public Property SupplierIDFilterSelector As NonMaskedTextBox
		''' <summary>
		''' Not a control: a nullable supplier id that the constructor never sets, so it starts as
		''' Nothing.
		''' </summary>
		Public Property SupplierID As Integer?
		Public Property SupplierIDFilterSelector_Button As Button
		Public Property SupplierIDFilterSelector_Label As Label
		Public Property CurrencyIDFilterComboBox As ComboBox
		Public Property CurrencyIDFilterComboBox_Label As Label
		Public Property OrderFromDateFilterDatePicker As DatePicker
		Public Property OrderFromDateFilterDatePicker_Label As Label
#End Region

#Region "Grid"
		Public Property Grid As Grid
#End Region

#End Region

#Region "Modals"

#End Region

#Region "Web Platform Only"
#End Region

#Region "Grid Columns"

		''' <summary>
		''' Holds only shared properties, so every Fields instance uses one set of column objects,
		''' and each new instance's constructor replaces them all.
		''' </summary>
		Friend Structure Grid_Columns

			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn


			Public Shared Property CurrencyID As GridColumn
			Public Shared Property PurchaseOrderID As GridColumn
			Public Shared Property SupplierID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property PurchaseOrderNoText As GridColumn
			Public Shared Property OrderDateTime As GridColumn
			Public Shared Property AddedByUserDisplayName As GridColumn
			Public Shared Property SupplierName As GridColumn
			Public Shared Property OrderStatusName As GridColumn
			Public Shared Property TotalIncCreditExcVAT As GridColumn
			Public Shared Property GRNIValue As GridColumn
			Public Shared Property EditPurchaseOrderButton As GridColumn

		End Structure

#End Region

	End Class

End Namespace
