' Builds every control one stock-return list screen shows: header labels, a collapsible filter
' panel, filter inputs, and a two-level grid of purchase orders and their lines inside a single
' tab. The constructor does all the work in one pass. It styles each control and gives it a design
' permission, and gives most grid parts and the tab the "Stock Control" security group. Grid
' columns go into the shared properties of the nested Grid_Columns structures, and the Grid is
' then created from that structure's type, after all of them are filled in. The stored
' configuration is used only to set up key handling on the tab strip.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos

Namespace PurchaseOrder_StockReturn.List

	''' <summary>
	''' Holds the controls as public properties. Only the three header labels are reached through
	''' IFields; everything else is reached through this class directly.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region "Member declarations"
		''' <summary>
		''' Kept from the constructor; its only use in this class is the tab strip's key handler
		''' setup at the end of construction.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"

		Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
		Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
		Property FilterPanelClearButton As WinForms.Controls.Buttons.Button
		Property FilterPanelFilterButton As WinForms.Controls.Buttons.Button
		Property FilterPanelExpandedFilterLabel As WinForms.Controls.Labels.Label
		Property FilterPanelCollapsedFilterLabel As WinForms.Controls.Labels.Label
		Property FilterPanelCollapseButton As WinForms.Controls.Buttons.Button
		Property FilterPanelExpandButton As WinForms.Controls.Buttons.Button
		Property Filter_ValidationLabel As WinForms.Controls.Labels.Label

		''' <summary>
		''' The type is nullable, but every new instance starts with this fixed value rather than
		''' Nothing.
		''' </summary>
		Property AppScreenID As Integer? = 250

		Property Tabs As WinForms.Layout.Tabs.TabStrip

		Property GridTab As WinForms.Layout.Tabs.Tab

		Property DeliveryLocationIDFilterComboBox As ComboBox

		Property DeliveryLocationIDFilterComboBox_Label As WinForms.Controls.Labels.Label

		Property SupplierIDFilterSelector As NonMaskedTextBox
		''' <summary>
		''' Kept apart from the selector text box that shows the supplier. It starts as Nothing, and
		''' the constructor leaves it unset.
		''' </summary>
		Property SupplierID As Integer?

		Property SupplierIDFilterSelector_Button As WinForms.Controls.Buttons.Button
		Property SupplierIDFilterSelector_Label As WinForms.Controls.Labels.Label

		''' <summary>
		''' Typed as Integer, so the Min and Max bounds set in the constructor must stay inside
		''' Integer's range.
		''' </summary>
		Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
		Property PurchaseOrderNoFilterTextBox_Label As WinForms.Controls.Labels.Label

		Property OrderFromDateFilterDatePicker As DatePicker
		Property OrderFromDateFilterDatePicker_Label As WinForms.Controls.Labels.Label

		Property OrderToDateFilterDatePicker As DatePicker
		Property OrderToDateFilterDatePicker_Label As WinForms.Controls.Labels.Label

		Property Grid As WinForms.Controls.Grids.Grid

#End Region

