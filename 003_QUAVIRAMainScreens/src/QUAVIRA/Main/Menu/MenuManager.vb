' Builds the application's navigation from the current user's permissions. CreateMenus assembles a
' MenuList of MenuSection entries, each holding subsections and options, and hands that one
' finished list to both the left and the top menu controls. Every entry is added only when
' IsMenuItemVisible finds a permission level other than None in at least one of the security
' groups named for it. Parents are found again by name, so a section must be added before its
' subsections and a subsection before its options. Each parent's group list covers every group its
' children check, so any child that passes finds its parent already present.
Imports QUAVIRA.Main.Screens
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Menu
Imports CloudStreet.WinForms.Reports
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace Global.QUAVIRA.Main.Menu
''' <summary>
''' Holds no state of its own: both members are Shared, and the only input beyond the two menu
''' controls is the current user's security context, read through IsMenuItemVisible.
''' </summary>
Public Class MenuManager

#Region " Interface "

    ''' <summary>
    ''' Builds the full section tree in one pass, then passes the same list to both controls, so the
    ''' two menus are always built from an identical permission check. Nothing is cached between
    ''' calls. Calling it again after the user or their roles change repeats every check and yields
    ''' a fresh list. Each If is a separate check, so an entry's visibility depends only on the
    ''' groups written beside it, never on whether a sibling was added.
    ''' </summary>
    Public Shared Sub CreateMenus(ByVal leftMenu As CloudStreet.WinForms.Menu.LeftMenu, ByVal topMenu As CloudStreet.WinForms.Menu.TopMenu)

        ' Create the list of menu sections
        Dim menuSections As New MenuList(Of MenuSection)()

        'Create the actual menu sections


#Region " Sales & Pricing "
        ' The section's group list matches the union of the groups checked by everything beneath
        ' it. For example, a user whose only non-None group is "Till Reconciliation" passes here,
        ' gets the SalesOperations subsection below and its Till Reconciliation option, and
        ' nothing else in this section. If a group is removed from this list while a child still
        ' checks it, that child's lookup of "SalesAndPricing" would have no section to find.
        If IsMenuItemVisible({"Clients", "Contact Log", "Product Prices", "Product Selection", "Products", "Sales", "Stock Control", "Till Reconciliation", "WooCommerce Sync"}) Then
            ' Name is the key the later lookups use: every menuSections("SalesAndPricing") call
            ' below must match it exactly, so renaming it means changing each lookup too. The two
            ' ShortCutKey properties pair Alt with G for this section.
            menuSections.Add(New MenuSection() With {
                .Name = "SalesAndPricing",
                .TopCaption = "Sales & Pricing",
                .LeftCaption = "Sales & Pricing",
                .ShortCutKeyMapping = Keys.G,
                .ShortCutKeyModifier = Keys.Alt
            })
        End If
        ' The subsection and both of its options check only "Contact Log", so the subsection is
        ' never added without at least one option.
        If IsMenuItemVisible({"Contact Log"}) Then
            menuSections("SalesAndPricing").AddSubSection(New MenuSubSection() With {
                .Name = "Actions",
                .TopCaption = "&Actions",
                .LeftCaption = "Actions"
            })
        End If
        If IsMenuItemVisible({"Contact Log"}) Then
            ' This is a two-level lookup: first the section by its Name, then the subsection by
            ' its Name within that section. It relies on both Adds above having run under
            ' conditions at least as broad as this one.
            menuSections("SalesAndPricing").MenuSubSections("Actions").AddMenuOption(New MenuOption() With {
                .Name = "Action_List",
                .TopCaption = "&Actions",
                .LeftCaption = "Actions"
            })
        End If
        If IsMenuItemVisible({"Contact Log"}) Then
            menuSections("SalesAndPricing").MenuSubSections("Actions").AddMenuOption(New MenuOption() With {
                .Name = "ContactLog_List",
                .TopCaption = "All Lo&g Items",
                .LeftCaption = "All Log Items"
            })
        End If
        ' Gated on either group because it holds options for both. A user with "Clients" but no
        ' "Sales" access still gets this subsection, but with the Clients option alone.
        If IsMenuItemVisible({"Clients", "Sales"}) Then
            menuSections("SalesAndPricing").AddSubSection(New MenuSubSection() With {
                .Name = "SalesAndClients",
                .TopCaption = "Sales && Cl&ients",
                .LeftCaption = "Sales & Clients"
            })
        End If
        ' These four options all check only "Sales", so any user with Sales access sees every one
        ' of them.
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("SalesAndPricing").MenuSubSections("SalesAndClients").AddMenuOption(New MenuOption() With {
                .Name = "SalesOrder_List",
                .TopCaption = "Sales &Orders",
                .LeftCaption = "Sales Orders"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("SalesAndPricing").MenuSubSections("SalesAndClients").AddMenuOption(New MenuOption() With {
                .Name = "SalesOrderLine_Pending_List",
                .TopCaption = "&Pending Sales",
                .LeftCaption = "Pending Sales"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("SalesAndPricing").MenuSubSections("SalesAndClients").AddMenuOption(New MenuOption() With {
                .Name = "SalesOrderLine_ShortQty_List",
                .TopCaption = "S&hort Items",
                .LeftCaption = "Short Items"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            ' Receipts and refunds are gated by "Sales" rather than "Clients", so a user with only
            ' Clients access will not see this option.
            menuSections("SalesAndPricing").MenuSubSections("SalesAndClients").AddMenuOption(New MenuOption() With {
                .Name = "ClientReceipt_List",
                .TopCaption = "Client &Receipts/Refunds",
                .LeftCaption = "Client Receipts/Refunds"
            })
        End If
        ' This is the only option here that checks "Clients", which is why that group appears in
        ' this subsection's condition.
        If IsMenuItemVisible({"Clients"}) Then
            menuSections("SalesAndPricing").MenuSubSections("SalesAndClients").AddMenuOption(New MenuOption() With {
                .Name = "Client_List",
                .TopCaption = "C&lients",
                .LeftCaption = "Clients"
            })
        End If
        ' Three groups are checked because the options below are split across them: "Products"
        ' covers two options, "Product Selection" one, and "Product Prices" four.
        If IsMenuItemVisible({"Product Prices", "Product Selection", "Products"}) Then
            menuSections("SalesAndPricing").AddSubSection(New MenuSubSection() With {
                .Name = "ProductsAndPricing",
                .TopCaption = "&Products && Pricing",
                .LeftCaption = "Products & Pricing"
            })
        End If
        If IsMenuItemVisible({"Products"}) Then
            menuSections("SalesAndPricing").MenuSubSections("ProductsAndPricing").AddMenuOption(New MenuOption() With {
                .Name = "ProductList_Details",
                .TopCaption = "&Products",
                .LeftCaption = "Products"
            })
        End If
        If IsMenuItemVisible({"Product Selection"}) Then
            menuSections("SalesAndPricing").MenuSubSections("ProductsAndPricing").AddMenuOption(New MenuOption() With {
                .Name = "ProductSelection_List",
                .TopCaption = "Product S&elections",
                .LeftCaption = "Product Selections"
            })
        End If
        If IsMenuItemVisible({"Products"}) Then
            menuSections("SalesAndPricing").MenuSubSections("ProductsAndPricing").AddMenuOption(New MenuOption() With {
                .Name = "Product_Flag_List",
                .TopCaption = "Produc&t Flags",
                .LeftCaption = "Product Flags"
            })
        End If
        If IsMenuItemVisible({"Product Prices"}) Then
            menuSections("SalesAndPricing").MenuSubSections("ProductsAndPricing").AddMenuOption(New MenuOption() With {
                .Name = "ProductPrice_List",
                .TopCaption = "P&roduct Prices",
                .LeftCaption = "Product Prices"
            })
        End If
        ' This and the next two options share the "Product Prices" gate with the option above.
        ' Granting that one group therefore reveals all four pricing options together.
        If IsMenuItemVisible({"Product Prices"}) Then
            menuSections("SalesAndPricing").MenuSubSections("ProductsAndPricing").AddMenuOption(New MenuOption() With {
                .Name = "ClientPrice_Details",
                .TopCaption = "E&xception Prices",
                .LeftCaption = "Exception Prices"
            })
        End If
        If IsMenuItemVisible({"Product Prices"}) Then
            menuSections("SalesAndPricing").MenuSubSections("ProductsAndPricing").AddMenuOption(New MenuOption() With {
                .Name = "ClientPriceGroup_List",
                .TopCaption = "Exception &Groups",
                .LeftCaption = "Exception Groups"
            })
        End If
        If IsMenuItemVisible({"Product Prices"}) Then
            menuSections("SalesAndPricing").MenuSubSections("ProductsAndPricing").AddMenuOption(New MenuOption() With {
                .Name = "ClientPriceGroupPrice_Details",
                .TopCaption = "Excepti&on Group Prices",
                .LeftCaption = "Exception Group Prices"
            })
        End If
        ' Each of the three groups unlocks a different option below. "WooCommerce Sync" covers
        ' both the export and the import options.
        If IsMenuItemVisible({"Stock Control", "Till Reconciliation", "WooCommerce Sync"}) Then
            menuSections("SalesAndPricing").AddSubSection(New MenuSubSection() With {
                .Name = "SalesOperations",
                .TopCaption = "Sales &Operations",
                .LeftCaption = "Sales Operations"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("SalesAndPricing").MenuSubSections("SalesOperations").AddMenuOption(New MenuOption() With {
                .Name = "SalesOrder_Dispatch_List",
                .TopCaption = "Sales &Dispatch",
                .LeftCaption = "Sales Dispatch"
            })
        End If
        If IsMenuItemVisible({"Till Reconciliation"}) Then
            menuSections("SalesAndPricing").MenuSubSections("SalesOperations").AddMenuOption(New MenuOption() With {
                .Name = "TillReconciliation_List",
                .TopCaption = "&Till Reconciliation",
                .LeftCaption = "Till Reconciliation"
            })
        End If
        If IsMenuItemVisible({"WooCommerce Sync"}) Then
            ' This TopCaption has no & marker, so it defines no access key of its own, unlike its
            ' neighbours.
            menuSections("SalesAndPricing").MenuSubSections("SalesOperations").AddMenuOption(New MenuOption() With {
                .Name = "WooCommerceExport_Details",
                .TopCaption = "WooCommerce Export",
                .LeftCaption = "WooCommerce Export"
            })
        End If
        If IsMenuItemVisible({"WooCommerce Sync"}) Then
            menuSections("SalesAndPricing").MenuSubSections("SalesOperations").AddMenuOption(New MenuOption() With {
                .Name = "WooCommerceImport_Details",
                .TopCaption = "WooCommerce &Import",
                .LeftCaption = "WooCommerce Import"
            })
        End If
#End Region

#Region " Stock & Purchasing "
        ' "Product Prices" appears here only because the BrokingStock subsection below contains a
        ' pricing option. Without it, a user with only Product Prices access would pass that
        ' subsection's check with no section to attach it to.
        If IsMenuItemVisible({"Deliveries", "Discontinue Stock", "Product Prices", "Purchases", "Stock Control", "Supplier Prices", "Suppliers"}) Then
            menuSections.Add(New MenuSection() With {
                .Name = "StockAndPurchasing",
                .TopCaption = "Stock & Purchasing",
                .LeftCaption = "Stock & Purchasing",
                .ShortCutKeyMapping = Keys.K,
                .ShortCutKeyModifier = Keys.Alt
            })
        End If
        ' This subsection gates on the three groups used by its five options: Purchases for two,
        ' Supplier Prices for two and Suppliers for one.
        If IsMenuItemVisible({"Purchases", "Supplier Prices", "Suppliers"}) Then
            menuSections("StockAndPurchasing").AddSubSection(New MenuSubSection() With {
                .Name = "Purchasing",
                .TopCaption = "&Purchasing",
                .LeftCaption = "Purchasing"
            })
        End If
        If IsMenuItemVisible({"Purchases"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {
                .Name = "PurchaseOrder_List",
                .TopCaption = "Purchase &Orders",
                .LeftCaption = "Purchase Orders"
            })
        End If
        If IsMenuItemVisible({"Purchases"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {
                .Name = "PurchaseOrderLine_Analysis_List",
                .TopCaption = "Purc&hase Analysis",
                .LeftCaption = "Purchase Analysis"
            })
        End If
        If IsMenuItemVisible({"Supplier Prices"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {
                .Name = "SupplierPrice_List",
                .TopCaption = "Su&pplier Prices",
                .LeftCaption = "Supplier Prices"
            })
        End If
        If IsMenuItemVisible({"Supplier Prices"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {
                .Name = "SupplierQuote_List",
                .TopCaption = "Supplier &Quotes",
                .LeftCaption = "Supplier Quotes"
            })
        End If
        If IsMenuItemVisible({"Suppliers"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("Purchasing").AddMenuOption(New MenuOption() With {
                .Name = "Supplier_List",
                .TopCaption = "S&uppliers",
                .LeftCaption = "Suppliers"
            })
        End If
        ' Stock Control unlocks most options here. "Deliveries" and "Discontinue Stock" each
        ' unlock exactly one option, so a user holding only one of those still gets this
        ' subsection with that single option.
        If IsMenuItemVisible({"Deliveries", "Discontinue Stock", "Stock Control"}) Then
            menuSections("StockAndPurchasing").AddSubSection(New MenuSubSection() With {
                .Name = "StockOperations",
                .TopCaption = "St&ock Operations",
                .LeftCaption = "Stock Operations"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "Stock_Total_List",
                .TopCaption = "&Total Stock",
                .LeftCaption = "Total Stock"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "Stock_Location_List",
                .TopCaption = "Dep&ot Stock",
                .LeftCaption = "Depot Stock"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "Stock_Manage_List",
                .TopCaption = "&Manage Stock",
                .LeftCaption = "Manage Stock"
            })
        End If
        ' The Delivery Check-In option sits between Stock Control options but checks "Deliveries".
        ' Its position in the list does not depend on which group gates it.
        If IsMenuItemVisible({"Deliveries"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "PurchaseOrder_DeliveryCheckIn_List",
                .TopCaption = "&Delivery Check-In",
                .LeftCaption = "Delivery Check-In"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "PickList_List",
                .TopCaption = "&Pick Lists",
                .LeftCaption = "Pick Lists"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "StockTake_List",
                .TopCaption = "Stoc&ktakes",
                .LeftCaption = "Stocktakes"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "PurchaseOrder_StockReturn_List",
                .TopCaption = "&Return Stock",
                .LeftCaption = "Return Stock"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "StockTarget_List",
                .TopCaption = "Depot Stock T&argets",
                .LeftCaption = "Depot Stock Targets"
            })
        End If
        ' This is the only entry that checks "Discontinue Stock", which is why that group appears
        ' in both the section and the subsection conditions above.
        If IsMenuItemVisible({"Discontinue Stock"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockOperations").AddMenuOption(New MenuOption() With {
                .Name = "Stock_Discontinuation_List",
                .TopCaption = "D&iscontinue Stock",
                .LeftCaption = "Discontinue Stock"
            })
        End If
        ' Reports here are split between "Stock Control" and "Purchases". The GRNI option is the
        ' only one that needs "Purchases".
        If IsMenuItemVisible({"Purchases", "Stock Control"}) Then
            menuSections("StockAndPurchasing").AddSubSection(New MenuSubSection() With {
                .Name = "StockReports",
                .TopCaption = "Stock &Reports",
                .LeftCaption = "Stock Reports"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockReports").AddMenuOption(New MenuOption() With {
                .Name = "Stock_Movement_List",
                .TopCaption = "Stock &History",
                .LeftCaption = "Stock History"
            })
        End If
        If IsMenuItemVisible({"Purchases"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockReports").AddMenuOption(New MenuOption() With {
                .Name = "PurchaseOrder_GRNIAnalysis_List",
                .TopCaption = "&GRNI Analysis",
                .LeftCaption = "GRNI Analysis"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockReports").AddMenuOption(New MenuOption() With {
                .Name = "Stock_AgedReport_List",
                .TopCaption = "&Aged Stock",
                .LeftCaption = "Aged Stock"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockReports").AddMenuOption(New MenuOption() With {
                .Name = "WineSearcherReport_List",
                .TopCaption = "&Wine Searcher Report",
                .LeftCaption = "Wine Searcher Report"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("StockReports").AddMenuOption(New MenuOption() With {
                .Name = "Movement_RetailStock_Details",
                .TopCaption = "Retail Stoc&k List",
                .LeftCaption = "Retail Stock List"
            })
        End If
        ' Like the section condition, this mixes a pricing group and a stock group because its
        ' first option checks "Product Prices" and the other three check "Stock Control".
        If IsMenuItemVisible({"Product Prices", "Stock Control"}) Then
            menuSections("StockAndPurchasing").AddSubSection(New MenuSubSection() With {
                .Name = "BrokingStock",
                .TopCaption = "&Broking Stock",
                .LeftCaption = "Broking Stock"
            })
        End If
        If IsMenuItemVisible({"Product Prices"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("BrokingStock").AddMenuOption(New MenuOption() With {
                .Name = "BrokingClientPrice_List",
                .TopCaption = "DP Bro&king Client Prices",
                .LeftCaption = "DP Broking Client Prices"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("BrokingStock").AddMenuOption(New MenuOption() With {
                .Name = "BrokingStock_List",
                .TopCaption = "DP &Broking Stock",
                .LeftCaption = "DP Broking Stock"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("BrokingStock").AddMenuOption(New MenuOption() With {
                .Name = "BrokingBondedStock_List",
                .TopCaption = "Bon&ded Stock Broking",
                .LeftCaption = "Bonded Stock Broking"
            })
        End If
        If IsMenuItemVisible({"Stock Control"}) Then
            menuSections("StockAndPurchasing").MenuSubSections("BrokingStock").AddMenuOption(New MenuOption() With {
                .Name = "CombinedBrokingReport_List",
                .TopCaption = "Combined B&roking Report",
                .LeftCaption = "Combined Broking Report"
            })
        End If
#End Region

#Region " Finance & Investment "
        ' "Sales" appears here because two subsections below, Sales Reports and Client Statements,
        ' are gated on it alone. The other three groups each own one subsection.
        If IsMenuItemVisible({"Investment Stock", "Sage Export", "Sales", "Supplier Invoices"}) Then
            menuSections.Add(New MenuSection() With {
                .Name = "FinanceAndInvestment",
                .TopCaption = "Finance & Investment",
                .LeftCaption = "Finance & Investment",
                .ShortCutKeyMapping = Keys.V,
                .ShortCutKeyModifier = Keys.Alt
            })
        End If
        ' Both the Sage subsection and its single option check "Sage Export", so they appear or
        ' disappear together.
        If IsMenuItemVisible({"Sage Export"}) Then
            menuSections("FinanceAndInvestment").AddSubSection(New MenuSubSection() With {
                .Name = "Sage",
                .TopCaption = "Sa&ge",
                .LeftCaption = "Sage"
            })
        End If
        If IsMenuItemVisible({"Sage Export"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("Sage").AddMenuOption(New MenuOption() With {
                .Name = "SageExport_Details",
                .TopCaption = "Sage S&ync",
                .LeftCaption = "Sage Sync"
            })
        End If
        ' All four Investment Stock options share this subsection's single group, so this block is
        ' all or nothing for a given user.
        If IsMenuItemVisible({"Investment Stock"}) Then
            menuSections("FinanceAndInvestment").AddSubSection(New MenuSubSection() With {
                .Name = "InvestmentStock",
                .TopCaption = "&Investment Stock",
                .LeftCaption = "Investment Stock"
            })
        End If
        If IsMenuItemVisible({"Investment Stock"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("InvestmentStock").AddMenuOption(New MenuOption() With {
                .Name = "ClientStock_List",
                .TopCaption = "C&lient Stock Overview",
                .LeftCaption = "Client Stock Overview"
            })
        End If
        If IsMenuItemVisible({"Investment Stock"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("InvestmentStock").AddMenuOption(New MenuOption() With {
                .Name = "BondedStock_List",
                .TopCaption = "&Bonded Stock Overview",
                .LeftCaption = "Bonded Stock Overview"
            })
        End If
        If IsMenuItemVisible({"Investment Stock"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("InvestmentStock").AddMenuOption(New MenuOption() With {
                .Name = "BondedPickList_List",
                .TopCaption = "Bonded Stock &Pick Lists",
                .LeftCaption = "Bonded Stock Pick Lists"
            })
        End If
        If IsMenuItemVisible({"Investment Stock"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("InvestmentStock").AddMenuOption(New MenuOption() With {
                .Name = "BondedStockTransfer_List",
                .TopCaption = "&Transfer Bonded Stock",
                .LeftCaption = "Transfer Bonded Stock"
            })
        End If
        ' The subsection Name is "SalesReport" while its caption says "Sales Reports". The lookups
        ' below use the Name, not the caption.
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").AddSubSection(New MenuSubSection() With {
                .Name = "SalesReport",
                .TopCaption = "Sales &Reports",
                .LeftCaption = "Sales Reports"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("SalesReport").AddMenuOption(New MenuOption() With {
                .Name = "SalesOrderLine_SalesAnalysis_Details",
                .TopCaption = "S&ales Analysis",
                .LeftCaption = "Sales Analysis"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("SalesReport").AddMenuOption(New MenuOption() With {
                .Name = "VoucherNo_List",
                .TopCaption = "Gift &Vouchers",
                .LeftCaption = "Gift Vouchers"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("SalesReport").AddMenuOption(New MenuOption() With {
                .Name = "SalesOrderLine_TradingComparison_List",
                .TopCaption = "&Trading Comparison",
                .LeftCaption = "Trading Comparison"
            })
        End If
        ' A subsection is added under "ClientStatements", and a separate option named
        ' "ClientStatement_List" is placed inside it. The two are told apart by Name, even though
        ' they show the same caption text.
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").AddSubSection(New MenuSubSection() With {
                .Name = "ClientStatements",
                .TopCaption = "Clien&t Statements",
                .LeftCaption = "Client Statements"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("ClientStatements").AddMenuOption(New MenuOption() With {
                .Name = "ClientInvoiceSummary_Details",
                .TopCaption = "Cl&ient Invoice Summary",
                .LeftCaption = "Client Invoice Summary"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("ClientStatements").AddMenuOption(New MenuOption() With {
                .Name = "ClientStatement_List",
                .TopCaption = "Clien&t Statements",
                .LeftCaption = "Client Statements"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("ClientStatements").AddMenuOption(New MenuOption() With {
                .Name = "ClientReceipt_Balance_List",
                .TopCaption = "Client &Balances",
                .LeftCaption = "Client Balances"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("ClientStatements").AddMenuOption(New MenuOption() With {
                .Name = "ClientDirectDebit_List",
                .TopCaption = "Client &Direct Debits",
                .LeftCaption = "Client Direct Debits"
            })
        End If
        If IsMenuItemVisible({"Sales"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("ClientStatements").AddMenuOption(New MenuOption() With {
                .Name = "ClientReceipt_Allocation_List",
                .TopCaption = "Client &Receipt Allocations",
                .LeftCaption = "Client Receipt Allocations"
            })
        End If
        ' The three supplier-invoice options all check the same single group as this subsection.
        If IsMenuItemVisible({"Supplier Invoices"}) Then
            menuSections("FinanceAndInvestment").AddSubSection(New MenuSubSection() With {
                .Name = "SupplierInvoicing",
                .TopCaption = "Supplier In&voicing",
                .LeftCaption = "Supplier Invoicing"
            })
        End If
        If IsMenuItemVisible({"Supplier Invoices"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("SupplierInvoicing").AddMenuOption(New MenuOption() With {
                .Name = "SupplierInvoice_List",
                .TopCaption = "Suppl&ier Invoices",
                .LeftCaption = "Supplier Invoices"
            })
        End If
        If IsMenuItemVisible({"Supplier Invoices"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("SupplierInvoicing").AddMenuOption(New MenuOption() With {
                .Name = "SupplierInvoice_Balance_List",
                .TopCaption = "Supplier &Balances",
                .LeftCaption = "Supplier Balances"
            })
        End If
        If IsMenuItemVisible({"Supplier Invoices"}) Then
            menuSections("FinanceAndInvestment").MenuSubSections("SupplierInvoicing").AddMenuOption(New MenuOption() With {
                .Name = "SupplierInvoice_Allocation_List",
                .TopCaption = "Supplier Inv &Allocations",
                .LeftCaption = "Supplier Inv Allocations"
            })
        End If
#End Region

#Region " Data Admin "
        ' Lists all eighteen groups used by the options beneath it. A user with any one of them,
        ' for example only "Titles", gets this section, its subsection and the one matching
        ' option.
        If IsMenuItemVisible({"Client Types", "Clients", "Colours", "Currencies", "Delivery Methods", "Depots", "Excise Codes", "Geo Tree", "Producers", "Product Tags", "Product Types", "Stock Locations", "Supplier Types", "System", "Titles", "Varieties", "VAT Rates", "VAT Types"}) Then
            menuSections.Add(New MenuSection() With {
                .Name = "DataAdmin",
                .TopCaption = "Data Admin",
                .LeftCaption = "Data Admin",
                .ShortCutKeyMapping = Keys.M,
                .ShortCutKeyModifier = Keys.Alt
            })
        End If
        If IsMenuItemVisible({"Client Types", "Clients", "Colours", "Currencies", "Delivery Methods", "Depots", "Excise Codes", "Geo Tree", "Producers", "Product Tags", "Product Types", "Stock Locations", "Supplier Types", "System", "Titles", "Varieties", "VAT Rates", "VAT Types"}) Then
            ' The section and its only general subsection share the Name "DataAdmin". This works
            ' because sections and subsections are looked up in separate collections:
            ' menuSections("DataAdmin") picks the section, and .MenuSubSections("DataAdmin") picks
            ' the subsection within it.
            menuSections("DataAdmin").AddSubSection(New MenuSubSection() With {
                .Name = "DataAdmin",
                .TopCaption = "D&ata Admin",
                .LeftCaption = "Data Admin"
            })
        End If
        If IsMenuItemVisible({"Client Types"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "ClientType_List",
                .TopCaption = "Clie&nt Types",
                .LeftCaption = "Client Types"
            })
        End If
        If IsMenuItemVisible({"Colours"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "Colour_List",
                .TopCaption = "C&olours",
                .LeftCaption = "Colours"
            })
        End If
        If IsMenuItemVisible({"Currencies"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "Currency_List",
                .TopCaption = "C&urrencies",
                .LeftCaption = "Currencies"
            })
        End If
        ' DD Schedule Types is gated by "Clients" rather than a group of its own. That is the
        ' reason "Clients" appears in the Data Admin conditions above.
        If IsMenuItemVisible({"Clients"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "DirectDebitScheduleType_List",
                .TopCaption = "DD Sc&hedule Types",
                .LeftCaption = "DD Schedule Types"
            })
        End If
        If IsMenuItemVisible({"Delivery Methods"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "DeliveryMethod_List",
                .TopCaption = "D&elivery Methods",
                .LeftCaption = "Delivery Methods"
            })
        End If
        If IsMenuItemVisible({"Depots"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "Location_List",
                .TopCaption = "&Depots",
                .LeftCaption = "Depots"
            })
        End If
        If IsMenuItemVisible({"Excise Codes"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "ExciseCode_List",
                .TopCaption = "E&xcise Codes",
                .LeftCaption = "Excise Codes"
            })
        End If
        If IsMenuItemVisible({"Geo Tree"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "Region_Details",
                .TopCaption = "&Geo Tree",
                .LeftCaption = "Geo Tree"
            })
        End If
        ' Remote Servers checks "System", the same group as the Audit Trail entries further down.
        ' A user with System access sees this option and that whole subsection.
        If IsMenuItemVisible({"System"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "RemoteServer_List",
                .TopCaption = "Re&mote Servers",
                .LeftCaption = "Remote Servers"
            })
        End If
        If IsMenuItemVisible({"Producers"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "Producer_List",
                .TopCaption = "&Producers",
                .LeftCaption = "Producers"
            })
        End If
        If IsMenuItemVisible({"Product Tags"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "ProductTag_List",
                .TopCaption = "P&roduct Tags",
                .LeftCaption = "Product Tags"
            })
        End If
        ' "Product Types" gates this option and the next two, so types, categories and sub
        ' categories always appear together.
        If IsMenuItemVisible({"Product Types"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "ProductType_List",
                .TopCaption = "Product T&ypes",
                .LeftCaption = "Product Types"
            })
        End If
        If IsMenuItemVisible({"Product Types"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "ProductCategory_List",
                .TopCaption = "Product Categories",
                .LeftCaption = "Product Categories"
            })
        End If
        If IsMenuItemVisible({"Product Types"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "ProductSubCategory_List",
                .TopCaption = "Product Su&b Categories",
                .LeftCaption = "Product Sub Categories"
            })
        End If
        If IsMenuItemVisible({"Stock Locations"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "StockLocation_List",
                .TopCaption = "Stoc&k Locations",
                .LeftCaption = "Stock Locations"
            })
        End If
        If IsMenuItemVisible({"Supplier Types"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "SupplierType_List",
                .TopCaption = "Suppl&ier Types",
                .LeftCaption = "Supplier Types"
            })
        End If
        If IsMenuItemVisible({"Titles"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "Title_List",
                .TopCaption = "Tit&les",
                .LeftCaption = "Titles"
            })
        End If
        If IsMenuItemVisible({"Varieties"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "Variety_List",
                .TopCaption = "&Varieties",
                .LeftCaption = "Varieties"
            })
        End If
        If IsMenuItemVisible({"VAT Rates"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "VATRate_List",
                .TopCaption = "V&AT Rates",
                .LeftCaption = "VAT Rates"
            })
        End If
        If IsMenuItemVisible({"VAT Types"}) Then
            menuSections("DataAdmin").MenuSubSections("DataAdmin").AddMenuOption(New MenuOption() With {
                .Name = "VATType_List",
                .TopCaption = "VA&T Types",
                .LeftCaption = "VAT Types"
            })
        End If
        ' The Audit Trail subsection and both of its logs share the "System" gate. "System" is
        ' already in the section's condition, so the section lookup here always finds DataAdmin.
        If IsMenuItemVisible({"System"}) Then
            menuSections("DataAdmin").AddSubSection(New MenuSubSection() With {
                .Name = "AuditTrail",
                .TopCaption = "Audi&t Trail",
                .LeftCaption = "Audit Trail"
            })
        End If
        If IsMenuItemVisible({"System"}) Then
            menuSections("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption() With {
                .Name = "EventLog_List",
                .TopCaption = "&Event Log",
                .LeftCaption = "Event Log"
            })
        End If
        If IsMenuItemVisible({"System"}) Then
            menuSections("DataAdmin").MenuSubSections("AuditTrail").AddMenuOption(New MenuOption() With {
                .Name = "ErrorLog_List",
                .TopCaption = "Error &Log",
                .LeftCaption = "Error Log"
            })
        End If
#End Region

#Region " Admin "

        ' The section's Name is "Security", but its visibility comes from the "Admin" group. The
        ' lookups below use "Security", so the group name and the key must not be confused when
        ' editing.
        If IsMenuItemVisible({"Admin"}) Then
            menuSections.Add(New MenuSection() With {
                .Name = "Security",
                .TopCaption = "Security",
                .LeftCaption = "Security",
                .ShortCutKeyMapping = Keys.Y,
                .ShortCutKeyModifier = Keys.Alt
            })
        End If
        If IsMenuItemVisible({"Admin"}) Then
            menuSections("Security").AddSubSection(New MenuSubSection() With {
                .Name = "UserPermissions",
                .TopCaption = "&User Permissions",
                .LeftCaption = "User Permissions"
            })
        End If
        ' All three permission screens use the same "Admin" check, so any user who sees this
        ' section sees all of its options.
        If IsMenuItemVisible({"Admin"}) Then
            menuSections("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption() With {
                .Name = "DBUser_List",
                .TopCaption = "&Users",
                .LeftCaption = "Users"
            })
        End If
        If IsMenuItemVisible({"Admin"}) Then
            menuSections("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption() With {
                .Name = "DBUserRole_List",
                .TopCaption = "Use&r Roles",
                .LeftCaption = "User Roles"
            })
        End If
        If IsMenuItemVisible({"Admin"}) Then
            menuSections("Security").MenuSubSections("UserPermissions").AddMenuOption(New MenuOption() With {
                .Name = "DBUserRoleSecurity_List",
                .TopCaption = "Role &Permissions",
                .LeftCaption = "Role Permissions"
            })
        End If

#End Region

#Region " Tools "

        ' IsExcludeLeftMenu is set and no LeftCaption is given, so this section is intended for
        ' the top menu only. The same list still goes to leftMenu.Create, which receives the flag.
        If IsMenuItemVisible({"Universal Full Access"}) Then
            menuSections.Add(New MenuSection() With {
                .Name = "Tools",
                .TopCaption = "Tools",
                .IsExcludeLeftMenu = True,
                .ShortCutKeyMapping = Keys.T,
                .ShortCutKeyModifier = Keys.Alt
            })
        End If
        If IsMenuItemVisible({"Universal Full Access"}) Then
            ' Options can be added straight to a section with no subsection in between. Change
            ' Password is such an option, and it is also flagged for the top menu only.
            menuSections("Tools").AddMenuOption(New MenuOption() With {
                .Name = "ChangePassword",
                .TopCaption = "Change &Password",
                .IsExcludeLeftMenu = True
            })
        End If
        If IsMenuItemVisible({"Universal Full Access"}) Then
            ' The Cache subsection must be added here, before the Refresh Cache and Redraw options
            ' further down look it up by "Cache".
            menuSections("Tools").AddSubSection(New MenuSubSection() With {
                .Name = "Cache",
                .TopCaption = "&Cache",
                .LeftCaption = "Cache",
                .IsExcludeLeftMenu = True
            })
        End If
        If IsMenuItemVisible({"Universal Full Access"}) Then
            menuSections("Tools").AddSubSection(New MenuSubSection() With {
                .Name = "DataProcessing",
                .TopCaption = "&Data Processing",
                .LeftCaption = "Data Processing",
                .IsExcludeLeftMenu = True
            })
        End If
        If IsMenuItemVisible({"Universal Full Access"}) Then
            menuSections("Tools").AddMenuOption(New MenuOption() With {
                .Name = "DBUser_CurrentLocation_Editor",
                .TopCaption = "C&hange Current Sale Depot",
                .LeftCaption = "Change Current Sale Depot"
            })
        End If
        ' The Admin and System options below also need the section's group, since they look it up.
        If IsMenuItemVisible({"Universal Full Access"}) AndAlso IsMenuItemVisible({"Admin"}) Then
            ' Example: a user with "Universal Full Access" but permission None in "Admin" fails
            ' the second check, so this option is left out while the rest of Tools still appears.
            ' AndAlso skips the Admin lookup entirely when the first check already fails.
            menuSections("Tools").AddMenuOption(New MenuOption() With {
                .Name = "Config_Editor",
                .TopCaption = "Vin&otek Options",
                .LeftCaption = "Vinotek Options"
            })
        End If
        If IsMenuItemVisible({"Universal Full Access"}) Then
            menuSections("Tools").AddMenuOption(New MenuOption() With {
                .Name = "DBUser_Options_Editor",
                .TopCaption = "Use&r Options",
                .LeftCaption = "User Options"
            })
        End If

        If IsMenuItemVisible({"Universal Full Access"}) Then
            ' This shortcut sets no modifier, unlike the section shortcuts, so it is F5 on its own
            ' rather than a combination.
            menuSections("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption() With {
                .Name = "RefreshCache",
                .TopCaption = "Refresh Cache",
                .ShortCutKeyMapping = Keys.F5,
                .IsExcludeLeftMenu = True
            })
        End If
        ' Both checks must pass. A user lacking "System" still gets the Cache subsection with
        ' Refresh Cache, but without Redraw Next View.
        If IsMenuItemVisible({"Universal Full Access"}) AndAlso IsMenuItemVisible({"System"}) Then
            menuSections("Tools").MenuSubSections("Cache").AddMenuOption(New MenuOption() With {
                .Name = "RedrawNextView",
                .TopCaption = "Redraw Next View",
                .IsExcludeLeftMenu = True
            })
        End If

#End Region

#Region " Help "

        ' Like Tools, this section is flagged for the top menu only and gets Alt+H as its
        ' shortcut.
        If IsMenuItemVisible({"Universal Full Access"}) Then
            menuSections.Add(New MenuSection() With {
                .Name = "Help",
                .TopCaption = "Help",
                .IsExcludeLeftMenu = True,
                .ShortCutKeyMapping = Keys.H,
                .ShortCutKeyModifier = Keys.Alt
            })
        End If
        If IsMenuItemVisible({"Universal Full Access"}) Then
            menuSections("Help").AddMenuOption(New MenuOption() With {
                .Name = "About_Editor",
                .TopCaption = "&About",
                .LeftCaption = "About"
            })
        End If

#End Region

        ' Have the menu's create themselves from the menu section list
        leftMenu.Create(menuSections)
        ' Both controls receive the same list object after every Add has finished, so neither one
        ' sees a partially built menu.
        topMenu.Create(menuSections)

    End Sub

#End Region

    ''' <summary>
    ''' Returns True as soon as any listed group grants a permission level other than None. An empty
    ''' group list therefore returns False. When databaseId is given, the result is also False
    ''' unless it equals the current user's DatabaseID. Every call in CreateMenus omits databaseId,
    ''' so there only the group check applies.
    ''' </summary>
    Private Shared Function IsMenuItemVisible(ByVal securityGroups As IEnumerable(Of String), Optional ByVal databaseId As Integer? = Nothing) As Boolean

        ' When databaseId is Nothing, OrElse short-circuits to True and Not turns it into False,
        ' so the method does not return here. With databaseId 3 and a current DatabaseID of 5,
        ' both sides are False, Not gives True, and the method returns False before any group is
        ' read.
        If (Not (databaseId Is Nothing OrElse databaseId = CurrentUser.DatabaseID)) Then Return False
        ' Groups are checked in the order given, and the loop stops at the first match. Listing a
        ' group twice changes nothing except possibly adding a repeated lookup.
        For Each securityGroup As String In securityGroups
            Dim permLevel As PermissionType = CurrentUser.SecurityContext.GetPermissionType(securityGroup, False)
            ' Any level other than None counts, so the level itself is never inspected: a group
            ' with any non-None permission shows the entry just as full access would.
            If (permLevel <> PermissionType.None) Then Return True
        Next
        ' This is reached only when every group returned None or the list was empty.
        Return False

    End Function

End Class
End Namespace
