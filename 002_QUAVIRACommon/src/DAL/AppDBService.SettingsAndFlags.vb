Namespace DAL
Partial Public Class AppDBService


#Region "'Private' Properties"

    ''' <summary>
    ''' Each AppDBService instance gets its own Connection from the initializer. Because the
    ''' property has a setter, a caller can swap it afterwards, and every member of the class will
    ''' then use the replacement.
    ''' </summary>
    Public Property DBConnection As QUAVIRA.Common.DAL.Framework.Connection = New QUAVIRA.Common.DAL.Framework.Connection()
    ''' <summary>
    ''' Read from RENNONOR.AppNamespace once, in New. It stays settable, so a caller can override it
    ''' after construction.
    ''' </summary>
    Public Property APPNAMESPACE As String
    ''' <summary>
    ''' IsAzure, IsLiveDatabase and IsLiveServer start as False on every new instance. They report
    ''' "not cloud" and "not live" until a caller sets them, so set all three before running
    ''' anything that depends on them.
    ''' </summary>
    Public Property IsAzure As Boolean
    ''' <summary>
    ''' OpenConn in the Connection part fills IsLiveDatabase and IsLiveServer from Config's single
    ''' row the first time it opens a database other than master. After that, _isInitialised stops
    ''' them being read again, and opening master leaves them untouched.
    ''' </summary>
    Public Property IsLiveDatabase As Boolean
    ''' <summary>
    ''' Both flags are assigned only after the Config result passes its Success and single-row
    ''' checks. A failed OpenConn therefore leaves both at their earlier values, which is False on a
    ''' new instance.
    ''' </summary>
    Public Property IsLiveServer As Boolean