#Region "Constructor"

		''' <summary>
		''' Each call overwrites the shared Grid_Columns properties. After a second Fields is built,
		''' those properties hold the second instance's column objects, even for code that still
		''' works with the first instance's Grid.
		''' </summary>
		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' Header Fields
			HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Return Stock"}
			' The sub-title gets only font and color here; it starts with no caption.
			HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
			' The caption joins the current user's display name and role with " - ". It is read
			' once at construction, so it will not follow a later change of user unless it is
			' reassigned.
			HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label With {.Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			' Filter Panel Fields
			FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
			' Differs from the expanded label only in its vertical text orientation; caption, font
			' and color are the same.
			FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			' The collapse, expand, filter and clear buttons all use a height of 29.
			FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
			FilterPanelFilterButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
			' Starts with an empty caption. FromArgb with three arguments takes red, green and
			' blue, here 255, 247 and 91: a pale yellow close to, but not the same as, the
			' subtitle's Color.Yellow.
			Filter_ValidationLabel = New WinForms.Controls.Labels.Label With {.Caption = "", .Font = WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

			' Of the filter panel items, only these three labels get a design permission; the four
			' buttons keep whatever default they have.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			' Tabs
			GridTab = New WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Return Stock"}
			' The tab carries the same "Stock Control" group as the grid and its visible columns.
			GridTab.ControlPermissions.SecurityGroup = "Stock Control"

			' Controls
			DeliveryLocationIDFilterComboBox = New ComboBox With {.Name = "DeliveryLocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
			' The delivery depot combo is the only filter set with IsRequired, which its label's
			' trailing asterisk echoes. No items are loaded into it here.
			DeliveryLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			DeliveryLocationIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Delivery Depot: *"}
			DeliveryLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			SupplierIDFilterSelector = New NonMaskedTextBox With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
			' The supplier selector and its label are Optional, while the other filter inputs and
			' labels are Mandatory.
			SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Optional

			SupplierIDFilterSelector_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Supplier:"}
			SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Optional

			' Unlike the text box beside it, the selector button gets no name, height or
			' permission.
			SupplierIDFilterSelector_Button = New WinForms.Controls.Buttons.Button With {.Caption = ">>"}

			' d0 prints the whole number with no padding or group separators, so 1234 shows as
			' 1234. The bounds of minus and plus two billion lie inside Integer's limit of about
			' 2.147 billion either way, so an accepted value always fits the Integer type.
			PurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "PurchaseOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
			PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			PurchaseOrderNoFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "PO No:"}
			PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			' Both date pickers show day, month and four-digit year separated by slashes, and
			' their limits are written as strings in the same day-first pattern.
			OrderFromDateFilterDatePicker = New DatePicker With {.Name = "OrderFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
			OrderFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			OrderFromDateFilterDatePicker_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Order Date From:"}
			OrderFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			' Same settings as the from-date picker; nothing in this class compares the two dates
			' with each other.
			OrderToDateFilterDatePicker = New DatePicker With {.Name = "OrderToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
			OrderToDateFilterDatePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			OrderToDateFilterDatePicker_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Color.White, .Caption = "Order Date To:"}
			OrderToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Mandatory

			' Grid Columns
			Grid_Columns.COLUMN_ISVALID = New WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden)
			' The bookkeeping columns for row state and errors are all Hidden and get no caption.
			' The error button column is the only one of them with a width, 21, and it is pinned
			' left.
			Grid_Columns.COLUMN_HASCHANGED = New WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden)
			Grid_Columns.COLUMN_ISDELETED = New WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORFLAG = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORBUTTON = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, WinForms.Security.PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORTEXT = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden)

			' The key and lookup ID columns of the order rows are built from name and type alone,
			' leaving caption, width and permission to the GridColumn defaults.
			Grid_Columns.DeliveryLocationID = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.DELIVERYLOCATIONID, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.PurchaseOrderID = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.PURCHASEORDERID, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.PurchaseOrderNo = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.PURCHASEORDERNO, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.SupplierID = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.SUPPLIERID, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.TrafficLightID = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.TRAFFICLIGHTID, WinForms.Controls.Grids.ColumnType.Dropdown)

			' The line-level ID columns follow the same pattern for the child rows, taking their
			' names from the line field set.
			Grid_Columns.Child.PurchaseOrderID = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.PURCHASEORDERID, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.Child.PurchaseOrderLineID = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.PURCHASEORDERLINEID, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.Child.PurchaseOrderNo = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.PURCHASEORDERNO, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.Child.SupplierID = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.SUPPLIERID, WinForms.Controls.Grids.ColumnType.Dropdown)
			Grid_Columns.Child.TrafficLightID = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.TRAFFICLIGHTID, WinForms.Controls.Grids.ColumnType.Dropdown)

			' The visible order columns are Optional and in the "Stock Control" group. Each passes
			' one further number (21, 25, 50 or 25) whose meaning lies inside GridColumn.
			Grid_Columns.PurchaseOrderNoText = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.PURCHASEORDERNOTEXT, WinForms.Controls.Grids.ColumnType.Text, "Order No", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Optional, False, False, False, False, 21, Nothing, Nothing, "Stock Control")
			' vbNewLine splits the caption over two lines. The two format strings are identical,
			' giving day, abbreviated month, four-digit year and 24-hour time.
			Grid_Columns.OrderDateTime = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.ORDERDATETIME, WinForms.Controls.Grids.ColumnType.Text, "Order" & vbNewLine & "Date", 140, PinnedColumnPosition.None, WinForms.Security.PermissionType.Optional, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")
			Grid_Columns.StockTypeName = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.STOCKTYPENAME, WinForms.Controls.Grids.ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Optional, False, False, False, False, 25, Nothing, Nothing, "Stock Control")
			Grid_Columns.SupplierName = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.SUPPLIERNAME, WinForms.Controls.Grids.ColumnType.Text, "Supplier", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Optional, False, False, False, False, 50, Nothing, Nothing, "Stock Control")
			Grid_Columns.OrderStatusName = New WinForms.Controls.Grids.GridColumn(PurchaseOrder_StockReturnList.Fields.ORDERSTATUSNAME, WinForms.Controls.Grids.ColumnType.Text, "PO Status", Nothing, PinnedColumnPosition.None, WinForms.Security.PermissionType.Optional, False, False, False, False, 25, Nothing, Nothing, "Stock Control")

			Grid_Columns.Child.PurchaseOrderLineNo = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.PURCHASEORDERLINENO, WinForms.Controls.Grids.ColumnType.Dropdown, "Line No", 60, , WinForms.Security.PermissionType.Optional, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
			Grid_Columns.Child.ProductFullName = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.PRODUCTFULLNAME, WinForms.Controls.Grids.ColumnType.Text, "Product", Nothing, , WinForms.Security.PermissionType.Optional, , , , , 156, , , "Stock Control")
			Grid_Columns.Child.StockTypeName = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.STOCKTYPENAME, WinForms.Controls.Grids.ColumnType.Text, "Stock Type", Nothing, , WinForms.Security.PermissionType.Optional, , , , , 25, , , "Stock Control")
			' The first format groups thousands, keeps at least one integer digit and up to three
			' decimals, so 1234.5 shows as 1,234.5 and 0.25 as 0.25. g3 keeps three significant
			' digits, so the same 1234.5 becomes 1.23E+03.
			Grid_Columns.Child.ItemQty = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.ITEMQTY, WinForms.Controls.Grids.ColumnType.Dropdown, "Order" & vbNewLine & "Item Qty", 90, , WinForms.Security.PermissionType.Optional, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
			' The returned and delivered quantities use the same width, alignment and formats as
			' the ordered quantity, so all three read alike.
			Grid_Columns.Child.ReturnQty = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.RETURNQTY, WinForms.Controls.Grids.ColumnType.Dropdown, "Returned" & vbNewLine & "Item Qty", 90, , WinForms.Security.PermissionType.Optional, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
			Grid_Columns.Child.DeliveryQty = New WinForms.Controls.Grids.GridColumn(PurchaseOrderLine_StockReturnList.Fields.DELIVERYQTY, WinForms.Controls.Grids.ColumnType.Dropdown, "Delivered" & vbNewLine & "Item Qty", 90, , WinForms.Security.PermissionType.Optional, , , , , , , , "Stock Control", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")

			' This button column is named by a literal string rather than from a field set. It is
			' pinned right at width 55 and is Mandatory.
			Grid_Columns.Child.EditPurchaseOrderLine_StockReturnButton = New WinForms.Controls.Grids.GridColumn("GRID_EDITPURCHASEORDERLINE_STOCKRETURNBUTTON", WinForms.Controls.Grids.ColumnType.Button, "Return", 55, PinnedColumnPosition.Right, _
																																						WinForms.Security.PermissionType.Mandatory, True, True, False, False, Nothing, Nothing, Nothing, "Stock Control")

			' Created only after every Grid_Columns property has been assigned. It takes the
			' structure's type and the order ID as its first key. Its final three arguments are
			' the line ID plus the order ID from both the order and the line field sets.
			Grid = New WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), PurchaseOrder_StockReturnList.Fields.PURCHASEORDERID, WinForms.Security.PermissionType.Mandatory, False, True, True, True, False, False, "Stock Control", False, PurchaseOrderLine_StockReturnList.Fields.PURCHASEORDERLINEID, PurchaseOrder_StockReturnList.Fields.PURCHASEORDERID, PurchaseOrderLine_StockReturnList.Fields.PURCHASEORDERID)

			' The second argument, "Grid", matches the Name given to GridTab.
			Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")

			' Runs last, once the strip already holds its tab.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub 'New

#End Region

#Region "Structures"

		''' <summary>
		''' Every member is Shared, so the columns belong to the type rather than to any Fields
		''' instance and are replaced each time the constructor runs. Friend keeps the structure
		''' inside this assembly.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As WinForms.Controls.Grids.GridColumn

			Public Shared Property DeliveryLocationID As WinForms.Controls.Grids.GridColumn
			Public Shared Property PurchaseOrderID As WinForms.Controls.Grids.GridColumn
			Public Shared Property PurchaseOrderNo As WinForms.Controls.Grids.GridColumn
			Public Shared Property SupplierID As WinForms.Controls.Grids.GridColumn
			Public Shared Property TrafficLightID As WinForms.Controls.Grids.GridColumn

			Public Shared Property PurchaseOrderNoText As WinForms.Controls.Grids.GridColumn
			Public Shared Property OrderDateTime As WinForms.Controls.Grids.GridColumn
			Public Shared Property StockTypeName As WinForms.Controls.Grids.GridColumn
			Public Shared Property SupplierName As WinForms.Controls.Grids.GridColumn
			Public Shared Property OrderStatusName As WinForms.Controls.Grids.GridColumn

			' Child
			Public Structure Child
				''' <summary>
				''' Child holds the columns for the purchase order line rows; its members are Shared
				''' as well and are filled from the line field set.
				''' </summary>
				Public Shared Property PurchaseOrderID As WinForms.Controls.Grids.GridColumn
				Public Shared Property PurchaseOrderLineID As WinForms.Controls.Grids.GridColumn
				Public Shared Property PurchaseOrderNo As WinForms.Controls.Grids.GridColumn
				Public Shared Property SupplierID As WinForms.Controls.Grids.GridColumn
				Public Shared Property TrafficLightID As WinForms.Controls.Grids.GridColumn

				Public Shared Property PurchaseOrderLineNo As WinForms.Controls.Grids.GridColumn
				Public Shared Property ProductFullName As WinForms.Controls.Grids.GridColumn
				Public Shared Property StockTypeName As WinForms.Controls.Grids.GridColumn
				Public Shared Property ItemQty As WinForms.Controls.Grids.GridColumn
				Public Shared Property ReturnQty As WinForms.Controls.Grids.GridColumn
				Public Shared Property DeliveryQty As WinForms.Controls.Grids.GridColumn

				''' <summary>
				''' Set to the Return button column; like its siblings, it holds whatever the
				''' constructor assigned most recently.
				''' </summary>
				Public Shared Property EditPurchaseOrderLine_StockReturnButton As WinForms.Controls.Grids.GridColumn

			End Structure

		End Structure

#End Region

	End Class

End Namespace
