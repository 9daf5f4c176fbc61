Option Explicit On
Option Strict On

Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Silos

Namespace Product.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Builds every header label, tab, button, field, grid column and grid of the product details
    ''' screen in a single pass. Order matters in three places: each grid's columns come before the
    ''' grid, Boolean columns come before the menu items that name them, and _cfg comes before the
    ''' key handlers at the end.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        ' AppScreenID is the only state member given a value here; every other one is set to
        ' Nothing.
        AppScreenID = 288
        ' Every state member below is cleared to Nothing before any control is built. In Visual
        ' Basic, assigning Nothing to a value type that isn't Nullable stores that type's default,
        ' 0 or False. For such members, "not set" and zero look the same.
        BondedProductPriceID = Nothing
        ' HasMultipleSupplierPrice, like every member cleared in this block, is not read again
        ' anywhere in this constructor. These assignments only fix the state a caller finds right
        ' after New returns, before any record has been loaded. A caller that reads one of them
        ' before setting it gets the cleared value, not data from a record.
        HasMultipleSupplierPrice = Nothing
        ' Further down, the stock grid assigns Movement_LocationStockGrid_Columns.ProductFullName.
        ' That member belongs to the column type and holds a GridColumn object. This line clears
        ' only the member of Fields, so the two names are unrelated here, and renaming or retyping
        ' one leaves the other alone.
        ProductFullName = Nothing
        ' All four column types assign a ProductID member further down: tag, variety, stock and
        ' cost. Those members are column objects reached through their type names, while this
        ' ProductID belongs to the Fields instance. Clearing this one has no effect on the grid
        ' columns, and building the grid columns does not set this one.
        ProductID = Nothing
        ' Bonded, retail and trade product price IDs and the supplier price ID correspond to the
        ' four price kinds. Each of these kinds gets a Prices >> button and a >> button in the
        ' Main region below. Nothing in this constructor connects these members to those buttons,
        ' so any link between them is made outside New.
        RetailProductPriceID = Nothing
        ' The supplier price shown on screen is SupplierItemPriceTextTextBox, a plain text box
        ' designed Read. Nothing here writes SupplierPriceID or HasMultipleSupplierPrice into that
        ' box or into the two supplier price buttons, so they start out independent of each other.
        SupplierPriceID = Nothing
        ' The stock grid's Stock Qty column sums CurrentStockQty across its rows in the footer.
        ' TotalStockQty is a separate member, and this constructor never fills it from that sum,
        ' so the two totals are not kept in step by anything shown here.
        TotalStockQty = Nothing
        ' Trade is the second of the three product price kinds. Its view button below is "&Prices
        ' >>" (access key P), and its edit button is EditProductPrice_Trade.
        TradeProductPriceID = Nothing
        ' NewProductID and ProductID both start as Nothing. The Add Product and Copy Product
        ' buttons are built below as data actions, but this constructor sets neither ID, so a
        ' freshly built screen carries no product identity of either kind.
        NewProductID = Nothing
        ' IsProductCategoryReq, IsStrengthReq and IsVolumeReq start as Nothing. The category,
        ' strength and volume controls below are built without IsRequired, so this constructor
        ' leaves whether they are required open.
        IsProductCategoryReq = Nothing
        ' The strength box below has MinValue 0 but no IsRequired. An empty strength therefore
        ' passes the box's own required check, and IsStrengthReq is the only strength-related flag
        ' on the instance.
        IsStrengthReq = Nothing
        ' Volume behaves like strength: MinValue 0 and no IsRequired. Weight uses the same bounds,
        ' but no weight flag is cleared here, so weight has no matching requirement member in this
        ' block.
        IsVolumeReq = Nothing
        ' _cfg is read only once in this constructor, by UseCustomKeyHandlers at the very end, so
        ' it must be assigned before that call.
        _cfg = configuration

#Region " Header Panel "

        ' The title uses 14 point and the subtitle 12 point. The user line uses 8.25, the standard
        ' WinForms default size.
        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Product Details"
        }
        ' The subtitle label starts with no caption; only its font and colour are fixed here.
        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Drawing.Color.Yellow
        }
        ' The caption is built once, when the screen is constructed, from WFSV.CurrentUser, and
        ' nothing in this constructor updates it afterwards. CurrentUser must already be set at
        ' this point: reading DisplayName from Nothing throws NullReferenceException.
        Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
            .ForeColor = Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

#End Region

#Region " Tabs "

        ' Name is the key string, and Caption is the text the user sees. The TabStrip call at the
        ' end refers to this tab by its Name "Main", so changing only the Caption to something
        ' else leaves that reference working.
        Me.MainTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
            .Name = "Main",
            .Caption = "Main Details"
        }
        ' All five tabs use the Products security group, the same group as nearly every field on
        ' them.
        Me.MainTab.ControlPermissions.SecurityGroup = "Products"
        ' The three tab cancel buttons all carry Name "CancelButton"; the save buttons are not
        ' named. The ampersand makes C the access key for Cancel and S the access key for Save on
        ' each tab.
        Me.MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' IsDataAction is True on Save, Delete, Add Product, Copy Product, Calc Avg Cost and Open.
        ' It is False on every >> button. The cancel buttons don't set it.
        Me.MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Unlike the cancel button beside it, Save is placed in the Products security group.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Products"
        ' The Name "ProductNotes" matches the ProductNotes_ prefix of the producer button member
        ' built in the Product Notes region below. The same pairing holds for Main_ and
        ' AdditionalDetails_, which makes it easy to see which buttons belong to which tab.
        Me.ProductNotesTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
            .Name = "ProductNotes",
            .Caption = "Product Notes"
        }
        ' The group is set after the With block because a Visual Basic object initializer can
        ' assign only direct members of the new object. A nested member such as
        ' ControlPermissions.SecurityGroup has to be reached in a separate statement once the
        ' object exists. Every control in this constructor follows the same two-step pattern.
        Me.ProductNotesTab.ControlPermissions.SecurityGroup = "Products"
        ' This is the second button whose Name is "CancelButton". Name alone cannot tell the three
        ' cancel buttons apart, so code that needs a particular tab's cancel button has to go
        ' through its member: MainCancelButton, ProductNotesCancelButton or
        ' AdditionalDetailsCancelButton.
        Me.ProductNotesCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Each tab's Save and Cancel buttons are 29 high with DefaultTabStop False. The record
        ' buttons further down are also 29 high but leave DefaultTabStop unset, and the field-side
        ' buttons are 23 high.
        Me.ProductNotesSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' The Save buttons on the first three tabs all sit in Products. Changing one of them to
        ' another group would make that tab's Save follow different rights from the other two.
        Me.ProductNotesSaveButton.ControlPermissions.SecurityGroup = "Products"
        ' The Additional Details tab follows the same pattern as the first two tabs: the tab and
        ' its Save button are in the Products group, and Cancel has no group.
        Me.AdditionalDetailsTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
            .Name = "AdditionalDetails",
            .Caption = "Additional Details"
        }
        ' The Name "AdditionalDetails" matches the AdditionalDetails_ prefix of the Open button
        ' built in the Additional Details region.
        Me.AdditionalDetailsTab.ControlPermissions.SecurityGroup = "Products"
        ' This is the third and last button named "CancelButton". The Stock and ACP Calculation
        ' tabs get no cancel button at all.
        Me.AdditionalDetailsCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' This is the last Save button built. Three tabs have a Save button, and the two grid tabs
        ' have none.
        Me.AdditionalDetailsSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' With this line, the three Save buttons are all placed in the Products group.
        Me.AdditionalDetailsSaveButton.ControlPermissions.SecurityGroup = "Products"
        ' The Stock and ACP Calculation tabs are built without save or cancel buttons. Every data
        ' column in their grids is designed Read; only the drop-down button column is Readwrite.
        Me.Movement_LocationStockTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
            .Name = "Movement_LocationStock",
            .Caption = "Stock"
        }
        ' The Name "Movement_LocationStock" is also the start of the grid name
        ' "Movement_LocationStockGrid" and of the column type Movement_LocationStockGrid_Columns.
        ' The Name "ProductItemCost" follows the same pattern for the cost grid and its column
        ' type.
        Me.Movement_LocationStockTab.ControlPermissions.SecurityGroup = "Products"
        ' Here the Name and Caption differ more than on any other tab. The Name follows the
        ' ProductItemCost grid, while the Caption "ACP Calculation" is what the user sees. The
        ' only other "ACP"-like wording in this constructor is the Avg Cost Price label and the
        ' Calc Avg Cost button.
        Me.ProductItemCostTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
            .Name = "ProductItemCost",
            .Caption = "ACP Calculation"
        }
        ' This is the fifth and last tab. All five tabs are now in the Products group, so a user
        ' outside that group is affected the same way on each of them.
        Me.ProductItemCostTab.ControlPermissions.SecurityGroup = "Products"

#End Region

#Region " Buttons & Controls "

        ' Delete Product has no access key, unlike Add Product (A) and Copy Product (U).
        Me.DeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Delete Product",
            .Name = "Delete",
            .Height = 29,
            .IsDataAction = True
        }
        ' Delete, Add Product, Copy Product and Calc Avg Cost each set Name, Caption, Height 29
        ' and IsDataAction True. Unlike the tab Save and Cancel buttons, none of them sets
        ' DefaultTabStop, so each keeps whatever default the Button class gives.
        Me.DeleteButton.ControlPermissions.SecurityGroup = "Products"
        ' The Name "AddProduct" is the caption with its ampersand and space removed. The same
        ' holds for AddCopyProduct and CalcAvgCost, except that their Names keep a longer form
        ' than the caption.
        Me.AddProductButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "&Add Product",
            .Name = "AddProduct",
            .Height = 29,
            .IsDataAction = True
        }
        ' Add Product uses the Products group, the same group as Delete and Copy Product.
        Me.AddProductButton.ControlPermissions.SecurityGroup = "Products"
        ' The access key is U, which does not overlap with C for Cancel or A for Add Product.
        Me.AddCopyProductButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Copy Prod&uct",
            .Name = "AddCopyProduct",
            .Height = 29,
            .IsDataAction = True
        }
        ' Copy Product shares the Products group with Add Product, so rights on that group govern
        ' both ways of creating a product.
        Me.AddCopyProductButton.ControlPermissions.SecurityGroup = "Products"
        ' The access key is O. Like the other record buttons, this one has height 29 and sits in
        ' the Products group.
        Me.CalcAvgCostButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Calc Avg C&ost",
            .Name = "CalcAvgCost",
            .Height = 29,
            .IsDataAction = True
        }
        ' This is the last record button. All four record buttons are now in Products, matching
        ' the ACP Calculation tab.
        Me.CalcAvgCostButton.ControlPermissions.SecurityGroup = "Products"

#Region " Main "
        Me.Main_ViewProductPriceRetailButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "P&rices >>",
            .Name = "ViewProductPriceRetail",
            .Height = 23,
            .IsDataAction = False
        }
        ' The retail view button uses the Product Prices group, not Products. A user can therefore
        ' see the retail price box (Products, Read) without having rights to this button.
        Me.Main_ViewProductPriceRetailButton.ControlPermissions.SecurityGroup = "Product Prices"
        ' For trade the ampersand sits before the P, the first letter, so Alt+P reaches this
        ' button.
        Me.Main_ViewProductPriceTradeButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "&Prices >>",
            .Name = "ViewProductPriceTrade",
            .Height = 23,
            .IsDataAction = False
        }
        ' Trade uses the same Product Prices group as retail and bonded.
        Me.Main_ViewProductPriceTradeButton.ControlPermissions.SecurityGroup = "Product Prices"
        Me.Main_ViewProductPriceBondedButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Pr&ices >>",
            .Name = "ViewProductPriceBonded",
            .Height = 23,
            .IsDataAction = False
        }
        ' With this line, retail, trade and bonded all sit in Product Prices, while the supplier
        ' button below uses Supplier Prices.
        Me.Main_ViewProductPriceBondedButton.ControlPermissions.SecurityGroup = "Product Prices"
        ' The supplier price buttons, view and edit alike, use the Supplier Prices group, not
        ' Product Prices.
        Me.Main_ViewSupplierPriceButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Pric&es >>",
            .Name = "ViewSupplierPrice",
            .Height = 23,
            .IsDataAction = False
        }
        ' The supplier view button is the only Prices >> button outside Product Prices.
        Me.Main_ViewSupplierPriceButton.ControlPermissions.SecurityGroup = "Supplier Prices"
        ' The >> edit buttons have no access keys. Each one pairs with the Prices >> button of the
        ' same price kind and shares its security group.
        Me.Main_EditProductPrice_RetailButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = ">>",
            .Name = "EditProductPrice_Retail",
            .Height = 23,
            .IsDataAction = False
        }
        ' Each >> edit button is 23 high with IsDataAction False, exactly like its Prices >>
        ' partner. The Names differ only in the "Edit" or "View" prefix: EditProductPrice_Retail
        ' beside ViewProductPriceRetail.
        Me.Main_EditProductPrice_RetailButton.ControlPermissions.SecurityGroup = "Product Prices"
        Me.Main_EditProductPrice_TradeButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = ">>",
            .Name = "EditProductPrice_Trade",
            .Height = 23,
            .IsDataAction = False
        }
        ' The trade edit button matches the trade view button's group, Product Prices.
        Me.Main_EditProductPrice_TradeButton.ControlPermissions.SecurityGroup = "Product Prices"
        Me.Main_EditProductPrice_BondedButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = ">>",
            .Name = "EditProductPrice_Bonded",
            .Height = 23,
            .IsDataAction = False
        }
        ' The bonded edit button completes the three product price edit buttons, all in Product
        ' Prices.
        Me.Main_EditProductPrice_BondedButton.ControlPermissions.SecurityGroup = "Product Prices"
        Me.Main_EditSupplierPriceButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = ">>",
            .Name = "EditSupplierPrice",
            .Height = 23,
            .IsDataAction = False
        }
        ' The supplier edit button matches its view button's Supplier Prices group, so rights on
        ' that group cover both supplier price buttons.
        Me.Main_EditSupplierPriceButton.ControlPermissions.SecurityGroup = "Supplier Prices"
        ' The client price button has no access key and belongs to the Product Prices group.
        Me.Main_ViewClientPriceButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Prices >>",
            .Name = "ViewClientPrice",
            .Height = 23,
            .IsDataAction = False
        }
        ' No edit button is built for client prices, so this view button has no >> partner. It is
        ' the fifth view button on the Main region.
        Me.Main_ViewClientPriceButton.ControlPermissions.SecurityGroup = "Product Prices"
#End Region

#Region " Product Notes "
        ' The producer button uses its own Producers group, separate from the Products group of
        ' the tab it sits on.
        Me.ProductNotes_EditProducerButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Pro&ducer >>",
            .Name = "EditProducer",
            .Height = 23,
            .IsDataAction = False
        }
        ' Because this button uses Producers while the producer combo box and the Producer Note
        ' box both use Products, rights on the Producers group reach this button but not those two
        ' controls. The reverse holds for rights on Products.
        Me.ProductNotes_EditProducerButton.ControlPermissions.SecurityGroup = "Producers"
#End Region

#Region " Additional Details "
        ' Unlike the >> buttons, Open is a data action and sits in the Products group.
        Me.AdditionalDetails_OpenButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Op&en",
            .Name = "Open",
            .Height = 23,
            .IsDataAction = True
        }
        ' Open is the only button in the Additional Details region, and the only 23-high button
        ' that is a data action.
        Me.AdditionalDetails_OpenButton.ControlPermissions.SecurityGroup = "Products"
#End Region

#End Region

#Region " Fields "

        ' "c4" is currency with four decimals in the current culture, so 12.5 shows as 12.5000
        ' after the culture's symbol. Retail and trade prices use c4 too. Duty, average cost,
        ' delivery cost and RRP use "c2", which shows 9.999 as 10.00.
        Me.BondedPriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "BondedPriceTextBox",
            .FormatString = "c4",
            .Height = 23
        }
        ' The group is set before the permission type. Each field follows the same order: group,
        ' then DesignPermissionType, then the label.
        Me.BondedPriceTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Bonded, retail and trade prices are all designed as Read on this screen. The Prices >>
        ' and >> buttons that sit beside them have their own security groups.
        Me.BondedPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' Labels take only a Caption in their With block. They set no Name and no
        ' DesignPermissionType, only a group below.
        Me.BondedPriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Bonded Price:"
        }
        ' The bonded price label shares Products with its box, as every label in this constructor
        ' shares its control's group.
        Me.BondedPriceTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' "n0" groups thousands and shows no decimals, so 1234 appears as 1,234.
        Me.ClientPriceCountTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "ClientPriceCountTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ' This is an Integer box, so only whole counts are held. With "n0", a count of 12 shows as
        ' 12 and 12000 shows as 12,000.
        Me.ClientPriceCountTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The count is designed Read. Nothing on this screen writes it from the client price
        ' button.
        Me.ClientPriceCountTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The caption "No of Exception Prices:" does not echo the member name ClientPriceCount.
        ' Search by member name, not caption, when tracing this field.
        Me.ClientPriceCountTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "No of Exception Prices:"
        }
        ' The label's group matches its box, following the rule that labels and controls change as
        ' a pair.
        Me.ClientPriceCountTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' No items are given to this combo box in the constructor. The same is true of every other
        ' combo box built here.
        Me.ColourIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ColourIDComboBox",
            .Height = 23
        }
        Me.ColourIDComboBox.ControlPermissions.SecurityGroup = "Products"
        ' Colour is one of four combo boxes that are Readwrite and not required. The others are
        ' region, product category and sub category.
        Me.ColourIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.ColourIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Colour:"
        }
        Me.ColourIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' With "c2", a duty of 2.5 shows as 2.50 after the culture's currency symbol, and 1234.5
        ' shows as 1,234.50.
        Me.DutyItemPriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "DutyItemPriceTextBox",
            .FormatString = "c2",
            .Height = 23
        }
        ' Duty cost is in Products, like the other cost and price boxes.
        Me.DutyItemPriceTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Duty cost is designed Read, like the average cost, delivery cost and RRP boxes that
        ' share its "c2" format.
        Me.DutyItemPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        Me.DutyItemPriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Duty Cost:"
        }
        ' The duty label shares the Products group with its box.
        Me.DutyItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Excise code is a plain text box with no MaxLength and no format.
        Me.ExciseCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ExciseCodeTextBox",
            .Height = 23
        }
        ' Excise code is in the Products group.
        Me.ExciseCodeTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Excise code is designed Read, so it cannot be typed here even though it is plain text.
        Me.ExciseCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        Me.ExciseCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Excise Code:"
        }
        ' The excise label shares its box's group.
        Me.ExciseCodeTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        Me.IsActiveCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsActiveCheckBox",
            .Height = 23
        }
        ' Active? is the only field here placed in the "Discontinue Stock" group instead of
        ' "Products". Its label uses the same group, so both must be changed together.
        Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "Discontinue Stock"
        ' Active? is Readwrite, so a user in Discontinue Stock can change it even without rights
        ' in Products.
        Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsActiveCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Active?:"
        }
        ' Each label carries the same security group as its control, so the two follow the same
        ' rights. Change them as a pair.
        Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Discontinue Stock"
        ' The Avg Cost Price box is designed Read. The Calc Avg Cost button and the ACP
        ' Calculation grid sit on the same screen, but this constructor does not connect any of
        ' them to this box.
        Me.ItemCostPriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ItemCostPriceTextBox",
            .FormatString = "c2",
            .Height = 23
        }
        ' Average cost is in the Products group.
        Me.ItemCostPriceTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Average cost is designed Read.
        Me.ItemCostPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The caption says "Avg Cost Price" while the member is ItemCostPrice. Use the member name
        ' when tracing the value.
        Me.ItemCostPriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Avg Cost Price:"
        }
        Me.ItemCostPriceTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Unit delivery cost shows with "c2", so 0.75 shows as 0.75 after the currency symbol, and
        ' 12 shows as 12.00.
        Me.ItemDeliveryCostTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ItemDeliveryCostTextBox",
            .FormatString = "c2",
            .Height = 23
        }
        ' Unit delivery cost is in Products.
        Me.ItemDeliveryCostTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Unit delivery cost is designed Read.
        Me.ItemDeliveryCostTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The caption "Unit Delivery Cost:" corresponds to the member ItemDeliveryCost.
        Me.ItemDeliveryCostTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Unit Delivery Cost:"
        }
        Me.ItemDeliveryCostTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The asterisk in the caption goes with IsRequired True. Producer, product name, product
        ' type and VAT type follow this pattern.
        Me.ProducerIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProducerIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        ' Producer is the first of three required combo boxes, the others being product type and
        ' VAT type.
        Me.ProducerIDComboBox.ControlPermissions.SecurityGroup = "Products"
        ' Producer is Readwrite.
        Me.ProducerIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The trailing " *" is part of the literal caption. It is not added automatically from
        ' IsRequired, so clearing IsRequired would leave the asterisk showing unless the caption
        ' changes too.
        Me.ProducerIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Producer: *"
        }
        Me.ProducerIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Product code holds at most 20 characters and is not required.
        Me.ProductCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ProductCodeTextBox",
            .MaxLength = 20,
            .Height = 23
        }
        ' Product code is in Products.
        Me.ProductCodeTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Product code is Readwrite. Its label has no asterisk, matching the absence of
        ' IsRequired.
        Me.ProductCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The product code label has no asterisk.
        Me.ProductCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Product Code:"
        }
        ' The product code label shares its box's group.
        Me.ProductCodeTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Product name is required and holds at most 100 characters.
        Me.ProductNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ProductNameTextBox",
            .IsRequired = True,
            .MaxLength = 100,
            .Height = 23
        }
        ' Product name is in Products.
        Me.ProductNameTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Product name is Readwrite. It is the only required plain text box on the screen.
        Me.ProductNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The label marks product name as required with " *".
        Me.ProductNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Product Name: *"
        }
        ' The product name label shares its box's group.
        Me.ProductNameTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Product No is designed Read, so it is not typed on this screen.
        Me.ProductNoTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ProductNoTextTextBox",
            .Height = 23
        }
        ' Product No is in Products.
        Me.ProductNoTextTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The box is named ProductNoText and is a NonMaskedTextBox, so the number is held as text.
        ' It has no numeric format or bounds.
        Me.ProductNoTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The label reads "Product No:" although the member ends in "Text".
        Me.ProductNoTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Product No:"
        }
        ' The Product No label shares its box's group.
        Me.ProductNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Under .NET numeric formatting, "p2" multiplies the value by 100 and shows two decimals.
        ' A stored 0.125 appears as 12.50%, with spacing and symbol set by the culture. MinValue
        ' and MaxValue bound the stored value, not the percent shown. MinValue 0 rules out
        ' negative strengths.
        Me.ProductStrengthTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ProductStrengthTextBox",
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "p2",
            .Height = 23
        }
        ' Strength is in Products.
        Me.ProductStrengthTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Strength is Readwrite. A stored 1 therefore shows as 100.00%, and a typed value is
        ' checked against MinValue 0 before any percent scaling is shown.
        Me.ProductStrengthTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The label's "(%)" describes the displayed form. Under "p2" the stored value is one
        ' hundredth of what appears, so 0.4 shows as 40.00%.
        Me.ProductStrengthTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Strength (%):"
        }
        ' The strength label shares its box's group.
        Me.ProductStrengthTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Product type is required, like producer and VAT type.
        Me.ProductTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProductTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        ' Product type is in Products.
        Me.ProductTypeIDComboBox.ControlPermissions.SecurityGroup = "Products"
        ' Product type is Readwrite.
        Me.ProductTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The asterisk on the caption matches IsRequired True on the combo box.
        Me.ProductTypeIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Product Type: *"
        }
        ' The product type label shares its combo box's group.
        Me.ProductTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Under .NET formatting, "g3" keeps three significant digits. So 0.75 shows as 0.75, 1.5
        ' as 1.5, 12.345 as 12.3, and 1234 as 1.23E+03, because the exponent reaches the
        ' precision. MinValue 0 rules out negative volumes.
        Me.ProductVolumeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ProductVolumeTextBox",
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "g3",
            .Height = 23
        }
        ' Volume is in Products.
        Me.ProductVolumeTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Volume is Readwrite.
        Me.ProductVolumeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' Under "g3", a volume of 0.7 shows as 0.7 and 37.5 shows as 37.5, while 187.5 keeps three
        ' significant digits.
        Me.ProductVolumeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Volume (litres):"
        }
        ' The volume label shares its box's group.
        Me.ProductVolumeTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Weight uses the same "g3" format and bounds as volume. For example, 0.125 shows as 0.125
        ' and 1.2345 shows as 1.23.
        Me.ProductWeightTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ProductWeightTextBox",
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "g3",
            .Height = 23
        }
        ' Weight is in Products.
        Me.ProductWeightTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Weight is Readwrite.
        Me.ProductWeightTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The label gives kilograms as the unit. The box itself holds a plain Decimal between 0
        ' and its MaxValue.
        Me.ProductWeightTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Weight (kg):"
        }
        ' The weight label shares its box's group.
        Me.ProductWeightTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Region is an optional combo box with no IsRequired set.
        Me.RegionIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "RegionIDComboBox",
            .Height = 23
        }
        ' Region is in Products.
        Me.RegionIDComboBox.ControlPermissions.SecurityGroup = "Products"
        ' Region is Readwrite.
        Me.RegionIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The region label has no asterisk.
        Me.RegionIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Region:"
        }
        ' The region label shares its combo box's group.
        Me.RegionIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Retail price uses c4 and is designed Read, the same as bonded and trade.
        Me.RetailPriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "RetailPriceTextBox",
            .FormatString = "c4",
            .Height = 23
        }
        ' Retail price is in Products.
        Me.RetailPriceTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Under "c4", a retail price of 1234.5 shows as 1,234.5000 after the culture's currency
        ' symbol.
        Me.RetailPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The caption "Retail Price:" matches the retail Prices >> and >> buttons in the Main
        ' region.
        Me.RetailPriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Retail Price:"
        }
        ' The retail label shares its box's group.
        Me.RetailPriceTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' RRP uses two decimals, while the three selling prices use four.
        Me.RRPTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "RRPTextBox",
            .FormatString = "c2",
            .Height = 23
        }
        ' RRP is in Products.
        Me.RRPTextBox.ControlPermissions.SecurityGroup = "Products"
        ' RRP is designed Read.
        Me.RRPTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' Under "c2", an RRP of 15 shows as 15.00.
        Me.RRPTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "RRP:"
        }
        ' The RRP label shares its box's group.
        Me.RRPTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The supplier price is a plain text box designed Read, not a numeric one, so no number
        ' format applies to it.
        Me.SupplierItemPriceTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "SupplierItemPriceTextTextBox",
            .Height = 23
        }
        ' Supplier price is in Products, while the two supplier price buttons use Supplier Prices.
        Me.SupplierItemPriceTextTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The supplier price box is designed Read.
        Me.SupplierItemPriceTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' Because the member ends in "Text", the box holds text. Any number it displays arrives
        ' already formatted.
        Me.SupplierItemPriceTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Supplier Price:"
        }
        ' The supplier price label shares its box's group.
        Me.SupplierItemPriceTextTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Trade price is built exactly like bonded and retail: "c4", Height 23, Products and Read.
        Me.TradePriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "TradePriceTextBox",
            .FormatString = "c4",
            .Height = 23
        }
        ' Trade price is in Products.
        Me.TradePriceTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Trade price is designed Read.
        Me.TradePriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The trade label sits beside the trade Prices >> and >> buttons in the Main region.
        Me.TradePriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Trade Price:"
        }
        ' The trade label shares its box's group.
        Me.TradePriceTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' VAT type is required, as the asterisk in its label shows.
        Me.VATTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "VATTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        ' VAT type is in Products.
        Me.VATTypeIDComboBox.ControlPermissions.SecurityGroup = "Products"
        ' VAT type is Readwrite.
        Me.VATTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The VAT type label carries the asterisk that marks its combo box as required.
        Me.VATTypeIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "VAT Type: *"
        }
        ' The VAT type label shares its combo box's group.
        Me.VATTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' "d0" writes the digits with no group separator. A value of 2015 shows as 2015, where
        ' "n0" would give 2,015. MinValue 0 rules out negative input.
        Me.VintageTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "VintageTextBox",
            .MinValue = 0D,
            .MaxValue = 2000000000D,
            .MaxLength = 10,
            .FormatString = "d0",
            .Height = 23
        }
        ' MaxValue 2000000000 fits in Integer, whose largest value is 2147483647. It has ten
        ' digits, which matches MaxLength 10.
        Me.VintageTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Vintage is Readwrite and not required, so it can be left empty.
        Me.VintageTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The vintage label has no asterisk.
        Me.VintageTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Vintage:"
        }
        ' The vintage label shares its box's group.
        Me.VintageTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Category and sub category are both Readwrite, and neither one sets IsRequired.
        Me.ProductCategoryIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProductCategoryIDComboBox",
            .Height = 23
        }
        ' Product category is in Products.
        Me.ProductCategoryIDComboBox.ControlPermissions.SecurityGroup = "Products"
        ' Product category is Readwrite.
        Me.ProductCategoryIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The category label has no asterisk, matching the missing IsRequired.
        Me.ProductCategoryIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Product Category:"
        }
        ' The category label shares its combo box's group.
        Me.ProductCategoryIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Sub category is built exactly like category. Nothing in this constructor filters one
        ' combo box by the other.
        Me.ProductSubCategoryIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
            .Name = "ProductSubCategoryIDComboBox",
            .Height = 23
        }
        ' Sub category is in Products.
        Me.ProductSubCategoryIDComboBox.ControlPermissions.SecurityGroup = "Products"
        ' Sub category is Readwrite.
        Me.ProductSubCategoryIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The sub category label has no asterisk.
        Me.ProductSubCategoryIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Sub Category:"
        }
        ' The sub category label shares its combo box's group.
        Me.ProductSubCategoryIDComboBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Sixteen flags are built from here on, counting Active? above and Split Case and Bottled
        ' further down. Each is a CheckBox 23 high with a matching label.
        Me.IsAgencyCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsAgencyCheckBox",
            .Height = 23
        }
        ' The Agency flag is in Products.
        Me.IsAgencyCheckBox.ControlPermissions.SecurityGroup = "Products"
        ' The Agency flag is Readwrite.
        Me.IsAgencyCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' Each flag caption ends in "?:".
        Me.IsAgencyCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Agency?:"
        }
        ' The Agency label shares its checkbox's group.
        Me.IsAgencyCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Biodynamic is built like every other Readwrite flag in the Products group.
        Me.IsBiodynamicCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsBiodynamicCheckBox",
            .Height = 23
        }
        Me.IsBiodynamicCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsBiodynamicCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsBiodynamicCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Biodynamic?:"
        }
        Me.IsBiodynamicCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Fine Wine is built like every other Readwrite flag in the Products group.
        Me.IsFineWineCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsFineWineCheckBox",
            .Height = 23
        }
        Me.IsFineWineCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsFineWineCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsFineWineCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Fine Wine?:"
        }
        Me.IsFineWineCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Organic is built like every other Readwrite flag in the Products group.
        Me.IsOrganicCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsOrganicCheckBox",
            .Height = 23
        }
        Me.IsOrganicCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsOrganicCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' IsOrganicCheckBox_Label is assigned here in the same way as every other flag's label,
        ' and it gets the same group just below.
        Me.IsOrganicCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Organic?:"
        }
        Me.IsOrganicCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Pending is built like every other Readwrite flag in the Products group.
        Me.IsPendingCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsPendingCheckBox",
            .Height = 23
        }
        Me.IsPendingCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsPendingCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsPendingCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Pending?:"
        }
        Me.IsPendingCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Sparkling is built like every other Readwrite flag in the Products group.
        Me.IsSparklingCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsSparklingCheckBox",
            .Height = 23
        }
        Me.IsSparklingCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsSparklingCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsSparklingCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Sparkling?:"
        }
        Me.IsSparklingCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Vegan is built like every other Readwrite flag in the Products group.
        Me.IsVeganCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsVeganCheckBox",
            .Height = 23
        }
        Me.IsVeganCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsVeganCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsVeganCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Vegan?:"
        }
        Me.IsVeganCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Vegetarian is built like every other Readwrite flag in the Products group, and no rule
        ' here ties it to the Vegan flag.
        Me.IsVegetarianCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsVegetarianCheckBox",
            .Height = 23
        }
        Me.IsVegetarianCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsVegetarianCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsVegetarianCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Vegetarian?:"
        }
        Me.IsVegetarianCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Vindies is built like every other Readwrite flag in the Products group.
        Me.IsVindiesCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsVindiesCheckBox",
            .Height = 23
        }
        Me.IsVindiesCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsVindiesCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsVindiesCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Vindies?:"
        }
        Me.IsVindiesCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Web List Always is the first of the four web flags. Its caption doesn't start with the
        ' member name's words in the same order.
        Me.IsWebAlwaysCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsWebAlwaysCheckBox",
            .Height = 23
        }
        Me.IsWebAlwaysCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsWebAlwaysCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsWebAlwaysCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Web List Always?:"
        }
        Me.IsWebAlwaysCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Bonded Web List? and Duty Paid Web List? are designed Read. The other two web flags,
        ' Always and If In Stock, are Readwrite.
        Me.IsWebBondedCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsWebBondedCheckBox",
            .Height = 23
        }
        Me.IsWebBondedCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsWebBondedCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        Me.IsWebBondedCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Bonded Web List?:"
        }
        Me.IsWebBondedCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Duty Paid Web List is designed Read, the same as Bonded Web List.
        Me.IsWebDutyPaidCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsWebDutyPaidCheckBox",
            .Height = 23
        }
        Me.IsWebDutyPaidCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsWebDutyPaidCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        Me.IsWebDutyPaidCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Duty Paid Web List?:"
        }
        Me.IsWebDutyPaidCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Web List If In Stock is Readwrite, the same as Web List Always.
        Me.IsWebIfStockCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "IsWebIfStockCheckBox",
            .Height = 23
        }
        Me.IsWebIfStockCheckBox.ControlPermissions.SecurityGroup = "Products"
        Me.IsWebIfStockCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        Me.IsWebIfStockCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Web List If In Stock?:"
        }
        Me.IsWebIfStockCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The long tasting note accepts up to 250000 characters and is multi-line. Its Height of
        ' 23 matches the single-line fields.
        Me.LongTastingNoteTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "LongTastingNoteTextBox",
            .MaxLength = 250000,
            .IsMultiLine = True,
            .Height = 23
        }
        ' The long tasting note is in Products.
        Me.LongTastingNoteTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The long tasting note is Readwrite.
        Me.LongTastingNoteTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The long tasting note label has no asterisk.
        Me.LongTastingNoteTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Long Tasting Note:"
        }
        ' The long tasting note label shares its box's group.
        Me.LongTastingNoteTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The producer note is designed Read and sets no MaxLength.
        Me.ProducerShortNotesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ProducerShortNotesTextBox",
            .Height = 23
        }
        ' The producer note is in Products, although the producer button sits in Producers.
        Me.ProducerShortNotesTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The producer note is designed Read.
        Me.ProducerShortNotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The caption "Producer Note:" corresponds to the member ProducerShortNotes.
        Me.ProducerShortNotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Producer Note:"
        }
        ' The producer note label shares its box's group.
        Me.ProducerShortNotesTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The short tasting note is capped at 120 characters.
        Me.ShortTastingNoteTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ShortTastingNoteTextBox",
            .MaxLength = 120,
            .Height = 23
        }
        ' The short tasting note is in Products.
        Me.ShortTastingNoteTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The short tasting note is Readwrite.
        Me.ShortTastingNoteTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' At 120 characters, the short note's cap is far below the long note's limit of 250000.
        Me.ShortTastingNoteTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Short Tasting Note:"
        }
        ' The short tasting note label shares its box's group.
        Me.ShortTastingNoteTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The age fields are integers shown with "n0" and designed Read. They come in 30, 60, 90,
        ' 120 and 365 day versions plus Older.
        Me.Age120DaysTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "Age120DaysTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ' Under "n0", an aged quantity of 4321 shows as 4,321.
        Me.Age120DaysTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Every age field is designed Read.
        Me.Age120DaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The caption spells out the day count that the member name holds as digits.
        Me.Age120DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Age 120 Days:"
        }
        ' The 120-day label shares its box's group.
        Me.Age120DaysTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' This box holds the 30-day band.
        Me.Age30DaysTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "Age30DaysTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ' The 30-day box is in Products.
        Me.Age30DaysTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The 30-day box is designed Read.
        Me.Age30DaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The 30-day label matches its box.
        Me.Age30DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Age 30 Days:"
        }
        ' The 30-day label shares its box's group.
        Me.Age30DaysTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' This box holds the 365-day band.
        Me.Age365DaysTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "Age365DaysTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ' The 365-day box is in Products.
        Me.Age365DaysTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The 365-day box is designed Read.
        Me.Age365DaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The 365-day label matches its box.
        Me.Age365DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Age 365 Days:"
        }
        ' The 365-day label shares its box's group.
        Me.Age365DaysTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' This box holds the 60-day band.
        Me.Age60DaysTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "Age60DaysTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ' The 60-day box is in Products.
        Me.Age60DaysTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The 60-day box is designed Read.
        Me.Age60DaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The 60-day label matches its box.
        Me.Age60DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Age 60 Days:"
        }
        ' The 60-day label shares its box's group.
        Me.Age60DaysTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' This box holds the 90-day band.
        Me.Age90DaysTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "Age90DaysTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ' The 90-day box is in Products.
        Me.Age90DaysTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The 90-day box is designed Read.
        Me.Age90DaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The 90-day label matches its box.
        Me.Age90DaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Age 90 Days:"
        }
        ' The 90-day label shares its box's group.
        Me.Age90DaysTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Older is the sixth and last age box. Its caption "Age Older Days:" has no number.
        Me.AgeOlderDaysTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "AgeOlderDaysTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ' The Older box is in Products.
        Me.AgeOlderDaysTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The Older box is designed Read.
        Me.AgeOlderDaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The Older label matches its box.
        Me.AgeOlderDaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Age Older Days:"
        }
        ' The Older label shares its box's group.
        Me.AgeOlderDaysTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Allow Split Case Transfer is a Readwrite flag in Products.
        Me.AllowSplitCaseTransferCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "AllowSplitCaseTransferCheckBox",
            .Height = 23
        }
        ' The split case flag is in Products.
        Me.AllowSplitCaseTransferCheckBox.ControlPermissions.SecurityGroup = "Products"
        ' The split case flag is Readwrite.
        Me.AllowSplitCaseTransferCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The split case caption follows the "?:" ending of every flag caption.
        Me.AllowSplitCaseTransferCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Allow Split Case Transfer?:"
        }
        ' The split case label shares its checkbox's group.
        Me.AllowSplitCaseTransferCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The case barcode is limited to 20 characters, the same cap as Barcode No and product
        ' code.
        Me.BarCodeCaseNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "BarCodeCaseNoTextBox",
            .MaxLength = 20,
            .Height = 23
        }
        ' The case barcode is in Products.
        Me.BarCodeCaseNoTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The case barcode is Readwrite.
        Me.BarCodeCaseNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The case barcode label has no asterisk.
        Me.BarCodeCaseNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Barcode Case No:"
        }
        ' The case barcode label shares its box's group.
        Me.BarCodeCaseNoTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Setting Height after the With block gives the same result as setting it inside. Barcode
        ' No is capped at 20 characters, like Barcode Case No.
        Me.BarCodeNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "BarCodeNoTextBox",
            .MaxLength = 20
        }
        Me.BarCodeNoTextBox.Height = 23
        ' Barcode No is in Products.
        Me.BarCodeNoTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Barcode No is Readwrite.
        Me.BarCodeNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The Barcode No label has no asterisk.
        Me.BarCodeNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Barcode No:"
        }
        ' The Barcode No label shares its box's group.
        Me.BarCodeNoTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Can be Bottled is a Readwrite flag in Products.
        Me.CanBeBottledCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {
            .Name = "CanBeBottledCheckBox",
            .Height = 23
        }
        ' The bottled flag is in Products.
        Me.CanBeBottledCheckBox.ControlPermissions.SecurityGroup = "Products"
        ' The bottled flag is Readwrite.
        Me.CanBeBottledCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The bottled caption keeps the lower-case "be".
        Me.CanBeBottledCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Can be Bottled?:"
        }
        ' The bottled label shares its checkbox's group.
        Me.CanBeBottledCheckBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Lead time is required, cannot go below 0, and uses "n0", so 1500 shows as 1,500. It is
        ' one of five controls here with IsRequired set, next to producer, product name, product
        ' type and VAT type.
        Me.DeliveryLeadTimeDaysTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "DeliveryLeadTimeDaysTextBox",
            .IsRequired = True,
            .MinValue = 0D,
            .MaxValue = 2000000000D,
            .MaxLength = 10,
            .FormatString = "n0",
            .Height = 23
        }
        ' Lead time is in Products.
        Me.DeliveryLeadTimeDaysTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Lead time is Readwrite.
        Me.DeliveryLeadTimeDaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' Its label carries no asterisk, unlike the four other required controls, so the caption
        ' alone does not show that this box is required.
        Me.DeliveryLeadTimeDaysTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Delivery Time (days):"
        }
        ' The lead time label shares its box's group.
        Me.DeliveryLeadTimeDaysTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' Last Updated By is designed Read.
        Me.LastUpdatedTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "LastUpdatedTextTextBox",
            .Height = 23
        }
        ' Last Updated By is in Products.
        Me.LastUpdatedTextTextBox.ControlPermissions.SecurityGroup = "Products"
        ' Last Updated By is designed Read.
        Me.LastUpdatedTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        ' The caption "Last Updated By:" corresponds to the member LastUpdatedText.
        Me.LastUpdatedTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .Caption = "Last Updated By:"
        }
        ' The Last Updated By label shares its box's group.
        Me.LastUpdatedTextTextBox_Label.ControlPermissions.SecurityGroup = "Products"
        ' The web address holds up to 500 characters. Its Height is set after the With block,
        ' which has the same effect as setting it inside.
        Me.ProductURLTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "ProductURLTextBox",
            .MaxLength = 500
        }
        Me.ProductURLTextBox.Height = 23
        ' The web address box is in Products.
        Me.ProductURLTextBox.ControlPermissions.SecurityGroup = "Products"
        ' The web address box is Readwrite.
        Me.ProductURLTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Readwrite
        ' The web address label is built with a one-line With block, which has the same effect as
        ' the multi-line form used for the other labels.
        Me.ProductURLTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Web Address:"}
        ' The web address label shares its box's group and is the last field label built before
        ' the grid columns.
        Me.ProductURLTextBox_Label.ControlPermissions.SecurityGroup = "Products"

        ' Grid columns are stored on the type ProductTagItemGrid_Columns, not on this instance, so
        ' each construction of Fields overwrites them. The six columns from COLUMN_ISVALID to
        ' COLUMN_ERRORTEXT have the same names in all four grids, and their captions are all
        ' Nothing. Only their permission is None. Of the six, only COLUMN_ERRORBUTTON has a width
        ' and a pin position.
        ProductTagItemGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISVALID",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Like COLUMN_ISVALID, this column is a String column with no width, no pin and
        ' PermissionType.None.
        ProductTagItemGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_HASCHANGED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ISDELETED is built with the same arguments as the other bookkeeping columns,
        ' differing only in name.
        ProductTagItemGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISDELETED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ERRORFLAG is built with the same arguments as the other bookkeeping columns,
        ' differing only in name.
        ProductTagItemGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORFLAG",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The error button column is 21 wide and pinned left. The delete and sort buttons are
        ' pinned right.
        ProductTagItemGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ERRORTEXT is the sixth and last bookkeeping column. Like the others except the
        ' error button, it has no width.
        ProductTagItemGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORTEXT",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' ProductID and SortOrder are typed Decimal_, have no caption, and carry
        ' PermissionType.None.
        ProductTagItemGrid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductTagItem.Fields.PRODUCTID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' SortOrder is Decimal_ and PermissionType.None, so the user cannot edit it in a cell. The
        ' up and down button columns built below are the only Readwrite controls in this grid tied
        ' to ordering.
        ProductTagItemGrid_Columns.SortOrder = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductTagItem.Fields.SORTORDER,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The pair near the end names the ProductTag fields for the list: PRODUCTTAGID and
        ' PRODUCTTAGNAME. The grid built below is keyed on PRODUCTTAGID, the same field this
        ' column edits.
        ProductTagItemGrid_Columns.ProductTagID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductTagItem.Fields.PRODUCTTAGID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Drop_Down_List,
            "Product Tag",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, True, True,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGID, QUAVIRA.Common.DAL.Silos.ProductTag.Fields.PRODUCTTAGNAME,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The delete column's name is the grid name in capitals followed by _DELETEBUTTON. That
        ' string is not checked by the compiler. The column is 22 wide, pinned right, and in the
        ' Products group.
        ProductTagItemGrid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "PRODUCTTAGITEMGRID_DELETEBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
            "X",
            22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, True, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The up button's caption comes from a character code, not a literal, while the down
        ' button uses "V". Both are 21 wide, pinned right and Readwrite, with no security group
        ' string.
        ProductTagItemGrid_Columns.COLUMN_SORTORDERUPBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_SORTORDERUPBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
            Convert.ToChar(581),
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The tag grid ends with the down button. The three Readwrite buttons are all pinned
        ' right: delete at 22 wide, and up and down at 21 each.
        ProductTagItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_SORTORDERDOWNBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
            "V",
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' This grid is given only GetType(ProductTagItemGrid_Columns), not the column objects
        ' themselves. Every column member of that type therefore has to be assigned above this
        ' line. The members are reached through the type name, so they are Shared. Building a
        ' second Fields instance replaces the column objects that any grid built earlier also
        ' sees.
        ProductTagItemGrid = New CloudStreet.WinForms.Controls.Grids.Grid(
            "ProductTagItemGrid",
            GetType(ProductTagItemGrid_Columns),
            ProductTagItem.Fields.PRODUCTTAGID,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            True, False, False, False,
            False, False,
            "Products",
            True, Nothing, Nothing, Nothing, False, False
        )
        ' The variety grid repeats the tag grid's layout column for column: bookkeeping columns,
        ' ProductID, SortOrder, one drop-down, delete, then up and down.
        ProductVarietyGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISVALID",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The variety grid's bookkeeping columns are built with the same arguments as the tag
        ' grid's, but they are assigned to ProductVarietyGrid_Columns, a different type.
        ProductVarietyGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_HASCHANGED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Only the target type differs from the tag grid's COLUMN_ISDELETED.
        ProductVarietyGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISDELETED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Only the target type differs from the tag grid's COLUMN_ERRORFLAG.
        ProductVarietyGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORFLAG",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' As in the tag grid, the error button column is 21 wide and pinned left.
        ProductVarietyGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ERRORTEXT is the last bookkeeping column in the variety grid.
        ProductVarietyGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORTEXT",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' ProductID is taken from ProductVariety.Fields, not ProductTagItem.Fields. Each grid
        ' names its own field set.
        ProductVarietyGrid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductVariety.Fields.PRODUCTID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' SortOrder is Decimal_ with PermissionType.None, as in the tag grid.
        ProductVarietyGrid_Columns.SortOrder = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductVariety.Fields.SORTORDER,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The drop-down names the Variety fields for the list: VARIETYID and VARIETYNAME. The grid
        ' below is keyed on VARIETYID.
        ProductVarietyGrid_Columns.VarietyID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductVariety.Fields.VARIETYID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Drop_Down_List,
            "Variety ",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, True, True,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID, QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The delete column's name is "PRODUCTVARIETYGRID_" followed by DELETEBUTTON, following
        ' the same rule as the tag grid's delete column.
        ProductVarietyGrid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "PRODUCTVARIETYGRID_DELETEBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
            "X",
            22,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, True, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The up button's caption comes from the same character code as the tag grid's up button.
        ProductVarietyGrid_Columns.COLUMN_SORTORDERUPBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_SORTORDERUPBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
            Convert.ToChar(581),
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The tag and variety grids pass True in the first flag after the permission and in the
        ' flag after "Products". The stock and cost grids pass False in both places.
        ProductVarietyGrid_Columns.COLUMN_SORTORDERDOWNBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_SORTORDERDOWNBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Button,
            "V",
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Everything this grid needs comes from ProductVarietyGrid_Columns, which must be fully
        ' assigned above.
        ProductVarietyGrid = New CloudStreet.WinForms.Controls.Grids.Grid(
            "ProductVarietyGrid",
            GetType(ProductVarietyGrid_Columns),
            ProductVariety.Fields.VARIETYID,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            True, False, False, False,
            False, False,
            "Products",
            True, Nothing, Nothing, Nothing, False, False
        )
        ' The stock grid starts with the same six bookkeeping columns as the other grids, under
        ' the same names.
        Movement_LocationStockGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISVALID",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The stock grid's COLUMN_HASCHANGED is built exactly like the one in the tag grid.
        Movement_LocationStockGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_HASCHANGED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ISDELETED is built exactly like the one in the other grids.
        Movement_LocationStockGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISDELETED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ERRORFLAG is built exactly like the one in the other grids.
        Movement_LocationStockGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORFLAG",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The error button column is 21 wide and pinned left, as in the other grids.
        Movement_LocationStockGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' This grid defines no delete, up or down columns. GridDropdownButton is its only
        ' Readwrite column.
        Movement_LocationStockGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORTEXT",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' IsBonded and IsOurLocation are Boolean columns with PermissionType.None and no caption.
        ' The drop-down button column further down refers to them by member, so they must stay
        ' above it.
        Movement_LocationStockGrid_Columns.IsBonded = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.ISBONDED,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' IsOurLocation is the column passed to the Stock Targets menu item.
        Movement_LocationStockGrid_Columns.IsOurLocation = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.ISOURLOCATION,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' LocationID, ProductID and StockTypeID are Decimal_ columns with PermissionType.None and
        ' no caption.
        Movement_LocationStockGrid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.LOCATIONID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' ProductID comes from Movement_LocationStockList.Fields, and it is also the key field
        ' passed when the grid is built.
        Movement_LocationStockGrid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.PRODUCTID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' StockTypeID sits beside the visible Stock Type name column below.
        Movement_LocationStockGrid_Columns.StockTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.STOCKTYPEID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The text columns Product, Depot, Stock Type and Default Stock Location are Read and
        ' belong to the Products group.
        Movement_LocationStockGrid_Columns.ProductFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.PRODUCTFULLNAME,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            "Product",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            156, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The Depot column shows LOCATIONNAME, the text partner of the hidden LocationID column.
        Movement_LocationStockGrid_Columns.LocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.LOCATIONNAME,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            "Depot",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            50, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Stock Type is the visible partner of StockTypeID.
        Movement_LocationStockGrid_Columns.StockTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.STOCKTYPENAME,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            "Stock Type",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            20, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' ControlChars.NewLine splits the header across two lines. The quantity and cost headers
        ' below do the same.
        Movement_LocationStockGrid_Columns.StockLocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.STOCKLOCATIONNAME,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            "Default Stock" & ControlChars.NewLine & "Location",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            50, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The footer sums stock quantity with the custom pattern, so rows of 1200 and 34.5 total
        ' 1,234.5. Up to three decimals are kept and trailing zeros are dropped; a value of 0.0004
        ' shows as 0.
        Movement_LocationStockGrid_Columns.CurrentStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.CURRENTSTOCKQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Stock Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' Pending Sales Qty has a Sum footer like Stock Qty. Rows of 3 and 2.25 total 5.25.
        Movement_LocationStockGrid_Columns.PendingSaleQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.PENDINGSALEQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Pending" & ControlChars.NewLine & "Sales Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' Current, pending and net stock quantities each carry a Sum summary. Days since last sale
        ' and days of sales do not.
        Movement_LocationStockGrid_Columns.NetStockQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.NETSTOCKQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Net" & ControlChars.NewLine & "Stock Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' Both day counts use "n0", are 60 wide, and align right, so 1500 shows as 1,500.
        Movement_LocationStockGrid_Columns.DaysSinceLastSale = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.DAYSSINCELASTSALE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Days Since" & ControlChars.NewLine & "Last Sale",
            60, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "n0", "n0", Nothing
        )
        ' Days of Sales is built like Days Since Last Sale, with width 60 and "n0" in both format
        ' positions, so 12.6 shows as 13.
        Movement_LocationStockGrid_Columns.SalesDays = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            Movement_LocationStockList.Fields.SALESDAYS,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Days of" & ControlChars.NewLine & "Sales",
            60, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "n0", "n0", Nothing
        )
        ' The menu items in this column take Movement_LocationStockGrid_Columns.IsOurLocation and
        ' IsBonded as their last argument. Those two columns are assigned higher up, so they
        ' already hold objects here. If their assignments moved below this statement, the items
        ' would receive Nothing instead.
        Movement_LocationStockGrid_Columns.GridDropdownButton = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "GridDropdownButton",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Drop_Down_Button,
            "View Related >>",
            100, Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Universal Full Access",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            New List(Of CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem) From {
            New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("MOVEMENT_LOCATIONSTOCKGRID_VIEWSTOCKTARGETBUTTON", "Stock Targets >>", Nothing,
                                                                           "GridDropdownButton", "Stock Control", True, False, Nothing, Nothing,
                                                                           Movement_LocationStockGrid_Columns.IsOurLocation),
            New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("MOVEMENT_LOCATIONSTOCKGRID_VIEWSALESORDERLINE_PENDINGBUTTON", "Pending Sales >>", Nothing,
                                                                           "GridDropdownButton", "Sales", False, False, Nothing, Nothing, Nothing),
            New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("MOVEMENT_LOCATIONSTOCKGRID_VIEWBONDEDSTOCKBUTTON", "Bonded Stock Overview >>", Nothing,
                                                                           "GridDropdownButton", "Investment Stock", False, False, Nothing, Nothing,
                                                                           Movement_LocationStockGrid_Columns.IsBonded)
            },
            Nothing, Nothing, Nothing
        )
        ' The grid is built from Movement_LocationStockGrid_Columns, which must be complete by
        ' this line. Its field argument is PRODUCTID.
        Movement_LocationStockGrid = New CloudStreet.WinForms.Controls.Grids.Grid(
            "Movement_LocationStockGrid",
            GetType(Movement_LocationStockGrid_Columns),
            Movement_LocationStockList.Fields.PRODUCTID,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            False, False,
            "Products",
            False, Nothing, Nothing, Nothing, False, False
        )
        ' The cost grid begins with the same six bookkeeping columns as the other three grids.
        ProductItemCostGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISVALID",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The cost grid's COLUMN_HASCHANGED is built exactly like the one in the other grids.
        ProductItemCostGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_HASCHANGED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ISDELETED is built exactly like the one in the other grids.
        ProductItemCostGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ISDELETED",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ERRORFLAG is built exactly like the one in the other grids.
        ProductItemCostGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORFLAG",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The error button column is 21 wide and pinned left, as in the other grids.
        ProductItemCostGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORBUTTON",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            21,
            Telerik.WinControls.UI.PinnedColumnPosition.Left,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' COLUMN_ERRORTEXT closes the bookkeeping set. The cost grid, like the stock grid, has no
        ' delete, up or down columns.
        ProductItemCostGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "COLUMN_ERRORTEXT",
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' HasDeliveryCost and HasDutyCost are referenced by the menu items of the
        ' GridDropdownButton column below, so their assignments must stay ahead of that column.
        ProductItemCostGrid_Columns.HasDeliveryCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.HASDELIVERYCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' HasDutyCost is passed to the Duty Only menu item, and HasDeliveryCost to the Delivery
        ' item.
        ProductItemCostGrid_Columns.HasDutyCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.HASDUTYCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Boolean_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The min and max order date columns have no caption and carry PermissionType.None.
        ProductItemCostGrid_Columns.MaxDeliveryOrderDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.MAXDELIVERYORDERDATE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The order date columns are typed String, so no date format is given to them.
        ProductItemCostGrid_Columns.MaxDutyOnlyOrderDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.MAXDUTYONLYORDERDATE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' MinDeliveryOrderDate is built like MaxDeliveryOrderDate.
        ProductItemCostGrid_Columns.MinDeliveryOrderDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.MINDELIVERYORDERDATE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' MinDutyOnlyOrderDate is built like MaxDutyOnlyOrderDate.
        ProductItemCostGrid_Columns.MinDutyOnlyOrderDate = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.MINDUTYONLYORDERDATE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' ProductID is a hidden identifier column. Unlike in the stock grid, it is not this grid's
        ' key field.
        ProductItemCostGrid_Columns.ProductID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.PRODUCTID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' These identifier columns are Decimal_ with no caption and PermissionType.None.
        ProductItemCostGrid_Columns.ProductItemCostID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.PRODUCTITEMCOSTID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' PurchaseOrderID is a hidden identifier column.
        ProductItemCostGrid_Columns.PurchaseOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.PURCHASEORDERID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' PurchaseOrderLineID is a hidden identifier column.
        ProductItemCostGrid_Columns.PurchaseOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.PURCHASEORDERLINEID,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' PurchaseOrderNo is Decimal_ with no caption, so it is not shown as text.
        ProductItemCostGrid_Columns.PurchaseOrderNo = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.PURCHASEORDERNO,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            Nothing,
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.None,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Delivery date/time is 140 wide and centred, the only centred column in this grid.
        ProductItemCostGrid_Columns.MovementDateTime = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.MOVEMENTDATETIME,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            "Delivery Date/Time",
            140, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleCenter, Nothing, Nothing,
            Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing
        )
        ' PO Line No is a Read text column. It shows PURCHASEORDERLINENOTEXT rather than the
        ' numeric line ID.
        ProductItemCostGrid_Columns.PurchaseOrderLineNoText = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.PURCHASEORDERLINENOTEXT,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            "PO Line No",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            21, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Purchase, delivery and return quantities have no Sum. Only net quantity, weighting
        ' quantity and the two weighted costs carry a summary in this grid.
        ProductItemCostGrid_Columns.ItemPurchaseQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMPURCHASEQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Purchase Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' Delivery quantity carries the same two format strings as purchase quantity: 1234.5678
        ' becomes 1,234.568 under the pattern and 1.23E+03 under "g3".
        ProductItemCostGrid_Columns.ItemMovementQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMMOVEMENTQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Delivery Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' Return quantity is built like purchase and delivery quantity, with no Sum.
        ProductItemCostGrid_Columns.ItemReturnQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMRETURNQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Return Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' The net quantity footer uses the three-decimal pattern, so rows of 12 and 6.5 total
        ' 18.5.
        ProductItemCostGrid_Columns.ItemNetQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMNETQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Net Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' Width-5 separator columns split the cost grid into groups. The first group is the
        ' quantities. Then come purchase price, currency and rate, and then bottling. After that
        ' come duty, corrections, delivery and reds, then full cost, delivery with reds and
        ' weighting quantity, and finally the weighted costs.
        ProductItemCostGrid_Columns.PreSeparator107408 = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "PreSeparator107408",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Separator,
            Nothing,
            5,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The four-decimal pattern always prints four places, so 3.5 shows as 3.5000 and 1234.5 as
        ' 1,234.5000. The "n4" passed alongside gives the same digits with group separators.
        ProductItemCostGrid_Columns.ItemPurchasePrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMPURCHASEPRICE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Purchase Price",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' Currency is a Read text column with no width given. Its neighbours are numeric and 90
        ' wide.
        ProductItemCostGrid_Columns.CurrencyCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.CURRENCYCODE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.String,
            "Currency",
            Nothing,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            3, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The exchange rate uses four decimals, the same as the prices and costs around it.
        ProductItemCostGrid_Columns.ExchangeRate = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.EXCHANGERATE,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Exchange" & ControlChars.NewLine & "Rate",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' This separator ends the purchase price, currency and rate group. Its name differs from
        ' the others only in its digits.
        ProductItemCostGrid_Columns.PreSeparator107393 = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "PreSeparator107393",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Separator,
            Nothing,
            5,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' The bottling multiplier and the two bottling costs share the four-decimal pattern and
        ' carry no summary.
        ProductItemCostGrid_Columns.BottlingMultiplier = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.BOTTLINGMULTIPLIER,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Bottling" & ControlChars.NewLine & "Multiplier",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' Under the four-decimal pattern, 12.34567 shows as 12.3457.
        ProductItemCostGrid_Columns.BottlingItemCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.BOTTLINGITEMCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Bottling" & ControlChars.NewLine & "Item Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' Bottling misc item cost is built like bottling item cost.
        ProductItemCostGrid_Columns.BottlingMiscItemCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.BOTTLINGMISCITEMCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Bottling" & ControlChars.NewLine & "Misc Item Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' This separator ends the bottling group.
        ProductItemCostGrid_Columns.PreSeparator107402 = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "PreSeparator107402",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Separator,
            Nothing,
            5,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Duty cost and the two price corrections sit in one group with delivery and reds cost,
        ' between separators.
        ProductItemCostGrid_Columns.ItemDutyCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMDUTYCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Duty Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' The duty price correction is built like duty cost, with four decimals and no summary.
        ProductItemCostGrid_Columns.ItemDutyPriceCorrection = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMDUTYPRICECORRECTION,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item Duty" & ControlChars.NewLine & "Price Correction",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' The item price correction follows the same pattern as the duty price correction.
        ProductItemCostGrid_Columns.ItemPriceCorrection = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMPRICECORRECTION,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Price Correction",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' Delivery cost is built like the two corrections before it.
        ProductItemCostGrid_Columns.ItemDeliveryCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMDELIVERYCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Delivery Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' Reds cost ends the duty, corrections, delivery and reds group.
        ProductItemCostGrid_Columns.ItemRedsCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMREDSCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Reds Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' This separator begins the full cost and weighting group.
        ProductItemCostGrid_Columns.PreSeparator107403 = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "PreSeparator107403",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Separator,
            Nothing,
            5,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Full cost and "Item Delivery + Reds Cost" have no summary, unlike the weighted columns
        ' after the next separator.
        ProductItemCostGrid_Columns.ItemFullCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMFULLCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Full Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' The caption's second line starts with "+", so the header reads "Item Delivery" over "+
        ' Reds Cost".
        ProductItemCostGrid_Columns.ItemFullDeliveryCost = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMFULLDELIVERYCOST,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item Delivery" & ControlChars.NewLine & "+ Reds Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' The weighting quantity footer sums with three decimals, so rows of 12 and 6 total 18.
        ProductItemCostGrid_Columns.CalcQty = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.CALCQTY,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Weighting Qty",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.###", "g3", Nothing
        )
        ' This separator is the last one, placed before the weighted costs.
        ProductItemCostGrid_Columns.PreSeparator107399 = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "PreSeparator107399",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Separator,
            Nothing,
            5,
            Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing,
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing
        )
        ' Both weighted cost columns sum with four decimals, so rows of 60 and 33 total 93.0000 in
        ' the footer.
        ProductItemCostGrid_Columns.ItemCostWeighting = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMCOSTWEIGHTING,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item" & ControlChars.NewLine & "Weighted Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.0000", False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' Delivery weighted cost sums with the four-decimal pattern, so rows of 1.5 and 2.25 total
        ' 3.7500.
        ProductItemCostGrid_Columns.ItemDeliveryCostWeighting = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            ProductItemCost_List.Fields.ITEMDELIVERYCOSTWEIGHTING,
            CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal_,
            "Item Delivery" & ControlChars.NewLine & "Weighted Cost",
            90, Telerik.WinControls.UI.PinnedColumnPosition.None,
            CloudStreet.WinForms.Security.PermissionType.Read,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Products",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.0000", False, Nothing,
            ContentAlignment.MiddleRight, Nothing, Nothing,
            Nothing, "#####,###,###,###,##0.0000", "n4", Nothing
        )
        ' The second and third menu items take HasDeliveryCost and HasDutyCost as their last
        ' argument. Those columns must be assigned above this statement, or the items receive
        ' Nothing. The first item passes Nothing there.
        ProductItemCostGrid_Columns.GridDropdownButton = New CloudStreet.WinForms.Controls.Grids.GridColumn(
            "GridDropdownButton",
            CloudStreet.WinForms.Controls.Grids.ColumnType.Drop_Down_Button,
            "View Related >>",
            100, Telerik.WinControls.UI.PinnedColumnPosition.Right,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            Nothing, Nothing, Nothing, "Universal Full Access",
            CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
            ContentAlignment.MiddleLeft, Nothing, Nothing,
            New List(Of CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem) From {
            New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("PRODUCTITEMCOSTGRID_EDITPURCHASEORDERBUTTON", "Product Purchase Order >>", Nothing,
                                                                           "GridDropdownButton", "Purchases", True, False, Nothing, Nothing, Nothing),
            New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DELIVERYBUTTON", "Delivery Purchase Order(s) >>", Nothing,
                                                                           "GridDropdownButton", "Purchases", False, False, Nothing, Nothing,
                                                                           ProductItemCostGrid_Columns.HasDeliveryCost),
            New CloudStreet.WinForms.Controls.Grids.DropDownButtonMenuItem("PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DUTYONLYBUTTON", "Duty Only Purchase Order(s) >>", Nothing,
                                                                           "GridDropdownButton", "Purchases", False, False, Nothing, Nothing,
                                                                           ProductItemCostGrid_Columns.HasDutyCost)
            },
            Nothing, Nothing, Nothing
        )
        ' The grid is built from ProductItemCostGrid_Columns, which must be complete by this line.
        ' Its field argument is PRODUCTITEMCOSTID.
        ProductItemCostGrid = New CloudStreet.WinForms.Controls.Grids.Grid(
            "ProductItemCostGrid",
            GetType(ProductItemCostGrid_Columns),
            ProductItemCost_List.Fields.PRODUCTITEMCOSTID,
            CloudStreet.WinForms.Security.PermissionType.Readwrite,
            False, False, False, False,
            False, False,
            "Products",
            False, Nothing, Nothing, Nothing, False, False
        )

#End Region

        ' The list gives the tabs to the strip in this order: Main, Product Notes, Additional
        ' Details, Stock, ACP Calculation. The closing "Main" matches the Name of MainTab, so
        ' renaming that tab means changing this string as well.
        Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(
            New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {
                Me.MainTab,
                Me.ProductNotesTab,
                Me.AdditionalDetailsTab,
                Me.Movement_LocationStockTab,
                Me.ProductItemCostTab
            },
            "Main"
        )

        ' This call comes last, after Tabs has been assigned, because it runs on the finished tab
        ' strip.
        Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub


End Class
End Namespace
