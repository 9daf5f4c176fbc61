' Gives AppDBService data-access API objects for a range of silos, from sales-order lines through
' stock, suppliers, till reconciliation and two-factor devices. Each API object is created only
' when first needed and then cached. Each accessor checks its own backing field and builds the
' silo's API from DBConnection.AppDbCredentials only when that field is Nothing. It then marks a
' matching Boolean flag True and returns the cached object. The paired _IsInstantiated properties
' read those flags without constructing anything, so other code can see which APIs have been
' touched. No call order is required: any accessor may be read first, and repeated reads on one
' AppDBService return the same instance.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos

Namespace DAL
Partial Public Class AppDBService

#Region " Declarations "

	''' <summary>
	''' The backing field belongs to each AppDBService instance. Two AppDBService objects therefore
	''' build separate duty-paid APIs, while repeated reads on one object share a single API.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_DutyPaid As Silos.SalesOrderLine_DutyPaid.API
		Get
			' Only the assignment belongs to this single-line If. The flag update and Return below
			' run on every read, whether or not construction happened here.
			If _salesOrderLine_DutyPaid Is Nothing Then _salesOrderLine_DutyPaid = New Silos.SalesOrderLine_DutyPaid.API(DBConnection.AppDbCredentials)
			' The flag is set after the constructor returns. A constructor that throws leaves both
			' field and flag as they were, and the next read simply tries to build the API again.
			_salesOrderLine_DutyPaid_IsInstantiated = True
			' Hands back the cached reference, so any state the API object keeps survives between
			' reads instead of being reset.
			Return _salesOrderLine_DutyPaid
		End Get
	End Property
	''' <summary>
	''' Reads the flag alone. Unlike the accessor below, it can be queried without building the
	''' gift-voucher API or reading the database credentials.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_GiftVoucher_IsInstantiated As Boolean
		Get
			' The flag shows whether the accessor has been read, not merely whether the field
			' holds a value. The accessor is the only code here that sets it True.
			Return _salesOrderLine_GiftVoucher_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' Trace: the first read finds _salesOrderLine_GiftVoucher Nothing, constructs the API, sets
	''' the flag True and returns it. A second read skips construction, sets True again and returns
	''' the identical instance.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_GiftVoucher As Silos.SalesOrderLine_GiftVoucher.API
		Get
			' DBConnection.AppDbCredentials is read only on this first construction. If the
			' credentials change afterwards, the already cached object is not rebuilt with them.
			If _salesOrderLine_GiftVoucher Is Nothing Then _salesOrderLine_GiftVoucher = New Silos.SalesOrderLine_GiftVoucher.API(DBConnection.AppDbCredentials)
			' Runs on every read, so once True the flag stays True; nothing in this file resets it
			' to False.
			_salesOrderLine_GiftVoucher_IsInstantiated = True
			Return _salesOrderLine_GiftVoucher
		End Get
	End Property
	''' <summary>
	''' Each silo has its own flag. Reading SalesOrderLine_GridList marks only this one and leaves
	''' the flags of neighbouring silos unchanged.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_GridList_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_GridList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_GridList As Silos.SalesOrderLine_GridList.API
		Get
			' The API type is reached through the Silos namespace imported at the top and
			' qualified here as Silos.SalesOrderLine_GridList.API.
			If _salesOrderLine_GridList Is Nothing Then _salesOrderLine_GridList = New Silos.SalesOrderLine_GridList.API(DBConnection.AppDbCredentials)
			_salesOrderLine_GridList_IsInstantiated = True
			Return _salesOrderLine_GridList
		End Get
	End Property
	''' <summary>
	''' Checking this never triggers the accessor, so before SalesOrderLine_List has been read it
	''' still holds whatever value the flag started with.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_List_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_List As Silos.SalesOrderLine_List.API
		Get
			' The property is ReadOnly, so outside code cannot swap in another instance. This line
			' is the only place shown that assigns _salesOrderLine_List.
			If _salesOrderLine_List Is Nothing Then _salesOrderLine_List = New Silos.SalesOrderLine_List.API(DBConnection.AppDbCredentials)
			_salesOrderLine_List_IsInstantiated = True
			Return _salesOrderLine_List
		End Get
	End Property
	''' <summary>
	''' Matches the accessor below by name. This flag must be the one that accessor sets, or the
	''' property would report on a different silo.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_LookUpInfo_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_LookUpInfo_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_LookUpInfo As Silos.SalesOrderLine_LookUpInfo.API
		Get
			' A caller that keeps the returned reference holds the same object this property would
			' return on any later read, because the field is never replaced once set.
			If _salesOrderLine_LookUpInfo Is Nothing Then _salesOrderLine_LookUpInfo = New Silos.SalesOrderLine_LookUpInfo.API(DBConnection.AppDbCredentials)
			_salesOrderLine_LookUpInfo_IsInstantiated = True
			Return _salesOrderLine_LookUpInfo
		End Get
	End Property
	''' <summary>
	''' Cheap to call repeatedly, since it only returns a Boolean field and does no construction or
	''' database work.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_PendingList_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_PendingList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_PendingList As Silos.SalesOrderLine_PendingList.API
		Get
			' After the first read, construction is skipped. The cost of building the pending-list
			' API is paid once per AppDBService instance.
			If _salesOrderLine_PendingList Is Nothing Then _salesOrderLine_PendingList = New Silos.SalesOrderLine_PendingList.API(DBConnection.AppDbCredentials)
			_salesOrderLine_PendingList_IsInstantiated = True
			Return _salesOrderLine_PendingList
		End Get
	End Property
	''' <summary>
	''' Lets code that works across many silos check only the APIs that were actually used, without
	''' creating the pick-list API just to inspect it.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_PickList_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_PickList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_PickList As Silos.SalesOrderLine_PickList.API
		Get
			' Reading this property is itself the act that marks the pick-list silo as used, even
			' if the caller then does nothing with the returned object.
			If _salesOrderLine_PickList Is Nothing Then _salesOrderLine_PickList = New Silos.SalesOrderLine_PickList.API(DBConnection.AppDbCredentials)
			_salesOrderLine_PickList_IsInstantiated = True
			Return _salesOrderLine_PickList
		End Get
	End Property
	''' <summary>
	''' Flag for the sales-analysis silo, which is separate from the e-mail-address variant below.
	''' Each keeps its own field and flag.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_SalesAnalysis_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_SalesAnalysis_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_SalesAnalysis As Silos.SalesOrderLine_SalesAnalysis.API
		Get
			' Builds only the plain sales-analysis API. Reading it does not create or flag
			' SalesOrderLine_SalesAnalysis_EMailAddress, and the reverse holds too.
			If _salesOrderLine_SalesAnalysis Is Nothing Then _salesOrderLine_SalesAnalysis = New Silos.SalesOrderLine_SalesAnalysis.API(DBConnection.AppDbCredentials)
			_salesOrderLine_SalesAnalysis_IsInstantiated = True
			Return _salesOrderLine_SalesAnalysis
		End Get
	End Property
	''' <summary>
	''' The backing field name is the property name with a leading underscore and a lower-cased
	''' first letter. A new silo needs the same pairing to keep these properties in step.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_SalesAnalysis_EMailAddress_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_SalesAnalysis_EMailAddress_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_SalesAnalysis_EMailAddress As Silos.SalesOrderLine_SalesAnalysis_EMailAddress.API
		Get
			' Same four-step shape as every accessor above: test for Nothing, construct with the
			' shared credentials, mark the flag, return the cached field.
			If _salesOrderLine_SalesAnalysis_EMailAddress Is Nothing Then _salesOrderLine_SalesAnalysis_EMailAddress = New Silos.SalesOrderLine_SalesAnalysis_EMailAddress.API(DBConnection.AppDbCredentials)
			_salesOrderLine_SalesAnalysis_EMailAddress_IsInstantiated = True
			Return _salesOrderLine_SalesAnalysis_EMailAddress
		End Get
	End Property
	''' <summary>
	''' A True result means the search accessor has returned an object at least once on this
	''' AppDBService instance.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_Search_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_Search_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_Search As Silos.SalesOrderLine_Search.API
		Get
			' A single read both constructs and flags. Code that wants to know whether searching
			' was used should read the flag first, because reading this accessor changes the
			' answer.
			If _salesOrderLine_Search Is Nothing Then _salesOrderLine_Search = New Silos.SalesOrderLine_Search.API(DBConnection.AppDbCredentials)
			_salesOrderLine_Search_IsInstantiated = True
			Return _salesOrderLine_Search
		End Get
	End Property
	''' <summary>
	''' Stays False only until the first read of SalesOrderLine_ShortQty. After that, later reads
	''' cannot make it False again.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_ShortQty_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_ShortQty_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_ShortQty As Silos.SalesOrderLine_ShortQty.API
		Get
			' If the constructor fails here, the exception passes to the caller unchanged and
			' _salesOrderLine_ShortQty remains Nothing.
			If _salesOrderLine_ShortQty Is Nothing Then _salesOrderLine_ShortQty = New Silos.SalesOrderLine_ShortQty.API(DBConnection.AppDbCredentials)
			_salesOrderLine_ShortQty_IsInstantiated = True
			Return _salesOrderLine_ShortQty
		End Get
	End Property
	''' <summary>
	''' Flag paired with SalesOrderLine_TradingComparison below, updated only by that accessor.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_TradingComparison_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_TradingComparison_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_TradingComparison As Silos.SalesOrderLine_TradingComparison.API
		Get
			' Credentials are passed straight to the constructor. This property adds no checks of
			' its own, so any rule about their content rests with the API type.
			If _salesOrderLine_TradingComparison Is Nothing Then _salesOrderLine_TradingComparison = New Silos.SalesOrderLine_TradingComparison.API(DBConnection.AppDbCredentials)
			_salesOrderLine_TradingComparison_IsInstantiated = True
			Return _salesOrderLine_TradingComparison
		End Get
	End Property
	''' <summary>
	''' Reports whether the VCIS-list accessor below has been read. The name is used here exactly as
	''' it stands.
	''' </summary>
	Public ReadOnly Property SalesOrderLine_VCISList_IsInstantiated As Boolean
		Get
			Return _salesOrderLine_VCISList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLine_VCISList As Silos.SalesOrderLine_VCISList.API
		Get
			' Same lazy construction. Once this line has run successfully, every later read skips
			' the New call.
			If _salesOrderLine_VCISList Is Nothing Then _salesOrderLine_VCISList = New Silos.SalesOrderLine_VCISList.API(DBConnection.AppDbCredentials)
			_salesOrderLine_VCISList_IsInstantiated = True
			Return _salesOrderLine_VCISList
		End Get
	End Property
	''' <summary>
	''' Flag name follows the SalesOrderLineTotal_Populate accessor, not the SalesOrderLine_ prefix
	''' of the entries above.
	''' </summary>
	Public ReadOnly Property SalesOrderLineTotal_Populate_IsInstantiated As Boolean
		Get
			Return _salesOrderLineTotal_Populate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderLineTotal_Populate As Silos.SalesOrderLineTotal_Populate.API
		Get
			' Constructs the populate API on first use only. Anything that API does runs only when
			' the caller invokes it, not when the property is read.
			If _salesOrderLineTotal_Populate Is Nothing Then _salesOrderLineTotal_Populate = New Silos.SalesOrderLineTotal_Populate.API(DBConnection.AppDbCredentials)
			_salesOrderLineTotal_Populate_IsInstantiated = True
			Return _salesOrderLineTotal_Populate
		End Get
	End Property
	''' <summary>
	''' Flag for SalesOrderStatus, set by the accessor that follows.
	''' </summary>
	Public ReadOnly Property SalesOrderStatus_IsInstantiated As Boolean
		Get
			Return _salesOrderStatus_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SalesOrderStatus As Silos.SalesOrderStatus.API
		Get
			' Once constructed, this status API is shared by every caller reading SalesOrderStatus
			' through this AppDBService instance.
			If _salesOrderStatus Is Nothing Then _salesOrderStatus = New Silos.SalesOrderStatus.API(DBConnection.AppDbCredentials)
			_salesOrderStatus_IsInstantiated = True
			Return _salesOrderStatus
		End Get
	End Property
	''' <summary>
	''' Reading this flag does not touch the server-edition silo.
	''' </summary>
	Public ReadOnly Property ServerEdition_IsInstantiated As Boolean
		Get
			Return _serverEdition_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property ServerEdition As Silos.ServerEdition.API
		Get
			' Built from the same AppDbCredentials as the other silos here, so each cached API
			' object is created with whatever credentials were current at its own first read.
			If _serverEdition Is Nothing Then _serverEdition = New Silos.ServerEdition.API(DBConnection.AppDbCredentials)
			_serverEdition_IsInstantiated = True
			Return _serverEdition
		End Get
	End Property
	''' <summary>
	''' The backing flag keeps the SQL prefix with only its first letter lowered, giving
	''' _sQLRoleMember_AddAll_IsInstantiated.
	''' </summary>
	Public ReadOnly Property SQLRoleMember_AddAll_IsInstantiated As Boolean
		Get
			Return _sQLRoleMember_AddAll_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SQLRoleMember_AddAll As Silos.SQLRoleMember_AddAll.API
		Get
			' Following the naming rule, SQLRoleMember_AddAll maps to the field
			' _sQLRoleMember_AddAll. A rename must change the property, field and flag together.
			If _sQLRoleMember_AddAll Is Nothing Then _sQLRoleMember_AddAll = New Silos.SQLRoleMember_AddAll.API(DBConnection.AppDbCredentials)
			_sQLRoleMember_AddAll_IsInstantiated = True
			Return _sQLRoleMember_AddAll
		End Get
	End Property
	''' <summary>
	''' Separate from the add-all flag. Reading SQLRoleMember_AddAll leaves this one untouched.
	''' </summary>
	Public ReadOnly Property SQLRoleMember_DropAll_IsInstantiated As Boolean
		Get
			Return _sQLRoleMember_DropAll_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SQLRoleMember_DropAll As Silos.SQLRoleMember_DropAll.API
		Get
			' Constructs the drop-all API lazily like the others. Creating it performs no action
			' by itself, because this property only builds and returns the object.
			If _sQLRoleMember_DropAll Is Nothing Then _sQLRoleMember_DropAll = New Silos.SQLRoleMember_DropAll.API(DBConnection.AppDbCredentials)
			_sQLRoleMember_DropAll_IsInstantiated = True
			Return _sQLRoleMember_DropAll
		End Get
	End Property
	''' <summary>
	''' Flag for the SQLUser_Invalid silo, read without side effects.
	''' </summary>
	Public ReadOnly Property SQLUser_Invalid_IsInstantiated As Boolean
		Get
			Return _sQLUser_Invalid_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SQLUser_Invalid As Silos.SQLUser_Invalid.API
		Get
			' Once _sQLUser_Invalid is set, later reads return it unchanged.
			If _sQLUser_Invalid Is Nothing Then _sQLUser_Invalid = New Silos.SQLUser_Invalid.API(DBConnection.AppDbCredentials)
			_sQLUser_Invalid_IsInstantiated = True
			Return _sQLUser_Invalid
		End Get
	End Property
	Public ReadOnly Property SQLUser_Missing_IsInstantiated As Boolean
		Get
			Return _sQLUser_Missing_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SQLUser_Missing As Silos.SQLUser_Missing.API
		Get
			' Same pattern for SQLUser_Missing. Its field and flag are independent of
			' SQLUser_Invalid.
			If _sQLUser_Missing Is Nothing Then _sQLUser_Missing = New Silos.SQLUser_Missing.API(DBConnection.AppDbCredentials)
			_sQLUser_Missing_IsInstantiated = True
			Return _sQLUser_Missing
		End Get
	End Property
	Public ReadOnly Property StockLocation_IsInstantiated As Boolean
		Get
			Return _stockLocation_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StockLocation As Silos.StockLocation.API
		Get
			' First read of StockLocation builds its API. Later reads return the cached object.
			If _stockLocation Is Nothing Then _stockLocation = New Silos.StockLocation.API(DBConnection.AppDbCredentials)
			_stockLocation_IsInstantiated = True
			Return _stockLocation
		End Get
	End Property
	Public ReadOnly Property StockTake_IsInstantiated As Boolean
		Get
			Return _stockTake_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StockTake As Silos.StockTake.API
		Get
			' StockTake and the StockTake_ entries below each have their own field. Reading
			' StockTake does not build StockTake_Confirm or StockTake_List.
			If _stockTake Is Nothing Then _stockTake = New Silos.StockTake.API(DBConnection.AppDbCredentials)
			_stockTake_IsInstantiated = True
			Return _stockTake
		End Get
	End Property
	Public ReadOnly Property StockTake_Confirm_IsInstantiated As Boolean
		Get
			Return _stockTake_Confirm_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StockTake_Confirm As Silos.StockTake_Confirm.API
		Get
			' Builds the confirm API on first read. Its flag is set only when this accessor is
			' read, never by reading StockTake.
			If _stockTake_Confirm Is Nothing Then _stockTake_Confirm = New Silos.StockTake_Confirm.API(DBConnection.AppDbCredentials)
			_stockTake_Confirm_IsInstantiated = True
			Return _stockTake_Confirm
		End Get
	End Property
	Public ReadOnly Property StockTake_List_IsInstantiated As Boolean
		Get
			Return _stockTake_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StockTake_List As Silos.StockTake_List.API
		Get
			If _stockTake_List Is Nothing Then _stockTake_List = New Silos.StockTake_List.API(DBConnection.AppDbCredentials)
			_stockTake_List_IsInstantiated = True
			Return _stockTake_List
		End Get
	End Property
	Public ReadOnly Property StocktakeItem_IsInstantiated As Boolean
		Get
			Return _stocktakeItem_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' StocktakeItem uses a lower-case t in take, so its field is _stocktakeItem and not
	''' _stockTakeItem. The spelling must match exactly when editing.
	''' </summary>
	Public ReadOnly Property StocktakeItem As Silos.StocktakeItem.API
		Get
			If _stocktakeItem Is Nothing Then _stocktakeItem = New Silos.StocktakeItem.API(DBConnection.AppDbCredentials)
			_stocktakeItem_IsInstantiated = True
			Return _stocktakeItem
		End Get
	End Property
	Public ReadOnly Property StocktakeItem_InvalidCorrectionList_IsInstantiated As Boolean
		Get
			Return _stocktakeItem_InvalidCorrectionList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StocktakeItem_InvalidCorrectionList As Silos.StocktakeItem_InvalidCorrectionList.API
		Get
			' Lazily builds the invalid-correction-list API for stocktake items and marks its own
			' flag.
			If _stocktakeItem_InvalidCorrectionList Is Nothing Then _stocktakeItem_InvalidCorrectionList = New Silos.StocktakeItem_InvalidCorrectionList.API(DBConnection.AppDbCredentials)
			_stocktakeItem_InvalidCorrectionList_IsInstantiated = True
			Return _stocktakeItem_InvalidCorrectionList
		End Get
	End Property
	Public ReadOnly Property StocktakeItem_List_IsInstantiated As Boolean
		Get
			Return _stocktakeItem_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StocktakeItem_List As Silos.StocktakeItem_List.API
		Get
			If _stocktakeItem_List Is Nothing Then _stocktakeItem_List = New Silos.StocktakeItem_List.API(DBConnection.AppDbCredentials)
			_stocktakeItem_List_IsInstantiated = True
			Return _stocktakeItem_List
		End Get
	End Property
	Public ReadOnly Property StocktakeItem_Totals_IsInstantiated As Boolean
		Get
			Return _stocktakeItem_Totals_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StocktakeItem_Totals As Silos.StocktakeItem_Totals.API
		Get
			' Constructs the totals API once. Repeated reads return the same object.
			If _stocktakeItem_Totals Is Nothing Then _stocktakeItem_Totals = New Silos.StocktakeItem_Totals.API(DBConnection.AppDbCredentials)
			_stocktakeItem_Totals_IsInstantiated = True
			Return _stocktakeItem_Totals
		End Get
	End Property
	Public ReadOnly Property StocktakeType_IsInstantiated As Boolean
		Get
			Return _stocktakeType_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StocktakeType As Silos.StocktakeType.API
		Get
			' The StocktakeType field follows the same lower-case spelling as StocktakeItem.
			If _stocktakeType Is Nothing Then _stocktakeType = New Silos.StocktakeType.API(DBConnection.AppDbCredentials)
			_stocktakeType_IsInstantiated = True
			Return _stocktakeType
		End Get
	End Property
	Public ReadOnly Property StockTarget_IsInstantiated As Boolean
		Get
			Return _stockTarget_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StockTarget As Silos.StockTarget.API
		Get
			' Same lazy construction for StockTarget. StockTarget_List below keeps a separate
			' cache.
			If _stockTarget Is Nothing Then _stockTarget = New Silos.StockTarget.API(DBConnection.AppDbCredentials)
			_stockTarget_IsInstantiated = True
			Return _stockTarget
		End Get
	End Property
	Public ReadOnly Property StockTarget_List_IsInstantiated As Boolean
		Get
			Return _stockTarget_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StockTarget_List As Silos.StockTarget_List.API
		Get
			If _stockTarget_List Is Nothing Then _stockTarget_List = New Silos.StockTarget_List.API(DBConnection.AppDbCredentials)
			_stockTarget_List_IsInstantiated = True
			Return _stockTarget_List
		End Get
	End Property
	Public ReadOnly Property StockType_IsInstantiated As Boolean
		Get
			Return _stockType_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property StockType As Silos.StockType.API
		Get
			' Built once per AppDBService instance from the shared credentials, like every
			' accessor in this file.
			If _stockType Is Nothing Then _stockType = New Silos.StockType.API(DBConnection.AppDbCredentials)
			_stockType_IsInstantiated = True
			Return _stockType
		End Get
	End Property
	Public ReadOnly Property Supplier_IsInstantiated As Boolean
		Get
			Return _supplier_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property Supplier As Silos.Supplier.API
		Get
			' Supplier is the base entry of a group. Each Supplier_ variant below constructs its
			' own API independently.
			If _supplier Is Nothing Then _supplier = New Silos.Supplier.API(DBConnection.AppDbCredentials)
			_supplier_IsInstantiated = True
			Return _supplier
		End Get
	End Property
	Public ReadOnly Property Supplier_List_IsInstantiated As Boolean
		Get
			Return _supplier_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property Supplier_List As Silos.Supplier_List.API
		Get
			If _supplier_List Is Nothing Then _supplier_List = New Silos.Supplier_List.API(DBConnection.AppDbCredentials)
			_supplier_List_IsInstantiated = True
			Return _supplier_List
		End Get
	End Property
	Public ReadOnly Property Supplier_Search_IsInstantiated As Boolean
		Get
			Return _supplier_Search_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property Supplier_Search As Silos.Supplier_Search.API
		Get
			' The search variant has a separate cache, so reading Supplier_Search never builds
			' Supplier.
			If _supplier_Search Is Nothing Then _supplier_Search = New Silos.Supplier_Search.API(DBConnection.AppDbCredentials)
			_supplier_Search_IsInstantiated = True
			Return _supplier_Search
		End Get
	End Property
	Public ReadOnly Property Supplier_SimpleList_IsInstantiated As Boolean
		Get
			Return _supplier_SimpleList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property Supplier_SimpleList As Silos.Supplier_SimpleList.API
		Get
			If _supplier_SimpleList Is Nothing Then _supplier_SimpleList = New Silos.Supplier_SimpleList.API(DBConnection.AppDbCredentials)
			_supplier_SimpleList_IsInstantiated = True
			Return _supplier_SimpleList
		End Get
	End Property
	Public ReadOnly Property SupplierInvoice_IsInstantiated As Boolean
		Get
			Return _supplierInvoice_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierInvoice As Silos.SupplierInvoice.API
		Get
			' Builds the supplier-invoice API on first read and caches it in _supplierInvoice.
			If _supplierInvoice Is Nothing Then _supplierInvoice = New Silos.SupplierInvoice.API(DBConnection.AppDbCredentials)
			_supplierInvoice_IsInstantiated = True
			Return _supplierInvoice
		End Get
	End Property
	Public ReadOnly Property SupplierInvoice_Balance_IsInstantiated As Boolean
		Get
			Return _supplierInvoice_Balance_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierInvoice_Balance As Silos.SupplierInvoice_Balance.API
		Get
			' The balance and unallocated variants each keep their own field and flag, so reading
			' one never builds the other.
			If _supplierInvoice_Balance Is Nothing Then _supplierInvoice_Balance = New Silos.SupplierInvoice_Balance.API(DBConnection.AppDbCredentials)
			_supplierInvoice_Balance_IsInstantiated = True
			Return _supplierInvoice_Balance
		End Get
	End Property
	Public ReadOnly Property SupplierInvoice_Unallocated_IsInstantiated As Boolean
		Get
			Return _supplierInvoice_Unallocated_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierInvoice_Unallocated As Silos.SupplierInvoice_Unallocated.API
		Get
			If _supplierInvoice_Unallocated Is Nothing Then _supplierInvoice_Unallocated = New Silos.SupplierInvoice_Unallocated.API(DBConnection.AppDbCredentials)
			_supplierInvoice_Unallocated_IsInstantiated = True
			Return _supplierInvoice_Unallocated
		End Get
	End Property
	Public ReadOnly Property SupplierInvoiceReconciliation_IsInstantiated As Boolean
		Get
			Return _supplierInvoiceReconciliation_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierInvoiceReconciliation As Silos.SupplierInvoiceReconciliation.API
		Get
			If _supplierInvoiceReconciliation Is Nothing Then _supplierInvoiceReconciliation = New Silos.SupplierInvoiceReconciliation.API(DBConnection.AppDbCredentials)
			_supplierInvoiceReconciliation_IsInstantiated = True
			Return _supplierInvoiceReconciliation
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_IsInstantiated As Boolean
		Get
			Return _supplierPrice_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPrice As Silos.SupplierPrice.API
		Get
			' SupplierPrice heads a group of price-related entries that each lazily create their
			' own API object.
			If _supplierPrice Is Nothing Then _supplierPrice = New Silos.SupplierPrice.API(DBConnection.AppDbCredentials)
			_supplierPrice_IsInstantiated = True
			Return _supplierPrice
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_Commit_IsInstantiated As Boolean
		Get
			Return _supplierPrice_Commit_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_Commit As Silos.SupplierPrice_Commit.API
		Get
			' The commit API is only constructed and returned here. Whatever it does runs only
			' when the caller invokes it on the returned object.
			If _supplierPrice_Commit Is Nothing Then _supplierPrice_Commit = New Silos.SupplierPrice_Commit.API(DBConnection.AppDbCredentials)
			_supplierPrice_Commit_IsInstantiated = True
			Return _supplierPrice_Commit
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_InvalidImport_IsInstantiated As Boolean
		Get
			Return _supplierPrice_InvalidImport_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_InvalidImport As Silos.SupplierPrice_InvalidImport.API
		Get
			' Invalid-import and valid-import entries are cached separately. Reading one does not
			' mark the other.
			If _supplierPrice_InvalidImport Is Nothing Then _supplierPrice_InvalidImport = New Silos.SupplierPrice_InvalidImport.API(DBConnection.AppDbCredentials)
			_supplierPrice_InvalidImport_IsInstantiated = True
			Return _supplierPrice_InvalidImport
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_List_IsInstantiated As Boolean
		Get
			Return _supplierPrice_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_List As Silos.SupplierPrice_List.API
		Get
			If _supplierPrice_List Is Nothing Then _supplierPrice_List = New Silos.SupplierPrice_List.API(DBConnection.AppDbCredentials)
			_supplierPrice_List_IsInstantiated = True
			Return _supplierPrice_List
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_SimpleList_IsInstantiated As Boolean
		Get
			Return _supplierPrice_SimpleList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_SimpleList As Silos.SupplierPrice_SimpleList.API
		Get
			If _supplierPrice_SimpleList Is Nothing Then _supplierPrice_SimpleList = New Silos.SupplierPrice_SimpleList.API(DBConnection.AppDbCredentials)
			_supplierPrice_SimpleList_IsInstantiated = True
			Return _supplierPrice_SimpleList
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_Update_IsInstantiated As Boolean
		Get
			Return _supplierPrice_Update_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_Update As Silos.SupplierPrice_Update.API
		Get
			' Constructs the update API on first read. Later reads reuse it.
			If _supplierPrice_Update Is Nothing Then _supplierPrice_Update = New Silos.SupplierPrice_Update.API(DBConnection.AppDbCredentials)
			_supplierPrice_Update_IsInstantiated = True
			Return _supplierPrice_Update
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_ValidImport_IsInstantiated As Boolean
		Get
			Return _supplierPrice_ValidImport_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPrice_ValidImport As Silos.SupplierPrice_ValidImport.API
		Get
			If _supplierPrice_ValidImport Is Nothing Then _supplierPrice_ValidImport = New Silos.SupplierPrice_ValidImport.API(DBConnection.AppDbCredentials)
			_supplierPrice_ValidImport_IsInstantiated = True
			Return _supplierPrice_ValidImport
		End Get
	End Property
	Public ReadOnly Property SupplierPriceImport_IsInstantiated As Boolean
		Get
			Return _supplierPriceImport_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPriceImport As Silos.SupplierPriceImport.API
		Get
			' SupplierPriceImport is a separate entry from the SupplierPrice_ group above, with
			' its own field and flag.
			If _supplierPriceImport Is Nothing Then _supplierPriceImport = New Silos.SupplierPriceImport.API(DBConnection.AppDbCredentials)
			_supplierPriceImport_IsInstantiated = True
			Return _supplierPriceImport
		End Get
	End Property
	Public ReadOnly Property SupplierPriceImport_Delete_IsInstantiated As Boolean
		Get
			Return _supplierPriceImport_Delete_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierPriceImport_Delete As Silos.SupplierPriceImport_Delete.API
		Get
			' The delete API is built lazily like the rest. Reading this property performs no
			' deletion by itself.
			If _supplierPriceImport_Delete Is Nothing Then _supplierPriceImport_Delete = New Silos.SupplierPriceImport_Delete.API(DBConnection.AppDbCredentials)
			_supplierPriceImport_Delete_IsInstantiated = True
			Return _supplierPriceImport_Delete
		End Get
	End Property
	Public ReadOnly Property SupplierQuote_IsInstantiated As Boolean
		Get
			Return _supplierQuote_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierQuote As Silos.SupplierQuote.API
		Get
			' Builds the supplier-quote API once per AppDBService instance.
			If _supplierQuote Is Nothing Then _supplierQuote = New Silos.SupplierQuote.API(DBConnection.AppDbCredentials)
			_supplierQuote_IsInstantiated = True
			Return _supplierQuote
		End Get
	End Property
	Public ReadOnly Property SupplierType_IsInstantiated As Boolean
		Get
			Return _supplierType_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SupplierType As Silos.SupplierType.API
		Get
			If _supplierType Is Nothing Then _supplierType = New Silos.SupplierType.API(DBConnection.AppDbCredentials)
			_supplierType_IsInstantiated = True
			Return _supplierType
		End Get
	End Property
	Public ReadOnly Property SysDate_IsInstantiated As Boolean
		Get
			Return _sysDate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SysDate As Silos.SysDate.API
		Get
			' SysDate and SysDateTime are distinct silos. Each caches its own API object.
			If _sysDate Is Nothing Then _sysDate = New Silos.SysDate.API(DBConnection.AppDbCredentials)
			_sysDate_IsInstantiated = True
			Return _sysDate
		End Get
	End Property
	Public ReadOnly Property SysDateTime_IsInstantiated As Boolean
		Get
			Return _sysDateTime_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property SysDateTime As Silos.SysDateTime.API
		Get
			' Reading SysDateTime builds only its own API. SysDate stays unbuilt until it is read.
			If _sysDateTime Is Nothing Then _sysDateTime = New Silos.SysDateTime.API(DBConnection.AppDbCredentials)
			_sysDateTime_IsInstantiated = True
			Return _sysDateTime
		End Get
	End Property
	Public ReadOnly Property TillReconciliation_IsInstantiated As Boolean
		Get
			Return _tillReconciliation_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property TillReconciliation As Silos.TillReconciliation.API
		Get
			' TillReconciliation is the base entry. The _Add, _Confirm and _List variants below
			' are cached separately.
			If _tillReconciliation Is Nothing Then _tillReconciliation = New Silos.TillReconciliation.API(DBConnection.AppDbCredentials)
			_tillReconciliation_IsInstantiated = True
			Return _tillReconciliation
		End Get
	End Property
	Public ReadOnly Property TillReconciliation_Add_IsInstantiated As Boolean
		Get
			Return _tillReconciliation_Add_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property TillReconciliation_Add As Silos.TillReconciliation_Add.API
		Get
			' Constructing the add API only prepares the object. Nothing is added until the caller
			' uses it.
			If _tillReconciliation_Add Is Nothing Then _tillReconciliation_Add = New Silos.TillReconciliation_Add.API(DBConnection.AppDbCredentials)
			_tillReconciliation_Add_IsInstantiated = True
			Return _tillReconciliation_Add
		End Get
	End Property
	Public ReadOnly Property TillReconciliation_Confirm_IsInstantiated As Boolean
		Get
			Return _tillReconciliation_Confirm_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property TillReconciliation_Confirm As Silos.TillReconciliation_Confirm.API
		Get
			If _tillReconciliation_Confirm Is Nothing Then _tillReconciliation_Confirm = New Silos.TillReconciliation_Confirm.API(DBConnection.AppDbCredentials)
			_tillReconciliation_Confirm_IsInstantiated = True
			Return _tillReconciliation_Confirm
		End Get
	End Property
	Public ReadOnly Property TillReconciliation_List_IsInstantiated As Boolean
		Get
			Return _tillReconciliation_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property TillReconciliation_List As Silos.TillReconciliation_List.API
		Get
			' Lazily builds the till-reconciliation list API and caches it.
			If _tillReconciliation_List Is Nothing Then _tillReconciliation_List = New Silos.TillReconciliation_List.API(DBConnection.AppDbCredentials)
			_tillReconciliation_List_IsInstantiated = True
			Return _tillReconciliation_List
		End Get
	End Property
	Public ReadOnly Property Title_IsInstantiated As Boolean
		Get
			Return _title_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property Title As Silos.Title.API
		Get
			' Same pattern for Title: construct when Nothing, flag True, return the cached field.
			If _title Is Nothing Then _title = New Silos.Title.API(DBConnection.AppDbCredentials)
			_title_IsInstantiated = True
			Return _title
		End Get
	End Property
	Public ReadOnly Property TrafficLight_IsInstantiated As Boolean
		Get
			Return _trafficLight_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property TrafficLight As Silos.TrafficLight.API
		Get
			' Builds the traffic-light API on its first read only.
			If _trafficLight Is Nothing Then _trafficLight = New Silos.TrafficLight.API(DBConnection.AppDbCredentials)
			_trafficLight_IsInstantiated = True
			Return _trafficLight
		End Get
	End Property
	Public ReadOnly Property TwoFactorDevice_IsInstantiated As Boolean
		Get
			Return _twoFactorDevice_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property TwoFactorDevice As Silos.TwoFactorDevice.API
		Get
			' The two-factor-device API is cached like the others. Credentials come from
			' DBConnection.AppDbCredentials at first read.
			If _twoFactorDevice Is Nothing Then _twoFactorDevice = New Silos.TwoFactorDevice.API(DBConnection.AppDbCredentials)
			_twoFactorDevice_IsInstantiated = True
			Return _twoFactorDevice
		End Get
	End Property
	Public ReadOnly Property TwoFactorDevice_Overnight_IsInstantiated As Boolean
		Get
			Return _twoFactorDevice_Overnight_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property TwoFactorDevice_Overnight As Silos.TwoFactorDevice_Overnight.API
		Get
			' The overnight variant keeps a separate field from TwoFactorDevice. Reading one does
			' not build the other.
			If _twoFactorDevice_Overnight Is Nothing Then _twoFactorDevice_Overnight = New Silos.TwoFactorDevice_Overnight.API(DBConnection.AppDbCredentials)
			_twoFactorDevice_Overnight_IsInstantiated = True
			Return _twoFactorDevice_Overnight
		End Get
	End Property
	''' <summary>
	''' Returns _twoFactorType_IsInstantiated directly. Like every flag reader here, it never
	''' constructs an API object.
	''' </summary>
	Public ReadOnly Property TwoFactorType_IsInstantiated As Boolean
		Get
			Return _twoFactorType_IsInstantiated
		End Get
	End Property

#End Region


End Class
End Namespace