#End Region

    ''' <summary>
    ''' Field initializers run before this body, so DBConnection, InfoMessage and every
    ''' _IsInstantiated flag already hold their initial values by the time APPNAMESPACE is assigned.
    ''' </summary>
    Public Sub New()
        ' This constructor and New(appDbCredentials) do not chain. The other one takes
        ' APPNAMESPACE from the credentials and also sets DBConnection.AppDbCredentials and a
        ' provisional IsAzure, none of which happens here, so IsAzure stays False until OpenConn
        ' reads the server edition.
        Me.APPNAMESPACE = QUAVIRA.Common.Helpers.RENNONOR.AppNamespace
    End Sub

    ' Definitions
    Private _actionFilter_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Every _IsInstantiated flag, including _actionFilter_IsInstantiated above, is a Private
    ''' instance field. It is visible to all Partial declarations of AppDBService, but not to
    ''' derived classes or callers. Each new instance starts with all of them False, and no flag is
    ''' shared between instances. The explicit "= False" only restates the Boolean default.
    ''' </summary>
    Private _actionPriority_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The flags are ordered by the part before _IsInstantiated, compared case-insensitively, with
    ''' a stem that is a prefix of another coming first. That is why _address_IsInstantiated comes
    ''' before _address_Copy_IsInstantiated.
    ''' </summary>
    Private _address_IsInstantiated As Boolean = False
    Private _address_Copy_IsInstantiated As Boolean = False
    Private _address_DeleteOrphans_IsInstantiated As Boolean = False
    Private _address_List_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _address_SaleOrderDelivery_IsInstantiated and _address_SalesOrderDelivery_IsInstantiated are
    ''' two separate fields that differ by one letter. Check which one a change targets, because
    ''' setting the wrong one compiles cleanly.
    ''' </summary>
    Private _address_SaleOrderDelivery_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The same one-letter difference separates _address_SaleOrderInvoice_IsInstantiated from
    ''' _address_SalesOrderInvoice_IsInstantiated further down.
    ''' </summary>
    Private _address_SaleOrderInvoice_IsInstantiated As Boolean = False
    Private _address_SalesOrderDelivery_IsInstantiated As Boolean = False
    Private _address_SalesOrderDeliveryList_IsInstantiated As Boolean = False
    Private _address_SalesOrderInvoice_IsInstantiated As Boolean = False
    Private _address_SalesOrderInvoiceList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' In this ordering an underscore sorts before a letter. Every _bondedPickList_ entry therefore
    ''' comes before _bondedPickListItem_IsInstantiated, and _client_WooCommerce_ comes before
    ''' _clientInvoiceSummary_.
    ''' </summary>
    Private _bondedPickList_IsInstantiated As Boolean = False
    Private _bondedPickList_ClientBondedRedemption_IsInstantiated As Boolean = False
    Private _bondedPickList_ClientBondedTransfer_IsInstantiated As Boolean = False
    Private _bondedPickList_ClientDutyOnlySale_IsInstantiated As Boolean = False
    Private _bondedPickList_ClientDutyPaidRedemption_IsInstantiated As Boolean = False
    Private _bondedPickList_List_IsInstantiated As Boolean = False
    Private _bondedPickList_OurBondedTransfer_IsInstantiated As Boolean = False
    Private _bondedPickList_OurBottling_IsInstantiated As Boolean = False
    Private _bondedPickList_OurDutyOnlyPurchase_IsInstantiated As Boolean = False
    Private _bondedPickList_OurDutyPaidRedemption_IsInstantiated As Boolean = False
    Private _bondedPickListItem_IsInstantiated As Boolean = False
    Private _bondedPickListItem_List_IsInstantiated As Boolean = False
    Private _bondedPickListType_IsInstantiated As Boolean = False
    Private _bondedStock_Multi_IsInstantiated As Boolean = False
    Private _bondedStockPurchaseDetails_IsInstantiated As Boolean = False
    Private _bondedStockPurchaseDutyDetails_IsInstantiated As Boolean = False
    Private _bondedStockPurchaseSummary_IsInstantiated As Boolean = False
    Private _bondedStockPurchaseSummary_Search_IsInstantiated As Boolean = False
    Private _bondedStockSaleDetails_IsInstantiated As Boolean = False
    Private _bondedStockSaleDutyDetails_IsInstantiated As Boolean = False
    Private _bondedStockSaleSummary_IsInstantiated As Boolean = False
    Private _bondedStockSaleSummary_List_IsInstantiated As Boolean = False
    Private _bondedStockSaleSummary_Populate_IsInstantiated As Boolean = False
    Private _bondedStockSaleSummary_Search_IsInstantiated As Boolean = False
    Private _bondedStockSummary_IsInstantiated As Boolean = False
    Private _brokingBondedStock_IsInstantiated As Boolean = False
    Private _brokingBondedStock_CalcStockQty_IsInstantiated As Boolean = False
    Private _brokingClientPrice_IsInstantiated As Boolean = False
    Private _brokingStock_CombinedList_IsInstantiated As Boolean = False
    Private _childRegion_Refresh_IsInstantiated As Boolean = False
    Private _client_IsInstantiated As Boolean = False
    Private _client_Add_IsInstantiated As Boolean = False
    Private _client_CalcBalance_IsInstantiated As Boolean = False
    Private _client_DirectDebitList_IsInstantiated As Boolean = False
    Private _client_List_IsInstantiated As Boolean = False
    Private _client_Search_IsInstantiated As Boolean = False
    Private _client_SimpleList_IsInstantiated As Boolean = False
    Private _client_WooCommerce_IsInstantiated As Boolean = False
    Private _clientInvoiceSummary_IsInstantiated As Boolean = False
    Private _clientInvoiceSummary_MarkAsSent_IsInstantiated As Boolean = False
    Private _clientPrice_IsInstantiated As Boolean = False
    Private _clientPrice_DaysSinceLastSale_IsInstantiated As Boolean = False
    Private _clientPrice_Insert_IsInstantiated As Boolean = False
    Private _clientPrice_List_IsInstantiated As Boolean = False
    Private _clientPriceGroup_IsInstantiated As Boolean = False
    Private _clientPriceGroupPrice_IsInstantiated As Boolean = False
    Private _clientReceipt_IsInstantiated As Boolean = False
    Private _clientReceipt_Balance_IsInstantiated As Boolean = False
    Private _clientReceipt_BalanceList_IsInstantiated As Boolean = False
    Private _clientReceipt_Unallocated_IsInstantiated As Boolean = False
    Private _clientReceiptReconciliation_IsInstantiated As Boolean = False
    Private _clientStatement_IsInstantiated As Boolean = False
    Private _clientStatement_EmailList_IsInstantiated As Boolean = False
    Private _clientStatement_Generate_IsInstantiated As Boolean = False
    Private _clientStatement_List_IsInstantiated As Boolean = False
    Private _clientStatement_MarkAsSent_IsInstantiated As Boolean = False
    Private _clientStatement_Notes_IsInstantiated As Boolean = False
    Private _clientStatementReceipt_IsInstantiated As Boolean = False
    Private _clientStatementSalesOrder_IsInstantiated As Boolean = False
    Private _clientType_IsInstantiated As Boolean = False
    Private _colour_IsInstantiated As Boolean = False
    Private _commType_IsInstantiated As Boolean = False
    Private _commType_ByClientInvoiceSummary_IsInstantiated As Boolean = False
    Private _commType_ByPurchaseOrder_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Each stem starts with its first letter in lower case and keeps every other letter as is, as
    ''' in _config_ here and _dBProcData_ below. A new flag should follow the same pattern.
    ''' </summary>
    Private _config_IsInstantiated As Boolean = False
    Private _config_AzureLevelElevatedDateTime_IsInstantiated As Boolean = False
    Private _config_ClearSecurityRefresh_IsInstantiated As Boolean = False
    Private _config_Deployment_IsInstantiated As Boolean = False
    Private _config_IsSecurityRefresh_IsInstantiated As Boolean = False
    Private _config_IsWebsiteActionNotification_IsInstantiated As Boolean = False
    Private _config_MaskData_IsInstantiated As Boolean = False
    Private _config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean = False
    Private _config_SetIsDeploymentInProgress_IsInstantiated As Boolean = False
    Private _config_SMSAlertRecipientList_IsInstantiated As Boolean = False
    Private _config_UpdateScript_IsInstantiated As Boolean = False
    Private _config_WebStatus_IsInstantiated As Boolean = False
    Private _contact_IsInstantiated As Boolean = False
    Private _contact_ClientDefault_IsInstantiated As Boolean = False
    Private _contact_SimpleList_IsInstantiated As Boolean = False
    Private _contact_WooCommerce_IsInstantiated As Boolean = False
    Private _contactLog_IsInstantiated As Boolean = False
    Private _contactLog_ActionCount_IsInstantiated As Boolean = False
    Private _contactLog_ActionList_IsInstantiated As Boolean = False
    Private _contactLog_Client_IsInstantiated As Boolean = False
    Private _contactLog_List_IsInstantiated As Boolean = False
    Private _contactLog_Supplier_IsInstantiated As Boolean = False
    Private _contactLogStatus_IsInstantiated As Boolean = False
    Private _creditFromType_IsInstantiated As Boolean = False
    Private _creditType_PurchaseOrderAction_IsInstantiated As Boolean = False
    Private _creditType_SalesOrderAction_IsInstantiated As Boolean = False
    Private _currency_IsInstantiated As Boolean = False
    Private _currentVersion_IsInstantiated As Boolean = False
    Private _databaseBackup_IsInstantiated As Boolean = False
    Private _dayOfWeek_IsInstantiated As Boolean = False
    Private _dBMenuSection_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The stem keeps the capital B, so a search for _dbProcData still finds this field, because
    ''' Visual Basic ignores case.
    ''' </summary>
    Private _dBProcData_IsInstantiated As Boolean = False
    Private _dBSchedule_IsInstantiated As Boolean = False
    Private _dBSchedule_Cancel_IsInstantiated As Boolean = False
    Private _dBSchedule_Immediate_IsInstantiated As Boolean = False
    Private _dBScheduleJob_IsInstantiated As Boolean = False
    Private _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean = False
    Private _dBScheduleJob_IsBlackOutTime_IsInstantiated As Boolean = False
    Private _dBScheduleJob_Reset_IsInstantiated As Boolean = False
    Private _dBScheduleJob_TaskList_IsInstantiated As Boolean = False
    Private _dBScheduleJobTable_IsInstantiated As Boolean = False
    Private _dBScheduler_IsInstantiated As Boolean = False
    Private _dBScheduler_List_IsInstantiated As Boolean = False
    Private _dBSecurityGroup_IsInstantiated As Boolean = False
    Private _dBUser_IsInstantiated As Boolean = False
    Private _dBUser_ByUserName_IsInstantiated As Boolean = False
    Private _dBUser_CheckPassword_IsInstantiated As Boolean = False
    Private _dBUser_ClearPasswordReset_IsInstantiated As Boolean = False
    Private _dBUser_DeleteIsNotVerified_IsInstantiated As Boolean = False
    Private _dBUser_ForcedLogOut_IsInstantiated As Boolean = False
    Private _dBUser_ForcedLogOutDateTime_IsInstantiated As Boolean = False
    Private _dBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean = False
    Private _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean = False
    Private _dBUser_IsVerifyEmailPending_IsInstantiated As Boolean = False
    Private _dBUser_List_IsInstantiated As Boolean = False
    Private _dBUser_Options_IsInstantiated As Boolean = False
    Private _dBUser_PasswordResetEmailSent_IsInstantiated As Boolean = False
    Private _dBUser_PasswordResetRequest_IsInstantiated As Boolean = False
    Private _dBUser_PasswordResetRequestAll_IsInstantiated As Boolean = False
    Private _dBUser_SimpleList_IsInstantiated As Boolean = False
    Private _dBUser_SqlLoginAgentPassword_IsInstantiated As Boolean = False
    Private _dBUser_SQLServerList_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAccessCode_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAccessCodeRequest_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated As Boolean = False
    Private _dBUser_Unauthorised_IsInstantiated As Boolean = False
    Private _dBUser_UpdateCurrentLocation_IsInstantiated As Boolean = False
    Private _dBUser_ValidateCode_IsInstantiated As Boolean = False
    Private _dBUser_Verified_IsInstantiated As Boolean = False
    Private _dBUser_VerifyEmailSent_IsInstantiated As Boolean = False
    Private _dBUser_VerifyRequest_IsInstantiated As Boolean = False
    Private _dBUserPassword_IsInstantiated As Boolean = False
    Private _dBUserPassword_IsCurrent_IsInstantiated As Boolean = False
    Private _dBUserPermission_IsInstantiated As Boolean = False
    Private _dBUserProduct_Add_IsInstantiated As Boolean = False
    Private _dBUserProduct_Clear_IsInstantiated As Boolean = False
    Private _dBUserRole_IsInstantiated As Boolean = False
    Private _dBUserRole_InvalidSQLRole_IsInstantiated As Boolean = False
    Private _dBUserRole_MissingSQLRole_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_List_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_Refresh_IsInstantiated As Boolean = False
    Private _dBWebCacheExpiry_IsInstantiated As Boolean = False
    Private _deliveryBandCost_IsInstantiated As Boolean = False
    Private _deliveryCostType_IsInstantiated As Boolean = False
    Private _deliveryItemCost_IsInstantiated As Boolean = False
    Private _deliveryMethod_IsInstantiated As Boolean = False
    Private _deliveryMethod_List_IsInstantiated As Boolean = False
    Private _deliveryOrderLine_IsInstantiated As Boolean = False
    Private _deliveryOrderLine_List_IsInstantiated As Boolean = False
    Private _deliveryServiceLevel_IsInstantiated As Boolean = False
    Private _deliveryStatus_IsInstantiated As Boolean = False
    Private _directDebitScheduleType_IsInstantiated As Boolean = False
    Private _dropAllFunctions_IsInstantiated As Boolean = False
    Private _errorLog_IsInstantiated As Boolean = False
    Private _errorLog_Overnight_IsInstantiated As Boolean = False
    Private _errorLog_Retry_IsInstantiated As Boolean = False
    Private _errorLog_SQLTimeoutAlertText_IsInstantiated As Boolean = False
    Private _errorLog_SQLTimeoutList_IsInstantiated As Boolean = False
    Private _errorType_IsInstantiated As Boolean = False
    Private _eventLog_IsInstantiated As Boolean = False
    Private _eventLog_AutoComplete_IsInstantiated As Boolean = False
    Private _eventLog_Complete_IsInstantiated As Boolean = False
    Private _eventLog_DeploymentList_IsInstantiated As Boolean = False
    Private _eventLog_List_IsInstantiated As Boolean = False
    Private _eventLog_Notes_IsInstantiated As Boolean = False
    Private _eventLog_Overnight_IsInstantiated As Boolean = False
    Private _eventLog_Sage_IsInstantiated As Boolean = False
    Private _eventLog_WooCommerce_IsInstantiated As Boolean = False
    Private _eventLog_WooCommerceFullSync_IsInstantiated As Boolean = False
    Private _eventStatus_IsInstantiated As Boolean = False
    Private _exciseCode_IsInstantiated As Boolean = False
    Private _hourOfDay_IsInstantiated As Boolean = False
    Private _localDateTime_IsInstantiated As Boolean = False
    Private _location_IsInstantiated As Boolean = False
    Private _location_ByBondedPickListType_IsInstantiated As Boolean = False
    Private _location_ByStockType_IsInstantiated As Boolean = False
    Private _location_CompositeList_IsInstantiated As Boolean = False
    Private _location_List_IsInstantiated As Boolean = False
    Private _location_SimpleList_IsInstantiated As Boolean = False
    Private _locationType_IsInstantiated As Boolean = False
    Private _login_IsInstantiated As Boolean = False
    Private _loginSession_IsInstantiated As Boolean = False
    Private _loginSession_Overnight_IsInstantiated As Boolean = False
    Private _movement_IsInstantiated As Boolean = False
    Private _movement_BrokingStock_IsInstantiated As Boolean = False
    Private _movement_CalcIsCurrent_IsInstantiated As Boolean = False
    Private _movement_CurrentStock_IsInstantiated As Boolean = False
    Private _movement_CurrentStock_Editor_IsInstantiated As Boolean = False
    Private _movement_DiscontinuationStock_IsInstantiated As Boolean = False
    Private _movement_LocationStock_DutyPaidList_IsInstantiated As Boolean = False
    Private _movement_LocationStockList_IsInstantiated As Boolean = False
    Private _movement_PopulateCurrentStock_IsInstantiated As Boolean = False
    Private _movement_PopulateSalesOrderStock_IsInstantiated As Boolean = False
    Private _movement_PurchaseStockDelivery_IsInstantiated As Boolean = False
    Private _movement_PurchaseStockReturn_IsInstantiated As Boolean = False
    Private _movement_PurchaseStockReturn_Warning_IsInstantiated As Boolean = False
    Private _movement_RetailStock_IsInstantiated As Boolean = False
    Private _movement_SaleStockDispatch_IsInstantiated As Boolean = False
    Private _movement_SaleStockReturn_IsInstantiated As Boolean = False
    Private _movement_StockAdd_IsInstantiated As Boolean = False
    Private _movement_StockCorrection_IsInstantiated As Boolean = False
    Private _movement_StockMove_IsInstantiated As Boolean = False
    Private _movement_StockScrap_IsInstantiated As Boolean = False
    Private _movement_TotalStockList_IsInstantiated As Boolean = False
    Private _movement_WineSearcherReport_IsInstantiated As Boolean = False
    Private _movementType_IsInstantiated As Boolean = False
    Private _overnight_IsInstantiated As Boolean = False
    Private _paymentMethod_IsInstantiated As Boolean = False
    Private _permissions_IsInstantiated As Boolean = False
    Private _permissions_Web_IsInstantiated As Boolean = False
    Private _permissionType_IsInstantiated As Boolean = False
    Private _pickList_Confirm_IsInstantiated As Boolean = False
    Private _pickList_List_IsInstantiated As Boolean = False
    Private _producer_IsInstantiated As Boolean = False
    Private _producer_List_IsInstantiated As Boolean = False
    Private _product_IsInstantiated As Boolean = False
    Private _product_Additional_IsInstantiated As Boolean = False
    Private _product_AgedStockReport_IsInstantiated As Boolean = False
    Private _product_ByClientID_IsInstantiated As Boolean = False
    Private _product_BySalesOrder_IsInstantiated As Boolean = False
    Private _product_CalcAvgCostPrice_IsInstantiated As Boolean = False
    Private _product_Copy_IsInstantiated As Boolean = False
    Private _product_FlagList_IsInstantiated As Boolean = False
    Private _product_Flags_IsInstantiated As Boolean = False
    Private _product_LabelList_IsInstantiated As Boolean = False
    Private _product_List_IsInstantiated As Boolean = False
    Private _product_Search_IsInstantiated As Boolean = False
    Private _product_SimpleList_IsInstantiated As Boolean = False
    Private _product_TastingNotes_IsInstantiated As Boolean = False
    Private _productCategory_IsInstantiated As Boolean = False
    Private _productItemCost_List_IsInstantiated As Boolean = False
    Private _productLocation_Populate_IsInstantiated As Boolean = False
    Private _productPrice_IsInstantiated As Boolean = False
    Private _productPrice_Commit_IsInstantiated As Boolean = False
    Private _productPrice_InvalidImport_IsInstantiated As Boolean = False
    Private _productPrice_List_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Visual Basic identifiers are case-insensitive, so the lowercase v does not make this a
    ''' separate name. Declaring a _productPrice_ValidImport_IsInstantiated anywhere in the class
    ''' would be a duplicate-declaration error.
    ''' </summary>
    Private _productPrice_validImport_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _productPriceImport_ sorts after every _productPrice_ entry because the underscore after
    ''' productPrice comes before the letter I.
    ''' </summary>
    Private _productPriceImport_IsInstantiated As Boolean = False
    Private _productPriceImport_Delete_IsInstantiated As Boolean = False
    Private _productSelection_IsInstantiated As Boolean = False
    Private _productSelectionItem_IsInstantiated As Boolean = False
    Private _productSubCategory_IsInstantiated As Boolean = False
    Private _productTag_IsInstantiated As Boolean = False
    Private _productTagItem_IsInstantiated As Boolean = False
    Private _productType_IsInstantiated As Boolean = False
    Private _productType_SimpleList_IsInstantiated As Boolean = False
    Private _productVariety_IsInstantiated As Boolean = False
    Private _purchaseOrder_IsInstantiated As Boolean = False
    Private _purchaseOrder_CalcTotals_IsInstantiated As Boolean = False
    Private _purchaseOrder_Cancel_IsInstantiated As Boolean = False
    Private _purchaseOrder_Confirm_IsInstantiated As Boolean = False
    Private _purchaseOrder_DeliveryCheckInList_IsInstantiated As Boolean = False
    Private _purchaseOrder_Generate_IsInstantiated As Boolean = False
    Private _purchaseOrder_GRNIAnalysisList_IsInstantiated As Boolean = False
    Private _purchaseOrder_List_IsInstantiated As Boolean = False
    Private _purchaseOrder_MarkAsSent_IsInstantiated As Boolean = False
    Private _purchaseOrder_OurDutyOnlyPurchase_IsInstantiated As Boolean = False
    Private _purchaseOrder_RecipientList_IsInstantiated As Boolean = False
    Private _purchaseOrder_ReOpen_IsInstantiated As Boolean = False
    Private _purchaseOrder_Search_IsInstantiated As Boolean = False
    Private _purchaseOrder_SetAsPending_IsInstantiated As Boolean = False
    Private _purchaseOrder_StockReturnList_IsInstantiated As Boolean = False
    Private _purchaseOrder_Unallocated_IsInstantiated As Boolean = False
    Private _purchaseOrderCreditLine_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_AnalysisList_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_CalcTotals_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_DeliveryCheckInList_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_DeliveryList_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_List_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_Search_IsInstantiated As Boolean = False
    Private _purchaseOrderLine_StockReturnList_IsInstantiated As Boolean = False
    Private _purchaseOrderStatus_IsInstantiated As Boolean = False
    Private _refreshIndexes_IsInstantiated As Boolean = False
    Private _refreshViews_IsInstantiated As Boolean = False
    Private _region_IsInstantiated As Boolean = False
    Private _region_SimpleList_IsInstantiated As Boolean = False
    Private _remoteServer_IsInstantiated As Boolean = False
    Private _remoteServer_UpdateScript_IsInstantiated As Boolean = False
    Private _remoteServerType_IsInstantiated As Boolean = False
    Private _revokeAndGrant_IsInstantiated As Boolean = False
    Private _sage_ExportClientReceipt_IsInstantiated As Boolean = False
    Private _sage_ExportCustomer_IsInstantiated As Boolean = False
    Private _sage_ExportErrorClientReceipt_IsInstantiated As Boolean = False
    Private _sage_ExportErrorCustomer_IsInstantiated As Boolean = False
    Private _sage_ExportErrorJournal_IsInstantiated As Boolean = False
    Private _sage_ExportErrorSalesInvoice_IsInstantiated As Boolean = False
    Private _sage_ExportErrorSupplier_IsInstantiated As Boolean = False
    Private _sage_ExportErrorSupplierInvoice_IsInstantiated As Boolean = False
    Private _sage_ExportJournal_IsInstantiated As Boolean = False
    Private _sage_ExportSalesInvoice_IsInstantiated As Boolean = False
    Private _sage_ExportSupplier_IsInstantiated As Boolean = False
    Private _sage_ExportSupplierInvoice_IsInstantiated As Boolean = False
    Private _sage_ImportClearTables_IsInstantiated As Boolean = False
    Private _sage_ImportCustomer_IsInstantiated As Boolean = False
    Private _sage_ImportSupplier_IsInstantiated As Boolean = False
    Private _sage_ImportTransaction_IsInstantiated As Boolean = False
    Private _sage_PopulateExportClientReceipt_IsInstantiated As Boolean = False
    Private _sage_PopulateExportCustomer_IsInstantiated As Boolean = False
    Private _sage_PopulateExportJournal_IsInstantiated As Boolean = False
    Private _sage_PopulateExportSalesInvoice_IsInstantiated As Boolean = False
    Private _sage_PopulateExportSupplier_IsInstantiated As Boolean = False
    Private _sage_PopulateExportSupplierInvoice_IsInstantiated As Boolean = False
    Private _sage_PopulateImportCustomer_IsInstantiated As Boolean = False
    Private _sage_PopulateImportJournal_IsInstantiated As Boolean = False
    Private _sage_PopulateImportSupplier_IsInstantiated As Boolean = False
    Private _sage_PopulateImportSupplierInvoice_IsInstantiated As Boolean = False
    Private _sage_RecordCount_IsInstantiated As Boolean = False
    Private _salesOrder_IsInstantiated As Boolean = False
    Private _salesOrder_AddFromClientPrice_IsInstantiated As Boolean = False
    Private _salesOrder_AddToClientInvoiceSummary_IsInstantiated As Boolean = False
    Private _salesOrder_CalcTotals_IsInstantiated As Boolean = False
    Private _salesOrder_Cancel_IsInstantiated As Boolean = False
    Private _salesOrder_CancelConfirmedSalesOrder_IsInstantiated As Boolean = False
    Private _salesOrder_ClientInvoiceSummaryList_IsInstantiated As Boolean = False
    Private _salesOrder_ClientInvoiceSummaryReport_IsInstantiated As Boolean = False
    Private _salesOrder_Confirm_IsInstantiated As Boolean = False
    Private _salesOrder_Delivery_IsInstantiated As Boolean = False
    Private _salesOrder_DeliveryAddress_IsInstantiated As Boolean = False
    Private _salesOrder_DispatchList_IsInstantiated As Boolean = False
    Private _salesOrder_Editor_IsInstantiated As Boolean = False
    Private _salesOrder_InvoiceAddress_IsInstantiated As Boolean = False
    Private _salesOrder_InvoiceReport_IsInstantiated As Boolean = False
    Private _salesOrder_List_IsInstantiated As Boolean = False
    Private _salesOrder_ReOpen_IsInstantiated As Boolean = False
    Private _salesOrder_Report_IsInstantiated As Boolean = False
    Private _salesOrder_TastingNotes_IsInstantiated As Boolean = False
    Private _salesOrder_Unallocated_IsInstantiated As Boolean = False
    Private _salesOrderCreditLine_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The odd casing in GridLIst does not matter to Visual Basic. References written as
    ''' _salesOrderCreditLine_GridList_IsInstantiated resolve to this field.
    ''' </summary>
    Private _salesOrderCreditLine_GridLIst_IsInstantiated As Boolean = False
    Private _salesOrderLine_IsInstantiated As Boolean = False
    Private _salesOrderLine_Bonded_IsInstantiated As Boolean = False
    Private _salesOrderLine_Broking_IsInstantiated As Boolean = False
    Private _salesOrderLine_CalcTotals_IsInstantiated As Boolean = False
    Private _salesOrderLine_DispatchList_IsInstantiated As Boolean = False
    Private _salesOrderLine_DutyPaid_IsInstantiated As Boolean = False
    Private _salesOrderLine_GiftVoucher_IsInstantiated As Boolean = False
    ''' <summary>
    ''' This is a different field from _salesOrderCreditLine_GridLIst_IsInstantiated. Setting one
    ''' leaves the other unchanged.
    ''' </summary>
    Private _salesOrderLine_GridList_IsInstantiated As Boolean = False
    Private _salesOrderLine_List_IsInstantiated As Boolean = False
    Private _salesOrderLine_LookUpInfo_IsInstantiated As Boolean = False
    Private _salesOrderLine_PendingList_IsInstantiated As Boolean = False
    Private _salesOrderLine_PickList_IsInstantiated As Boolean = False
    Private _salesOrderLine_SalesAnalysis_IsInstantiated As Boolean = False
    Private _salesOrderLine_SalesAnalysis_EMailAddress_IsInstantiated As Boolean = False
    Private _salesOrderLine_Search_IsInstantiated As Boolean = False
    Private _salesOrderLine_ShortQty_IsInstantiated As Boolean = False
    Private _salesOrderLine_TradingComparison_IsInstantiated As Boolean = False
    Private _salesOrderLine_VCISList_IsInstantiated As Boolean = False
    Private _salesOrderLineTotal_Populate_IsInstantiated As Boolean = False
    Private _salesOrderStatus_IsInstantiated As Boolean = False
    Private _serverEdition_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The order ignores case. Compared ordinally, the capital Q in sQL would put this ahead of
    ''' _serverEdition_, but here it follows it.
    ''' </summary>
    Private _sQLRoleMember_AddAll_IsInstantiated As Boolean = False
    Private _sQLRoleMember_DropAll_IsInstantiated As Boolean = False
    Private _sQLUser_Invalid_IsInstantiated As Boolean = False
    Private _sQLUser_Missing_IsInstantiated As Boolean = False
    Private _stockLocation_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _stockTake_ and _stocktakeItem_ differ only in case, which Visual Basic ignores. They are
    ''' still distinct fields because the rest of each name differs.
    ''' </summary>
    Private _stockTake_IsInstantiated As Boolean = False
    Private _stockTake_Confirm_IsInstantiated As Boolean = False
    Private _stockTake_List_IsInstantiated As Boolean = False
    Private _stocktakeItem_IsInstantiated As Boolean = False
    Private _stocktakeItem_InvalidCorrectionList_IsInstantiated As Boolean = False
    Private _stocktakeItem_List_IsInstantiated As Boolean = False
    Private _stocktakeItem_Totals_IsInstantiated As Boolean = False
    Private _stocktakeType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Compared case-insensitively, stockTarget follows stocktakeType because r comes after k at
    ''' the eighth letter.
    ''' </summary>
    Private _stockTarget_IsInstantiated As Boolean = False
    Private _stockTarget_List_IsInstantiated As Boolean = False
    Private _stockType_IsInstantiated As Boolean = False
    Private _supplier_IsInstantiated As Boolean = False
    Private _supplier_List_IsInstantiated As Boolean = False
    Private _supplier_Search_IsInstantiated As Boolean = False
    Private _supplier_SimpleList_IsInstantiated As Boolean = False
    Private _supplierInvoice_IsInstantiated As Boolean = False
    Private _supplierInvoice_Balance_IsInstantiated As Boolean = False
    Private _supplierInvoice_Unallocated_IsInstantiated As Boolean = False
    Private _supplierInvoiceReconciliation_IsInstantiated As Boolean = False
    Private _supplierPrice_IsInstantiated As Boolean = False
    Private _supplierPrice_Commit_IsInstantiated As Boolean = False
    Private _supplierPrice_InvalidImport_IsInstantiated As Boolean = False
    Private _supplierPrice_List_IsInstantiated As Boolean = False
    Private _supplierPrice_SimpleList_IsInstantiated As Boolean = False
    Private _supplierPrice_Update_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Unlike _productPrice_validImport_, this flag uses a capital V. Both are legal and distinct
    ''' because their stems differ.
    ''' </summary>
    Private _supplierPrice_ValidImport_IsInstantiated As Boolean = False
    Private _supplierPriceImport_IsInstantiated As Boolean = False
    Private _supplierPriceImport_Delete_IsInstantiated As Boolean = False
    Private _supplierQuote_IsInstantiated As Boolean = False
    Private _supplierType_IsInstantiated As Boolean = False
    Private _sysDate_IsInstantiated As Boolean = False
    Private _sysDateTime_IsInstantiated As Boolean = False
    Private _tillReconciliation_IsInstantiated As Boolean = False
    Private _tillReconciliation_Add_IsInstantiated As Boolean = False
    Private _tillReconciliation_Confirm_IsInstantiated As Boolean = False
    Private _tillReconciliation_List_IsInstantiated As Boolean = False
    Private _title_IsInstantiated As Boolean = False
    Private _trafficLight_IsInstantiated As Boolean = False
    Private _twoFactorDevice_IsInstantiated As Boolean = False
    Private _twoFactorDevice_Overnight_IsInstantiated As Boolean = False
    Private _twoFactorType_IsInstantiated As Boolean = False
    Private _unauthorisedSession_IsInstantiated As Boolean = False
    Private _variety_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The lower-first-letter pattern gives _vATRate_ and _vATType_. In code, these names can be
    ''' written in any case.
    ''' </summary>
    Private _vATRate_IsInstantiated As Boolean = False
    Private _vATType_IsInstantiated As Boolean = False
    Private _voucherNo_IsInstantiated As Boolean = False
    Private _voucherNo_List_IsInstantiated As Boolean = False
    Private _voucherNo_Search_IsInstantiated As Boolean = False
    Private _websiteAction_IsInstantiated As Boolean = False
    Private _wooCommerceExport_Calc_IsInstantiated As Boolean = False
    Private _wooCommerceExport_Category_IsInstantiated As Boolean = False
    Private _wooCommerceExport_CategorySent_IsInstantiated As Boolean = False
    Private _wooCommerceExport_Product_IsInstantiated As Boolean = False
    Private _wooCommerceExport_ProductAttribute_IsInstantiated As Boolean = False
    Private _wooCommerceExport_ProductBySKU_IsInstantiated As Boolean = False
    Private _wooCommerceExport_ProductCategory_IsInstantiated As Boolean = False
    Private _wooCommerceExport_ProductSent_IsInstantiated As Boolean = False
    Private _wooCommerceExport_ProductTag_IsInstantiated As Boolean = False
    Private _wooCommerceExport_Refresh_IsInstantiated As Boolean = False
    Private _wooCommerceExport_Tag_IsInstantiated As Boolean = False
    Private _wooCommerceExport_TagSent_IsInstantiated As Boolean = False
    Private _wooCommerceImport_Category_IsInstantiated As Boolean = False
    Private _wooCommerceImport_ClearCategory_IsInstantiated As Boolean = False
    Private _wooCommerceImport_ClearProduct_IsInstantiated As Boolean = False
    Private _wooCommerceImport_ClearTag_IsInstantiated As Boolean = False
    Private _wooCommerceImport_Log_IsInstantiated As Boolean = False
    Private _wooCommerceImport_LogCount_IsInstantiated As Boolean = False
    Private _wooCommerceImport_LogList_IsInstantiated As Boolean = False
    Private _wooCommerceImport_LogRetry_IsInstantiated As Boolean = False
    Private _wooCommerceImport_LogRetryList_IsInstantiated As Boolean = False
    Private _wooCommerceImport_Product_IsInstantiated As Boolean = False
    Private _wooCommerceImport_Tag_IsInstantiated As Boolean = False
    ''' <summary>
    ''' These two flags sit outside the alphabetical order used by every declaration above. Before
    ''' adding a flag, search the whole list, and any other Partial part of AppDBService. Under
    ''' case-insensitive matching, a second field with the same name stops the class from compiling.
    ''' </summary>
    Private _pickList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Under the ordering rule, _pickList_IsInstantiated belongs just before
    ''' _pickList_Confirm_IsInstantiated, and _pickListItem_IsInstantiated just after
    ''' _pickList_List_IsInstantiated. Moving them there changes nothing at run time.
    ''' </summary>
    Private _pickListItem_IsInstantiated As Boolean = False

End Class
End Namespace
