Option Strict On
Option Explicit On
Option Infer Off
Imports System.Data

Namespace DAL
Partial Public Class AppDBService

#Region "Private Declarations"
    ''' <summary>
    ''' AppDBService holds the connection settings plus one private slot per Silos handler. This
    ''' DataTable field is not one of those handlers and has no _IsInstantiated flag of its own. It
    ''' stays Nothing until something assigns it, so any read has to allow for Nothing.
    ''' </summary>
    Private _dbProcDataData As DataTable
    ''' <summary>
    ''' This Boolean starts False, as every Boolean field does. It is separate from the per-handler
    ''' _IsInstantiated flags, so setting it marks none of the handlers as created, and creating
    ''' handlers does not set it.
    ''' </summary>
    Private _isInitialised As Boolean

    'PART 1 - SILOS
#End Region

#Region "Property - Connection"
#End Region

#Region "Silos"
    ''' <summary>
    ''' Each field name comes from its type path by one rule. Take Silos.ActionFilter.API, drop the
    ''' Silos prefix and the API suffix to get ActionFilter, lower only its first character to get
    ''' actionFilter, then prefix an underscore to get _actionFilter. A new entry that follows the
    ''' rule lets a reader work out the field from the type, or the type from the field.
    ''' </summary>
    Private _actionFilter As Silos.ActionFilter.API
    ''' <summary>
    ''' This file imports only System.Data, so Silos is not an alias. The compiler resolves it by
    ''' searching the DAL namespace and its enclosing namespaces first, then the file and project
    ''' imports. A namespace named Silos declared inside DAL would therefore be chosen before one
    ''' declared further out, and the meaning of every declaration in this region would change.
    ''' </summary>
    Private _actionPriority As Silos.ActionPriority.API
    Private _address As Silos.Address.API
    Private _address_Copy As Silos.Address_Copy.API
    ''' <summary>
    ''' These are instance fields, not Shared ones. Each AppDBService object holds its own
    ''' independent set of slots, so assigning _address_DeleteOrphans on one instance leaves the
    ''' same field on any other instance at its prior value.
    ''' </summary>
    Private _address_DeleteOrphans As Silos.Address_DeleteOrphans.API
    Private _address_List As Silos.Address_List.API
    ''' <summary>
    ''' _address_SaleOrderDelivery and _address_SalesOrderDelivery two lines below differ by a whole
    ''' letter, not just by case. They are therefore separate identifiers with separate types, and
    ''' the same holds for the Invoice pair. Under Option Strict On, a value of one type can go into
    ''' the other field only through a widening conversion between them. Without such a conversion,
    ''' swapping the two is a compile-time error rather than a silent mix-up.
    ''' </summary>
    Private _address_SaleOrderDelivery As Silos.Address_SaleOrderDelivery.API
    Private _address_SaleOrderInvoice As Silos.Address_SaleOrderInvoice.API
    Private _address_SalesOrderDelivery As Silos.Address_SalesOrderDelivery.API
    Private _address_SalesOrderDeliveryList As Silos.Address_SalesOrderDeliveryList.API
    Private _address_SalesOrderInvoice As Silos.Address_SalesOrderInvoice.API
    Private _address_SalesOrderInvoiceList As Silos.Address_SalesOrderInvoiceList.API
    ''' <summary>
    ''' Private access spans partial declarations. Every Partial Class AppDBService block in the
    ''' same assembly compiles into one class, so a member written in another part can read and
    ''' assign _bondedPickList directly. Code outside the class can reach these handlers only
    ''' through members that AppDBService itself exposes.
    ''' </summary>
    Private _bondedPickList As Silos.BondedPickList.API
    Private _bondedPickList_ClientBondedRedemption As Silos.BondedPickList_ClientBondedRedemption.API
    ''' <summary>
    ''' Option Strict On rules out late binding. A member called on this field, or on any field
    ''' here, must exist on its declared Silos type, and the compiler rejects the call otherwise
    ''' instead of failing at run time.
    ''' </summary>
    Private _bondedPickList_ClientBondedTransfer As Silos.BondedPickList_ClientBondedTransfer.API
    Private _bondedPickList_ClientDutyOnlySale As Silos.BondedPickList_ClientDutyOnlySale.API
    Private _bondedPickList_ClientDutyPaidRedemption As Silos.BondedPickList_ClientDutyPaidRedemption.API
    Private _bondedPickList_List As Silos.BondedPickList_List.API
    Private _bondedPickList_OurBondedTransfer As Silos.BondedPickList_OurBondedTransfer.API
    Private _bondedPickList_OurBottling As Silos.BondedPickList_OurBottling.API
    Private _bondedPickList_OurDutyOnlyPurchase As Silos.BondedPickList_OurDutyOnlyPurchase.API
    Private _bondedPickList_OurDutyPaidRedemption As Silos.BondedPickList_OurDutyPaidRedemption.API
    Private _bondedPickListItem As Silos.BondedPickListItem.API
    Private _bondedPickListItem_List As Silos.BondedPickListItem_List.API
    Private _bondedPickListType As Silos.BondedPickListType.API
    ''' <summary>
    ''' In this file, Option Infer Off together with Option Strict On makes a local written as Dim x
    ''' = _bondedStock_Multi, with no As clause, a compile error. Such locals need an explicit As
    ''' Silos.BondedStock_Multi.API. Option statements apply per file, so code in other parts of the
    ''' class may be compiled under different settings.
    ''' </summary>
    Private _bondedStock_Multi As Silos.BondedStock_Multi.API
    Private _bondedStockPurchaseDetails As Silos.BondedStockPurchaseDetails.API
    Private _bondedStockPurchaseDutyDetails As Silos.BondedStockPurchaseDutyDetails.API
    Private _bondedStockPurchaseSummary As Silos.BondedStockPurchaseSummary.API
    Private _bondedStockPurchaseSummary_Search As Silos.BondedStockPurchaseSummary_Search.API
    Private _bondedStockSaleDetails As Silos.BondedStockSaleDetails.API
    Private _bondedStockSaleDutyDetails As Silos.BondedStockSaleDutyDetails.API
    Private _bondedStockSaleSummary As Silos.BondedStockSaleSummary.API
    Private _bondedStockSaleSummary_List As Silos.BondedStockSaleSummary_List.API
    Private _bondedStockSaleSummary_Populate As Silos.BondedStockSaleSummary_Populate.API
    Private _bondedStockSaleSummary_Search As Silos.BondedStockSaleSummary_Search.API
    Private _bondedStockSummary As Silos.BondedStockSummary.API
    ''' <summary>
    ''' None of these declarations has an initializer, so constructing AppDBService runs no code for
    ''' them. Each slot keeps its type's default value until some member assigns it, and any reader
    ''' of a slot that may not yet have been assigned has to allow for that default.
    ''' </summary>
    Private _brokingBondedStock As Silos.BrokingBondedStock.API
    Private _brokingBondedStock_CalcStockQty As Silos.BrokingBondedStock_CalcStockQty.API
    Private _brokingClientPrice As Silos.BrokingClientPrice.API
    Private _brokingStock_CombinedList As Silos.BrokingStock_CombinedList.API
    ''' <summary>
    ''' The word Region in Silos.ChildRegion_Refresh, and in _region further down, is part of a
    ''' namespace path. It has no tie to the #Region directive that brackets this block. That
    ''' directive only folds text in the editor and leaves the compiled fields unchanged.
    ''' </summary>
    Private _childRegion_Refresh As Silos.ChildRegion_Refresh.API
    Private _client As Silos.Client.API
    Private _client_Add As Silos.Client_Add.API
    Private _client_CalcBalance As Silos.Client_CalcBalance.API
    Private _client_DirectDebitList As Silos.Client_DirectDebitList.API
    Private _client_List As Silos.Client_List.API
    Private _client_Search As Silos.Client_Search.API
    Private _client_SimpleList As Silos.Client_SimpleList.API
    Private _client_WooCommerce As Silos.Client_WooCommerce.API
    Private _clientInvoiceSummary As Silos.ClientInvoiceSummary.API
    ''' <summary>
    ''' Fields in this region mostly follow the alphabetical order of their type names. Declaration
    ''' order has no effect on how code binds to them, and the compiler rejects a duplicate name
    ''' wherever it is placed. Keeping the order just puts a new slot beside its siblings, as the
    ''' two ClientInvoiceSummary entries sit together here.
    ''' </summary>
    Private _clientInvoiceSummary_MarkAsSent As Silos.ClientInvoiceSummary_MarkAsSent.API
    Private _clientPrice As Silos.ClientPrice.API
    Private _clientPrice_DaysSinceLastSale As Silos.ClientPrice_DaysSinceLastSale.API
    Private _clientPrice_Insert As Silos.ClientPrice_Insert.API
    Private _clientPrice_List As Silos.ClientPrice_List.API
    Private _clientPriceGroup As Silos.ClientPriceGroup.API
    Private _clientPriceGroupPrice As Silos.ClientPriceGroupPrice.API
    Private _clientReceipt As Silos.ClientReceipt.API
    Private _clientReceipt_Balance As Silos.ClientReceipt_Balance.API
    Private _clientReceipt_BalanceList As Silos.ClientReceipt_BalanceList.API
    Private _clientReceipt_Unallocated As Silos.ClientReceipt_Unallocated.API
    Private _clientReceiptReconciliation As Silos.ClientReceiptReconciliation.API
    Private _clientStatement As Silos.ClientStatement.API
    Private _clientStatement_EmailList As Silos.ClientStatement_EmailList.API
    Private _clientStatement_Generate As Silos.ClientStatement_Generate.API
    Private _clientStatement_List As Silos.ClientStatement_List.API
    Private _clientStatement_MarkAsSent As Silos.ClientStatement_MarkAsSent.API
    Private _clientStatement_Notes As Silos.ClientStatement_Notes.API
    Private _clientStatementReceipt As Silos.ClientStatementReceipt.API
    Private _clientStatementSalesOrder As Silos.ClientStatementSalesOrder.API
    Private _clientType As Silos.ClientType.API
    Private _colour As Silos.Colour.API
    Private _commType As Silos.CommType.API
    Private _commType_ByClientInvoiceSummary As Silos.CommType_ByClientInvoiceSummary.API
    Private _commType_ByPurchaseOrder As Silos.CommType_ByPurchaseOrder.API
    ''' <summary>
    ''' _config and the eleven _config_ fields after it each have a distinct type. Holding the base
    ''' _config instance does not supply any of the suffixed ones, and each one must be assigned on
    ''' its own before use.
    ''' </summary>
    Private _config As Silos.Config.API
    Private _config_AzureLevelElevatedDateTime As Silos.Config_AzureLevelElevatedDateTime.API
    Private _config_ClearSecurityRefresh As Silos.Config_ClearSecurityRefresh.API
    Private _config_Deployment As Silos.Config_Deployment.API
    Private _config_IsSecurityRefresh As Silos.Config_IsSecurityRefresh.API
    Private _config_IsWebsiteActionNotification As Silos.Config_IsWebsiteActionNotification.API
    Private _config_MaskData As Silos.Config_MaskData.API
    ''' <summary>
    ''' _config_SetIsDeploymentInProgress and this field differ by the Re prefix, so they are two
    ''' slots. The capital S in ReSet only mirrors the type name. Because binding ignores case, a
    ''' reference spelled _config_ResetIsDeploymentInProgress still reaches this field.
    ''' </summary>
    Private _config_ReSetIsDeploymentInProgress As Silos.Config_ReSetIsDeploymentInProgress.API
    Private _config_SetIsDeploymentInProgress As Silos.Config_SetIsDeploymentInProgress.API
    Private _config_SMSAlertRecipientList As Silos.Config_SMSAlertRecipientList.API
    Private _config_UpdateScript As Silos.Config_UpdateScript.API
    Private _config_WebStatus As Silos.Config_WebStatus.API
    Private _contact As Silos.Contact.API
    Private _contact_ClientDefault As Silos.Contact_ClientDefault.API
    Private _contact_SimpleList As Silos.Contact_SimpleList.API
    Private _contact_WooCommerce As Silos.Contact_WooCommerce.API
    Private _contactLog As Silos.ContactLog.API
    Private _contactLog_ActionCount As Silos.ContactLog_ActionCount.API
    Private _contactLog_ActionList As Silos.ContactLog_ActionList.API
    Private _contactLog_Client As Silos.ContactLog_Client.API
    Private _contactLog_List As Silos.ContactLog_List.API
    Private _contactLog_Supplier As Silos.ContactLog_Supplier.API
    Private _contactLogStatus As Silos.ContactLogStatus.API
    Private _creditFromType As Silos.CreditFromType.API
    Private _creditType_PurchaseOrderAction As Silos.CreditType_PurchaseOrderAction.API
    Private _creditType_SalesOrderAction As Silos.CreditType_SalesOrderAction.API
    Private _currency As Silos.Currency.API
    Private _currentVersion As Silos.CurrentVersion.API
    Private _databaseBackup As Silos.DatabaseBackup.API
    ''' <summary>
    ''' The Silos qualifier is what keeps this type apart from System.DayOfWeek. Shortening it to
    ''' DayOfWeek.API could resolve to a different namespace.
    ''' </summary>
    Private _dayOfWeek As Silos.DayOfWeek.API
    ''' <summary>
    ''' Here the rule meets a type that starts with capitals: DBMenuSection lowers only its first
    ''' character to give dBMenuSection, so the D becomes d while the B stays capital. Every _dB
    ''' field from here to _dBWebCacheExpiry follows the same pattern, and _vATRate and _vATType
    ''' further down do too.
    ''' </summary>
    Private _dBMenuSection As Silos.DBMenuSection.API
    ''' <summary>
    ''' This field is not the DataTable _dbProcDataData declared in the Private Declarations region,
    ''' because that name carries a second Data. Under case-insensitive matching, a reference
    ''' spelled _dbProcData binds to this Silos.DBProcData.API field, not to the DataTable.
    ''' </summary>
    Private _dBProcData As Silos.DBProcData.API
    Private _dBSchedule As Silos.DBSchedule.API
    Private _dBSchedule_Cancel As Silos.DBSchedule_Cancel.API
    Private _dBSchedule_Immediate As Silos.DBSchedule_Immediate.API
    Private _dBScheduleJob As Silos.DBScheduleJob.API
    Private _dBScheduleJob_ClearBlockedUntilDateTime As Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
    Private _dBScheduleJob_IsBlackOutTime As Silos.DBScheduleJob_IsBlackOutTime.API
    Private _dBScheduleJob_Reset As Silos.DBScheduleJob_Reset.API
    Private _dBScheduleJob_TaskList As Silos.DBScheduleJob_TaskList.API
    Private _dBScheduleJobTable As Silos.DBScheduleJobTable.API
    Private _dBScheduler As Silos.DBScheduler.API
    Private _dBScheduler_List As Silos.DBScheduler_List.API
    Private _dBSecurityGroup As Silos.DBSecurityGroup.API
    Private _dBUser As Silos.DBUser.API
    Private _dBUser_ByUserName As Silos.DBUser_ByUserName.API
    Private _dBUser_CheckPassword As Silos.DBUser_CheckPassword.API
    Private _dBUser_ClearPasswordReset As Silos.DBUser_ClearPasswordReset.API
    Private _dBUser_DeleteIsNotVerified As Silos.DBUser_DeleteIsNotVerified.API
    Private _dBUser_ForcedLogOut As Silos.DBUser_ForcedLogOut.API
    ''' <summary>
    ''' _dBUser_ForcedLogOut and _dBUser_ForcedLogOutDateTime are sibling slots.
    ''' Silos.DBUser_ForcedLogOutDateTime is its own namespace, not one nested under
    ''' Silos.DBUser_ForcedLogOut, so neither type is reachable through the other field.
    ''' </summary>
    Private _dBUser_ForcedLogOutDateTime As Silos.DBUser_ForcedLogOutDateTime.API
    Private _dBUser_IsAllPasswordResetEmailPending As Silos.DBUser_IsAllPasswordResetEmailPending.API
    Private _dBUser_IsTwoFactorAuthenticatorEmailPending As Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API
    Private _dBUser_IsVerifyEmailPending As Silos.DBUser_IsVerifyEmailPending.API
    Private _dBUser_List As Silos.DBUser_List.API
    Private _dBUser_Options As Silos.DBUser_Options.API
    Private _dBUser_PasswordResetEmailSent As Silos.DBUser_PasswordResetEmailSent.API
    Private _dBUser_PasswordResetRequest As Silos.DBUser_PasswordResetRequest.API
    Private _dBUser_PasswordResetRequestAll As Silos.DBUser_PasswordResetRequestAll.API
    Private _dBUser_SimpleList As Silos.DBUser_SimpleList.API
    Private _dBUser_SqlLoginAgentPassword As Silos.DBUser_SqlLoginAgentPassword.API
    Private _dBUser_SQLServerList As Silos.DBUser_SQLServerList.API
    Private _dBUser_TwoFactorAccessCode As Silos.DBUser_TwoFactorAccessCode.API
    Private _dBUser_TwoFactorAccessCodeRequest As Silos.DBUser_TwoFactorAccessCodeRequest.API
    Private _dBUser_TwoFactorAuthenticatorEmailSent As Silos.DBUser_TwoFactorAuthenticatorEmailSent.API
    Private _dBUser_TwoFactorAuthenticatorRequest As Silos.DBUser_TwoFactorAuthenticatorRequest.API
    Private _dBUser_Unauthorised As Silos.DBUser_Unauthorised.API
    Private _dBUser_UpdateCurrentLocation As Silos.DBUser_UpdateCurrentLocation.API
    Private _dBUser_ValidateCode As Silos.DBUser_ValidateCode.API
    Private _dBUser_Verified As Silos.DBUser_Verified.API
    Private _dBUser_VerifyEmailSent As Silos.DBUser_VerifyEmailSent.API
    Private _dBUser_VerifyRequest As Silos.DBUser_VerifyRequest.API
    ''' <summary>
    ''' _dBUserPassword and _dBUserPassword_IsCurrent start a new family after the _dBUser_ entries.
    ''' The missing underscore after DBUser makes them different namespace names from the _dBUser_
    ''' ones, so a search for the prefix _dBUser_ does not find them.
    ''' </summary>
    Private _dBUserPassword As Silos.DBUserPassword.API
    Private _dBUserPassword_IsCurrent As Silos.DBUserPassword_IsCurrent.API
    Private _dBUserPermission As Silos.DBUserPermission.API
    Private _dBUserProduct_Add As Silos.DBUserProduct_Add.API
    Private _dBUserProduct_Clear As Silos.DBUserProduct_Clear.API
    Private _dBUserRole As Silos.DBUserRole.API
    Private _dBUserRole_InvalidSQLRole As Silos.DBUserRole_InvalidSQLRole.API
    Private _dBUserRole_MissingSQLRole As Silos.DBUserRole_MissingSQLRole.API
    Private _dBUserRoleSecurity As Silos.DBUserRoleSecurity.API
    Private _dBUserRoleSecurity_IsFullAccess As Silos.DBUserRoleSecurity_IsFullAccess.API
    Private _dBUserRoleSecurity_List As Silos.DBUserRoleSecurity_List.API
    Private _dBUserRoleSecurity_Refresh As Silos.DBUserRoleSecurity_Refresh.API
    Private _dBWebCacheExpiry As Silos.DBWebCacheExpiry.API
    Private _deliveryBandCost As Silos.DeliveryBandCost.API
    Private _deliveryCostType As Silos.DeliveryCostType.API
    Private _deliveryItemCost As Silos.DeliveryItemCost.API
    Private _deliveryMethod As Silos.DeliveryMethod.API
    Private _deliveryMethod_List As Silos.DeliveryMethod_List.API
    Private _deliveryOrderLine As Silos.DeliveryOrderLine.API
    Private _deliveryOrderLine_List As Silos.DeliveryOrderLine_List.API
    Private _deliveryServiceLevel As Silos.DeliveryServiceLevel.API
    Private _deliveryStatus As Silos.DeliveryStatus.API
    Private _directDebitScheduleType As Silos.DirectDebitScheduleType.API
    Private _dropAllFunctions As Silos.DropAllFunctions.API
    Private _errorLog As Silos.ErrorLog.API
    Private _errorLog_Overnight As Silos.ErrorLog_Overnight.API
    Private _errorLog_Retry As Silos.ErrorLog_Retry.API
    Private _errorLog_SQLTimeoutAlertText As Silos.ErrorLog_SQLTimeoutAlertText.API
    Private _errorLog_SQLTimeoutList As Silos.ErrorLog_SQLTimeoutList.API
    Private _errorType As Silos.ErrorType.API
    ''' <summary>
    ''' Written as Silos.EventLog, so it cannot be taken for System.Diagnostics.EventLog. Keep the
    ''' qualifier if the declaration is edited.
    ''' </summary>
    Private _eventLog As Silos.EventLog.API
    Private _eventLog_AutoComplete As Silos.EventLog_AutoComplete.API
    Private _eventLog_Complete As Silos.EventLog_Complete.API
    Private _eventLog_DeploymentList As Silos.EventLog_DeploymentList.API
    Private _eventLog_List As Silos.EventLog_List.API
    Private _eventLog_Notes As Silos.EventLog_Notes.API
    Private _eventLog_Overnight As Silos.EventLog_Overnight.API
    Private _eventLog_Sage As Silos.EventLog_Sage.API
    Private _eventLog_WooCommerce As Silos.EventLog_WooCommerce.API
    Private _eventLog_WooCommerceFullSync As Silos.EventLog_WooCommerceFullSync.API
    Private _eventStatus As Silos.EventStatus.API
    Private _exciseCode As Silos.ExciseCode.API
    Private _hourOfDay As Silos.HourOfDay.API
    Private _localDateTime As Silos.LocalDateTime.API
    Private _location As Silos.Location.API
    Private _location_ByBondedPickListType As Silos.Location_ByBondedPickListType.API
    Private _location_ByStockType As Silos.Location_ByStockType.API
    Private _location_CompositeList As Silos.Location_CompositeList.API
    Private _location_List As Silos.Location_List.API
    Private _location_SimpleList As Silos.Location_SimpleList.API
    Private _locationType As Silos.LocationType.API
    Private _login As Silos.Login.API
    Private _loginSession As Silos.LoginSession.API
    Private _loginSession_Overnight As Silos.LoginSession_Overnight.API
    ''' <summary>
    ''' The _movement_ family runs through _movementType below. Each entry names its own Silos
    ''' namespace, so the base _movement slot gives no access to any of the suffixed handlers.
    ''' </summary>
    Private _movement As Silos.Movement.API
    Private _movement_BrokingStock As Silos.Movement_BrokingStock.API
    Private _movement_CalcIsCurrent As Silos.Movement_CalcIsCurrent.API
    Private _movement_CurrentStock As Silos.Movement_CurrentStock.API
    ''' <summary>
    ''' A type name with two underscores keeps both. Movement_CurrentStock_Editor lowers only its
    ''' first letter, giving _movement_CurrentStock_Editor. That is a different identifier from
    ''' _movement_CurrentStock on the line above, and its type is a separate namespace.
    ''' </summary>
    Private _movement_CurrentStock_Editor As Silos.Movement_CurrentStock_Editor.API
    Private _movement_DiscontinuationStock As Silos.Movement_DiscontinuationStock.API
    Private _movement_LocationStock_DutyPaidList As Silos.Movement_LocationStock_DutyPaidList.API
    Private _movement_LocationStockList As Silos.Movement_LocationStockList.API
    Private _movement_PopulateCurrentStock As Silos.Movement_PopulateCurrentStock.API
    Private _movement_PopulateSalesOrderStock As Silos.Movement_PopulateSalesOrderStock.API
    Private _movement_PurchaseStockDelivery As Silos.Movement_PurchaseStockDelivery.API
    Private _movement_PurchaseStockReturn As Silos.Movement_PurchaseStockReturn.API
    Private _movement_PurchaseStockReturn_Warning As Silos.Movement_PurchaseStockReturn_Warning.API
    Private _movement_RetailStock As Silos.Movement_RetailStock.API
    Private _movement_SaleStockDispatch As Silos.Movement_SaleStockDispatch.API
    Private _movement_SaleStockReturn As Silos.Movement_SaleStockReturn.API
    Private _movement_StockAdd As Silos.Movement_StockAdd.API
    Private _movement_StockCorrection As Silos.Movement_StockCorrection.API
    Private _movement_StockMove As Silos.Movement_StockMove.API
    Private _movement_StockScrap As Silos.Movement_StockScrap.API
    Private _movement_TotalStockList As Silos.Movement_TotalStockList.API
    Private _movement_WineSearcherReport As Silos.Movement_WineSearcherReport.API
    Private _movementType As Silos.MovementType.API
    ''' <summary>
    ''' _overnight is its own slot and type. It is apart from the four fields whose names end in
    ''' _Overnight: _errorLog_Overnight, _eventLog_Overnight, _loginSession_Overnight and
    ''' _twoFactorDevice_Overnight. Assigning this field leaves those four as they were.
    ''' </summary>
    Private _overnight As Silos.Overnight.API
    Private _paymentMethod As Silos.PaymentMethod.API
    Private _permissions As Silos.Permissions.API
    Private _permissions_Web As Silos.Permissions_Web.API
    Private _permissionType As Silos.PermissionType.API
    Private _pickList_Confirm As Silos.PickList_Confirm.API
    Private _pickList_List As Silos.PickList_List.API
    Private _producer As Silos.Producer.API
    Private _producer_List As Silos.Producer_List.API
    Private _product As Silos.Product.API
    Private _product_Additional As Silos.Product_Additional.API
    Private _product_AgedStockReport As Silos.Product_AgedStockReport.API
    Private _product_ByClientID As Silos.Product_ByClientID.API
    Private _product_BySalesOrder As Silos.Product_BySalesOrder.API
    Private _product_CalcAvgCostPrice As Silos.Product_CalcAvgCostPrice.API
    Private _product_Copy As Silos.Product_Copy.API
    Private _product_FlagList As Silos.Product_FlagList.API
    Private _product_Flags As Silos.Product_Flags.API
    Private _product_LabelList As Silos.Product_LabelList.API
    Private _product_List As Silos.Product_List.API
    Private _product_Search As Silos.Product_Search.API
    Private _product_SimpleList As Silos.Product_SimpleList.API
    Private _product_TastingNotes As Silos.Product_TastingNotes.API
    Private _productCategory As Silos.ProductCategory.API
    Private _productItemCost_List As Silos.ProductItemCost_List.API
    Private _productLocation_Populate As Silos.ProductLocation_Populate.API
    ''' <summary>
    ''' The ProductPrice and SupplierPrice families run in parallel, each with Commit,
    ''' InvalidImport, List, ValidImport, Import and Import_Delete entries. SupplierPrice also has
    ''' SimpleList and Update. Matching suffixes still name distinct types, so under Option Strict
    ''' On a product-price slot cannot hold a supplier-price handler unless a widening conversion
    ''' exists between the two types.
    ''' </summary>
    Private _productPrice As Silos.ProductPrice.API
    Private _productPrice_Commit As Silos.ProductPrice_Commit.API
    Private _productPrice_InvalidImport As Silos.ProductPrice_InvalidImport.API
    Private _productPrice_List As Silos.ProductPrice_List.API
    ''' <summary>
    ''' The lowercase "v" in _productPrice_validImport is harmless, because Visual Basic identifiers
    ''' are case-insensitive and a reference written as _productPrice_ValidImport binds to this
    ''' field. For the same reason, no second field may be added whose name differs from this one
    ''' only in case.
    ''' </summary>
    Private _productPrice_validImport As Silos.ProductPrice_validImport.API
    Private _productPriceImport As Silos.ProductPriceImport.API
    Private _productPriceImport_Delete As Silos.ProductPriceImport_Delete.API
    Private _productSelection As Silos.ProductSelection.API
    Private _productSelectionItem As Silos.ProductSelectionItem.API
    Private _productSubCategory As Silos.ProductSubCategory.API
    Private _productTag As Silos.ProductTag.API
    Private _productTagItem As Silos.ProductTagItem.API
    Private _productType As Silos.ProductType.API
    Private _productType_SimpleList As Silos.ProductType_SimpleList.API
    Private _productVariety As Silos.ProductVariety.API
    ''' <summary>
    ''' _purchaseOrder and the _purchaseOrder_ fields up to _purchaseOrderStatus each hold their own
    ''' type. A rename of any of them has to be repeated in every partial part of AppDBService that
    ''' refers to it, because all parts share these private names.
    ''' </summary>
    Private _purchaseOrder As Silos.PurchaseOrder.API
    Private _purchaseOrder_CalcTotals As Silos.PurchaseOrder_CalcTotals.API
    Private _purchaseOrder_Cancel As Silos.PurchaseOrder_Cancel.API
    Private _purchaseOrder_Confirm As Silos.PurchaseOrder_Confirm.API
    Private _purchaseOrder_DeliveryCheckInList As Silos.PurchaseOrder_DeliveryCheckInList.API
    Private _purchaseOrder_Generate As Silos.PurchaseOrder_Generate.API
    Private _purchaseOrder_GRNIAnalysisList As Silos.PurchaseOrder_GRNIAnalysisList.API
    Private _purchaseOrder_List As Silos.PurchaseOrder_List.API
    Private _purchaseOrder_MarkAsSent As Silos.PurchaseOrder_MarkAsSent.API
    Private _purchaseOrder_OurDutyOnlyPurchase As Silos.PurchaseOrder_OurDutyOnlyPurchase.API
    Private _purchaseOrder_RecipientList As Silos.PurchaseOrder_RecipientList.API
    Private _purchaseOrder_ReOpen As Silos.PurchaseOrder_ReOpen.API
    Private _purchaseOrder_Search As Silos.PurchaseOrder_Search.API
    Private _purchaseOrder_SetAsPending As Silos.PurchaseOrder_SetAsPending.API
    Private _purchaseOrder_StockReturnList As Silos.PurchaseOrder_StockReturnList.API
    Private _purchaseOrder_Unallocated As Silos.PurchaseOrder_Unallocated.API
    Private _purchaseOrderCreditLine As Silos.PurchaseOrderCreditLine.API
    Private _purchaseOrderLine As Silos.PurchaseOrderLine.API
    Private _purchaseOrderLine_AnalysisList As Silos.PurchaseOrderLine_AnalysisList.API
    Private _purchaseOrderLine_CalcTotals As Silos.PurchaseOrderLine_CalcTotals.API
    Private _purchaseOrderLine_DeliveryCheckInList As Silos.PurchaseOrderLine_DeliveryCheckInList.API
    Private _purchaseOrderLine_DeliveryList As Silos.PurchaseOrderLine_DeliveryList.API
    Private _purchaseOrderLine_List As Silos.PurchaseOrderLine_List.API
    Private _purchaseOrderLine_Search As Silos.PurchaseOrderLine_Search.API
    Private _purchaseOrderLine_StockReturnList As Silos.PurchaseOrderLine_StockReturnList.API
    Private _purchaseOrderStatus As Silos.PurchaseOrderStatus.API
    Private _refreshIndexes As Silos.RefreshIndexes.API
    Private _refreshViews As Silos.RefreshViews.API
    Private _region As Silos.Region.API
    Private _region_SimpleList As Silos.Region_SimpleList.API
    Private _remoteServer As Silos.RemoteServer.API
    Private _remoteServer_UpdateScript As Silos.RemoteServer_UpdateScript.API
    Private _remoteServerType As Silos.RemoteServerType.API
    Private _revokeAndGrant As Silos.RevokeAndGrant.API
    Private _salesOrderLine_GiftVoucher As Silos.SalesOrderLine_GiftVoucher.API
    Private _salesOrderLine_GridList As Silos.SalesOrderLine_GridList.API
    Private _salesOrderLine_List As Silos.SalesOrderLine_List.API
    Private _salesOrderLine_LookUpInfo As Silos.SalesOrderLine_LookUpInfo.API
    Private _salesOrderLine_PendingList As Silos.SalesOrderLine_PendingList.API
    Private _salesOrderLine_PickList As Silos.SalesOrderLine_PickList.API
    Private _salesOrderLine_SalesAnalysis As Silos.SalesOrderLine_SalesAnalysis.API
    Private _salesOrderLine_SalesAnalysis_EMailAddress As Silos.SalesOrderLine_SalesAnalysis_EMailAddress.API
    Private _salesOrderLine_Search As Silos.SalesOrderLine_Search.API
    Private _salesOrderLine_ShortQty As Silos.SalesOrderLine_ShortQty.API
    Private _salesOrderLine_TradingComparison As Silos.SalesOrderLine_TradingComparison.API
    Private _salesOrderLine_VCISList As Silos.SalesOrderLine_VCISList.API
    Private _salesOrderLineTotal_Populate As Silos.SalesOrderLineTotal_Populate.API
    Private _salesOrderStatus As Silos.SalesOrderStatus.API
    Private _serverEdition As Silos.ServerEdition.API
    ''' <summary>
    ''' This follows the lower-first-letter rule: the type SQLRoleMember_AddAll gives the field
    ''' _sQLRoleMember_AddAll. The same applies to _sQLUser_Invalid and _sQLUser_Missing below.
    ''' </summary>
    Private _sQLRoleMember_AddAll As Silos.SQLRoleMember_AddAll.API
    Private _sQLRoleMember_DropAll As Silos.SQLRoleMember_DropAll.API
    Private _sQLUser_Invalid As Silos.SQLUser_Invalid.API
    Private _sQLUser_Missing As Silos.SQLUser_Missing.API
    Private _stockLocation As Silos.StockLocation.API
    ''' <summary>
    ''' StockTake and StocktakeItem capitalise Take differently, because each field copies its own
    ''' type's spelling. Visual Basic ignores case in both identifiers and namespace names, so a
    ''' field spelled _stocktake would collide with _stockTake as a duplicate declaration, and
    ''' Silos.Stocktake would name the same namespace as Silos.StockTake.
    ''' </summary>
    Private _stockTake As Silos.StockTake.API
    Private _stockTake_Confirm As Silos.StockTake_Confirm.API
    Private _stockTake_List As Silos.StockTake_List.API
    Private _stocktakeItem As Silos.StocktakeItem.API
    Private _stocktakeItem_InvalidCorrectionList As Silos.StocktakeItem_InvalidCorrectionList.API
    Private _stocktakeItem_List As Silos.StocktakeItem_List.API
    Private _stocktakeItem_Totals As Silos.StocktakeItem_Totals.API
    Private _stocktakeType As Silos.StocktakeType.API
    Private _stockTarget As Silos.StockTarget.API
    Private _stockTarget_List As Silos.StockTarget_List.API
    Private _stockType As Silos.StockType.API
    Private _supplier As Silos.Supplier.API
    Private _supplier_List As Silos.Supplier_List.API
    Private _supplier_Search As Silos.Supplier_Search.API
    Private _supplier_SimpleList As Silos.Supplier_SimpleList.API
    Private _supplierInvoice As Silos.SupplierInvoice.API
    Private _supplierInvoice_Balance As Silos.SupplierInvoice_Balance.API
    Private _supplierInvoice_Unallocated As Silos.SupplierInvoice_Unallocated.API
    Private _supplierInvoiceReconciliation As Silos.SupplierInvoiceReconciliation.API
    Private _supplierPrice As Silos.SupplierPrice.API
    Private _supplierPrice_Commit As Silos.SupplierPrice_Commit.API
    Private _supplierPrice_InvalidImport As Silos.SupplierPrice_InvalidImport.API
    Private _supplierPrice_List As Silos.SupplierPrice_List.API
    Private _supplierPrice_SimpleList As Silos.SupplierPrice_SimpleList.API
    Private _supplierPrice_Update As Silos.SupplierPrice_Update.API
    ''' <summary>
    ''' The capital V here and the lowercase v in _productPrice_validImport each copy their own type
    ''' name. The difference has no effect on binding, and these two fields differ by more than case
    ''' anyway.
    ''' </summary>
    Private _supplierPrice_ValidImport As Silos.SupplierPrice_ValidImport.API
    Private _supplierPriceImport As Silos.SupplierPriceImport.API
    Private _supplierPriceImport_Delete As Silos.SupplierPriceImport_Delete.API
    Private _supplierQuote As Silos.SupplierQuote.API
    Private _supplierType As Silos.SupplierType.API
    Private _sysDate As Silos.SysDate.API
    Private _sysDateTime As Silos.SysDateTime.API
    Private _tillReconciliation As Silos.TillReconciliation.API
    Private _tillReconciliation_Add As Silos.TillReconciliation_Add.API
    Private _tillReconciliation_Confirm As Silos.TillReconciliation_Confirm.API
    Private _tillReconciliation_List As Silos.TillReconciliation_List.API
    Private _title As Silos.Title.API
    Private _trafficLight As Silos.TrafficLight.API
    Private _twoFactorDevice As Silos.TwoFactorDevice.API
    Private _twoFactorDevice_Overnight As Silos.TwoFactorDevice_Overnight.API
    Private _twoFactorType As Silos.TwoFactorType.API
    Private _unauthorisedSession As Silos.UnauthorisedSession.API
    Private _variety As Silos.Variety.API
    ''' <summary>
    ''' Applied to VATRate, the naming rule lowers only the V, giving _vATRate rather than _vatRate.
    ''' Because binding ignores case, either spelling in a reference reaches this same field.
    ''' </summary>
    Private _vATRate As Silos.VATRate.API
    Private _vATType As Silos.VATType.API
    Private _voucherNo As Silos.VoucherNo.API
    Private _voucherNo_List As Silos.VoucherNo_List.API
    Private _voucherNo_Search As Silos.VoucherNo_Search.API
    Private _websiteAction As Silos.WebsiteAction.API
    ''' <summary>
    ''' The Export entries, from here to _wooCommerceExport_TagSent, and the Import entries after
    ''' them use separate types even where the suffix matches, as with _wooCommerceExport_Category
    ''' and _wooCommerceImport_Category. Code must choose the slot by its full name, since a handler
    ''' in one family cannot be placed in the other's slot without a conversion.
    ''' </summary>
    Private _wooCommerceExport_Calc As Silos.WooCommerceExport_Calc.API
    Private _wooCommerceExport_Category As Silos.WooCommerceExport_Category.API
    Private _wooCommerceExport_CategorySent As Silos.WooCommerceExport_CategorySent.API
    Private _wooCommerceExport_Product As Silos.WooCommerceExport_Product.API
    Private _wooCommerceExport_ProductAttribute As Silos.WooCommerceExport_ProductAttribute.API
    Private _wooCommerceExport_ProductBySKU As Silos.WooCommerceExport_ProductBySKU.API
    Private _wooCommerceExport_ProductCategory As Silos.WooCommerceExport_ProductCategory.API
    Private _wooCommerceExport_ProductSent As Silos.WooCommerceExport_ProductSent.API
    Private _wooCommerceExport_ProductTag As Silos.WooCommerceExport_ProductTag.API
    Private _wooCommerceExport_Refresh As Silos.WooCommerceExport_Refresh.API
    Private _wooCommerceExport_Tag As Silos.WooCommerceExport_Tag.API
    Private _wooCommerceExport_TagSent As Silos.WooCommerceExport_TagSent.API
    Private _wooCommerceImport_Category As Silos.WooCommerceImport_Category.API
    Private _wooCommerceImport_ClearCategory As Silos.WooCommerceImport_ClearCategory.API
    Private _wooCommerceImport_ClearProduct As Silos.WooCommerceImport_ClearProduct.API
    Private _wooCommerceImport_ClearTag As Silos.WooCommerceImport_ClearTag.API
    Private _wooCommerceImport_Log As Silos.WooCommerceImport_Log.API
    Private _wooCommerceImport_LogCount As Silos.WooCommerceImport_LogCount.API
    Private _wooCommerceImport_LogList As Silos.WooCommerceImport_LogList.API
    Private _wooCommerceImport_LogRetry As Silos.WooCommerceImport_LogRetry.API
    Private _wooCommerceImport_LogRetryList As Silos.WooCommerceImport_LogRetryList.API
    Private _wooCommerceImport_Product As Silos.WooCommerceImport_Product.API
    Private _wooCommerceImport_Tag As Silos.WooCommerceImport_Tag.API
    ''' <summary>
    ''' _pickList and _pickListItem sit after the alphabetical run instead of beside
    ''' _pickList_Confirm and _pickList_List. Field order has no effect on binding or behaviour, so
    ''' this placement changes nothing, and any new slot may be declared anywhere in the class.
    ''' </summary>
    Private _pickList As Silos.PickList.API
    ''' <summary>
    ''' Being declared last gives this field no special place at construction. No field in this
    ''' region has an initializer, so their order never decides what is set first, and _pickListItem
    ''' keeps its default value until a member assigns it.
    ''' </summary>
    Private _pickListItem As Silos.PickListItem.API
#End Region

End Class
End Namespace
