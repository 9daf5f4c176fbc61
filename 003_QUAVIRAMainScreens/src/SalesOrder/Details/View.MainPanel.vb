' Builds the main layout of the sales order details view as a declarative tree of sections,
' columns, rows and cells from the CloudStreet layout library, and returns it as a scrollable
' panel. The controls themselves come from _Cfg.Fields; this code only decides where each one sits
' and how wide it is. Both sections are laid out top to bottom. The upper section holds three
' columns: order and client fields on the left, money and quantity totals in the middle, and an
' empty stretch column on the right. The lower section holds the Cancel and Save buttons.
Imports CloudStreet
Imports CloudStreet.WinForms.Layout

Namespace SalesOrder.Details
	Partial Public Class View

#Region "Layout views"

		''' <summary>
		''' The main panel layout
		''' </summary>
		Private Function GetMainPanel() As CloudStreet.WinForms.Layout.Panels.Panel
			' The constructor takes a list of two sections followed by two Nothing arguments. The
			' first section has a percent height of 100, so it takes whatever height the 35-point
			' button section leaves. Its two fixed columns are 680 and 470 wide, each with 10
			' padding on every side. The third column is 100 percent wide and holds one empty
			' cell, so it takes up any extra window width. Every field row is 29 high. Each cell
			' has a bottom padding of 6, so controls sit off the next row. Cells that have no
			' Control are spacers or fillers.
			Dim mainPanel As New CloudStreet.WinForms.Layout.Panels.Panel _
				 (
					  New List(Of CloudStreet.WinForms.Layout.Views.ViewSection) From
					  {
						 New WinForms.Layout.Views.ViewSection With {
							.HeightSizeType = SizeType.Percent, .Height = 100,
							.ViewColumns = New List(Of CloudStreet.WinForms.Layout.Views.ViewColumn) From
							{
							   New WinForms.Layout.Views.ViewColumn With
								 {
								 .WidthSizeType = SizeType.Absolute, .Width = 680, .Padding = New Padding(10, 10, 10, 10),
								 .ViewRows = New List(Of CloudStreet.WinForms.Layout.Views.ViewRow) From
								 {
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SalesOrderNoTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SalesOrderNoTextTextBox, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SaleByUserInitialsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SaleByUserInitialsTextBox, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.WooCommerceNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.WooCommerceNoTextBox, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Percent, .Width = 100}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.OrderStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.OrderStatusNameTextBox, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.OrderDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.OrderDateTimeTextBox, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Percent, .Width = 100}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.InvoiceDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.InvoiceDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.InvoiceDueDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.InvoiceDueDateDatePicker, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_ViewClientInvoiceSummaryButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.StockTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.StockTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.BondedPickListRefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.BondedPickListRefTextBox, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_EditBondedPickListButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_EditClientButton, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(6, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientBalanceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientBalanceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_EditClientReceipt_BalanceButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.OrderContactIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.OrderContactIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_EditContactButton, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(6, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.InvoiceAddressIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.InvoiceAddressIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_AddAddressButton, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(6, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_EditAddressButton, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(6, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientPORefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.ClientPORefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SellingClientIDSelector_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SellingClientIDSelector, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SellingClientIDSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.Main_EditSellingClientButton, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(6, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SaleLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.SaleLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DispatchLocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DispatchLocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DeliveryLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DeliveryLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DefaultDiscPercentTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DefaultDiscPercentTextBox, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.MagicNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.MagicNoTextBox, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Percent, .Width = 100}
										}
									}
								 }
							},
							New WinForms.Layout.Views.ViewColumn With
							{
								.WidthSizeType = SizeType.Absolute, .Width = 470, .Padding = New Padding(10, 10, 10, 10),
								.ViewRows = New List(Of CloudStreet.WinForms.Layout.Views.ViewRow) From
								{
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 98},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.GoodsVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 115, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DeliveryIncVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 115, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalIncVATTextBox_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(15, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.GoodsExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.GoodsExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.GoodsVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.GoodsIncVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DeliveryExcVatTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DeliveryExcVatTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DeliveryVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.DeliveryIncVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalIncVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = New CloudStreet.WinForms.Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.CreditExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.CreditExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.CreditVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.CreditIncVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.NetTotalExcVATTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.NetTotalExcVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.NetTotalVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Absolute, .Width = 6},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.NetTotalIncVATTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = New CloudStreet.WinForms.Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalDiscPercentTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalDiscPercentTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalBatchQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalBatchQtyTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalDiscAmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalDiscAmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalItemQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalItemQtyTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalReceiptAmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalReceiptAmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalWeightTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalWeightTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.PaymentMethodNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.PaymentMethodNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalVolumeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalVolumeTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)}
										}
									},
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Absolute, .Height = 29,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Percent, .Width = 100},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalCaseEquivalentsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(15, 0, 0, 6)},
											New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.TotalCaseEquivalentsTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)}
										}
									}
								}
							},
							New WinForms.Layout.Views.ViewColumn With
							{
								.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10),
								.ViewRows = New List(Of CloudStreet.WinForms.Layout.Views.ViewRow) From
								{
									New WinForms.Layout.Views.ViewRow With
									{
										.HeightSizeType = SizeType.Percent, .Height = 100,
										.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
										{
											New WinForms.Layout.Views.ViewCell With{.WidthSizeType = SizeType.Percent, .Width = 100}
										}
									}
								}
							}
						}
					},
					  New WinForms.Layout.Views.ViewSection With
					  {
						  .HeightSizeType = SizeType.Absolute, .Height = 35, .ViewColumns = New List(Of CloudStreet.WinForms.Layout.Views.ViewColumn) From
							 {
								 New WinForms.Layout.Views.ViewColumn With
								 {
									  .ViewRows = New List(Of CloudStreet.WinForms.Layout.Views.ViewRow) From
										{
											New WinForms.Layout.Views.ViewRow With
											{
												.HeightSizeType = SizeType.Absolute, .Height = 30,
												.ViewCells = New List(Of CloudStreet.WinForms.Layout.Views.ViewCell) From
												{
													New WinForms.Layout.Views.ViewCell,
													New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)},
													New WinForms.Layout.Views.ViewCell With{.Control = _Cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)}
												}
											}
										}
								 }
							 }
					  }
				  }, Nothing, Nothing
			)
			With mainPanel
				' The minimum width of 1150 is the sum of the two fixed columns, 680 plus 470.
				' Below that width the panel scrolls instead of squeezing them. The stretch column
				' has no fixed width, so it adds nothing to this figure. If you change either
				' fixed column width, change this value to match, or part of a column will be cut
				' off without a scrollbar.
				.AutoScrollMinSize = New Size(1150, 447)
				' AutoScroll turns on the scrollbars. As with WinForms scrollable controls, they
				' appear only when the visible area is smaller than AutoScrollMinSize.
				.AutoScroll = True
			End With
			' A new panel and a new layout tree are built on every call. The field controls placed
			' in its cells are the instances held by _Cfg.Fields, not copies made here.
			Return mainPanel
		End Function

#End Region

	End Class
End Namespace
