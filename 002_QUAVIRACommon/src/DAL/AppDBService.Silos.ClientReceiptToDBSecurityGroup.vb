' Gives callers of AppDBService a single entry point to many silo API objects, building each one
' on its first read and returning that same cached object on every later read. Every getter runs
' the same steps in the same order: it tests its backing field for Nothing, constructs the silo's
' API from DBConnection.AppDbCredentials only in that case, sets the matching _IsInstantiated flag
' to True, and returns the field. The companion _IsInstantiated properties only read those flags,
' so code can learn which silos have been requested without causing any of them to be built.
' Credentials are read by these getters at the moment a given silo is first requested.
Imports QUAVIRA.Common.DAL.Silos

Namespace DAL
Partial Public Class AppDBService

#Region " Controls "

#Region " ClientReceipt "

    ''' <summary>
    ''' Type names are written in full, as QUAVIRA.Common.DAL.Silos.ClientReceipt.API. Inside this
    ''' class the bare name ClientReceipt binds to this property, so ClientReceipt.API would be read
    ''' as member access on the property's value rather than as the nested type. The same holds for
    ''' every accessor below, since each one is named exactly like its silo.
    ''' </summary>
    Public ReadOnly Property ClientReceipt() As QUAVIRA.Common.DAL.Silos.ClientReceipt.API
        Get
            ' On the first read the field is Nothing, so the API object gets built. Every later
            ' read skips this block and reuses the stored object, so all callers going through
            ' this AppDBService share one ClientReceipt API instance.
            If _clientReceipt Is Nothing Then
                ' Construction is the only step here that can fail. If the constructor throws, the
                ' field stays Nothing and the flag below is never set, so the next read tries
                ' construction again from scratch.
                _clientReceipt = New QUAVIRA.Common.DAL.Silos.ClientReceipt.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set on every read, not only on the read that constructs, so it means
            ' "this accessor has completed at least one read." No accessor here sets it back to
            ' False. For example, reading twice builds and flags on the first read, and on the
            ' second read it only sets True again.
            _clientReceipt_IsInstantiated = True
            ' Returns the cached field itself, so two reads give the same reference, and an object
            ' a caller obtained earlier is still the live instance.
            Return _clientReceipt
        End Get
    End Property

    ''' <summary>
    ''' Uses the same lazy pattern as ClientReceipt, but with its own field and flag. Reading
    ''' ClientReceipt does not build or mark this silo, and reading this one does not build or mark
    ''' ClientReceipt.
    ''' </summary>
    Public ReadOnly Property ClientReceipt_Balance() As QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.API
        Get
            If _clientReceipt_Balance Is Nothing Then
                _clientReceipt_Balance = New QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.API(DBConnection.AppDbCredentials)
            End If
            _clientReceipt_Balance_IsInstantiated = True
            Return _clientReceipt_Balance
        End Get
    End Property
    ''' <summary>
    ''' Reads only the flag and never constructs anything. It can be polled to find out whether the
    ''' Balance API was ever requested, without creating that API as a side effect.
    ''' </summary>
    Public ReadOnly Property ClientReceipt_Balance_IsInstantiated() As Boolean
        Get
            Return _clientReceipt_Balance_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built from the same AppDbCredentials as its siblings. Because construction happens on the
    ''' first read, the credential values in effect at that moment are the ones passed to the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property ClientReceipt_BalanceList() As QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.API
        Get
            If _clientReceipt_BalanceList Is Nothing Then
                _clientReceipt_BalanceList = New QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.API(DBConnection.AppDbCredentials)
            End If
            _clientReceipt_BalanceList_IsInstantiated = True
            Return _clientReceipt_BalanceList
        End Get
    End Property
    ''' <summary>
    ''' Becomes True through the accessor above once a read of ClientReceipt_BalanceList has
    ''' completed. Reading this property never triggers that construction.
    ''' </summary>
    Public ReadOnly Property ClientReceipt_BalanceList_IsInstantiated() As Boolean
        Get
            Return _clientReceipt_BalanceList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Has a separate cache slot from ClientReceipt_Balance and ClientReceipt_BalanceList. Reading
    ''' all three accessors creates three distinct API objects, one per silo.
    ''' </summary>
    Public ReadOnly Property ClientReceipt_Unallocated() As QUAVIRA.Common.DAL.Silos.ClientReceipt_Unallocated.API
        Get
            If _clientReceipt_Unallocated Is Nothing Then
                _clientReceipt_Unallocated = New QUAVIRA.Common.DAL.Silos.ClientReceipt_Unallocated.API(DBConnection.AppDbCredentials)
            End If
            _clientReceipt_Unallocated_IsInstantiated = True
            Return _clientReceipt_Unallocated
        End Get
    End Property
    ''' <summary>
    ''' Reports whether ClientReceipt_Unallocated has been read. The check has no side effects and
    ''' does not touch the credentials.
    ''' </summary>
    Public ReadOnly Property ClientReceipt_Unallocated_IsInstantiated() As Boolean
        Get
            Return _clientReceipt_Unallocated_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' ClientReceiptReconciliation has its own field and is not tied to ClientReceipt. The two
    ''' share a name prefix but no storage.
    ''' </summary>
    Public ReadOnly Property ClientReceiptReconciliation() As QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.API
        Get
            If _clientReceiptReconciliation Is Nothing Then
                _clientReceiptReconciliation = New QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation.API(DBConnection.AppDbCredentials)
            End If
            _clientReceiptReconciliation_IsInstantiated = True
            Return _clientReceiptReconciliation
        End Get
    End Property
    ''' <summary>
    ''' A True result means the cached ClientReceiptReconciliation object was handed out at least
    ''' once by the getter above.
    ''' </summary>
    Public ReadOnly Property ClientReceiptReconciliation_IsInstantiated() As Boolean
        Get
            Return _clientReceiptReconciliation_IsInstantiated
        End Get
    End Property

#End Region

#Region " ClientStatement "

    ''' <summary>
    ''' Starts the ClientStatement group. As in every getter here, the Nothing test and construction
    ''' come before the flag assignment, so a failed construction never leaves the flag set.
    ''' </summary>
    Public ReadOnly Property ClientStatement() As QUAVIRA.Common.DAL.Silos.ClientStatement.API
        Get
            If _clientStatement Is Nothing Then
                _clientStatement = New QUAVIRA.Common.DAL.Silos.ClientStatement.API(DBConnection.AppDbCredentials)
            End If
            _clientStatement_IsInstantiated = True
            Return _clientStatement
        End Get
    End Property
    ''' <summary>
    ''' Querying this flag instead of the ClientStatement property avoids building the
    ''' ClientStatement API just to find out whether it has been requested.
    ''' </summary>
    Public ReadOnly Property ClientStatement_IsInstantiated() As Boolean
        Get
            Return _clientStatement_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The Nothing check means the constructor runs once, and it receives AppDbCredentials as they
    ''' stand on that first read. Later reads reuse the result.
    ''' </summary>
    Public ReadOnly Property ClientStatement_EmailList() As QUAVIRA.Common.DAL.Silos.ClientStatement_EmailList.API
        Get
            If _clientStatement_EmailList Is Nothing Then
                _clientStatement_EmailList = New QUAVIRA.Common.DAL.Silos.ClientStatement_EmailList.API(DBConnection.AppDbCredentials)
            End If
            _clientStatement_EmailList_IsInstantiated = True
            Return _clientStatement_EmailList
        End Get
    End Property
    ''' <summary>
    ''' Mirrors the flag that the getter above writes. It reads one field and nothing else.
    ''' </summary>
    Public ReadOnly Property ClientStatement_EmailList_IsInstantiated() As Boolean
        Get
            Return _clientStatement_EmailList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The ClientStatement_Generate API is built only on demand. If this property is never read,
    ''' its API is never constructed here and its flag is never set by this getter.
    ''' </summary>
    Public ReadOnly Property ClientStatement_Generate() As QUAVIRA.Common.DAL.Silos.ClientStatement_Generate.API
        Get
            If _clientStatement_Generate Is Nothing Then
                _clientStatement_Generate = New QUAVIRA.Common.DAL.Silos.ClientStatement_Generate.API(DBConnection.AppDbCredentials)
            End If
            _clientStatement_Generate_IsInstantiated = True
            Return _clientStatement_Generate
        End Get
    End Property
    ''' <summary>
    ''' Reading this flag does not count as using ClientStatement_Generate, because only the getter
    ''' above sets it.
    ''' </summary>
    Public ReadOnly Property ClientStatement_Generate_IsInstantiated() As Boolean
        Get
            Return _clientStatement_Generate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached in _clientStatement_List. ContactLog_List and DBScheduler_List further down each have
    ''' their own field, so the three List silos never share an instance.
    ''' </summary>
    Public ReadOnly Property ClientStatement_List() As QUAVIRA.Common.DAL.Silos.ClientStatement_List.API
        Get
            If _clientStatement_List Is Nothing Then
                _clientStatement_List = New QUAVIRA.Common.DAL.Silos.ClientStatement_List.API(DBConnection.AppDbCredentials)
            End If
            _clientStatement_List_IsInstantiated = True
            Return _clientStatement_List
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for ClientStatement_List. It is independent of the other List flags in this
    ''' file.
    ''' </summary>
    Public ReadOnly Property ClientStatement_List_IsInstantiated() As Boolean
        Get
            Return _clientStatement_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Once built, the MarkAsSent object is reused for every later read as long as the field holds
    ''' it.
    ''' </summary>
    Public ReadOnly Property ClientStatement_MarkAsSent() As QUAVIRA.Common.DAL.Silos.ClientStatement_MarkAsSent.API
        Get
            If _clientStatement_MarkAsSent Is Nothing Then
                _clientStatement_MarkAsSent = New QUAVIRA.Common.DAL.Silos.ClientStatement_MarkAsSent.API(DBConnection.AppDbCredentials)
            End If
            _clientStatement_MarkAsSent_IsInstantiated = True
            Return _clientStatement_MarkAsSent
        End Get
    End Property
    ''' <summary>
    ''' Tells whether ClientStatement_MarkAsSent has been requested, without constructing it.
    ''' </summary>
    Public ReadOnly Property ClientStatement_MarkAsSent_IsInstantiated() As Boolean
        Get
            Return _clientStatement_MarkAsSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Follows the same order as the others: check, build, flag, return. With the flag after
    ''' construction, a constructor that throws leaves the flag untouched, while a successful read
    ''' always sets it.
    ''' </summary>
    Public ReadOnly Property ClientStatement_Notes() As QUAVIRA.Common.DAL.Silos.ClientStatement_Notes.API
        Get
            If _clientStatement_Notes Is Nothing Then
                _clientStatement_Notes = New QUAVIRA.Common.DAL.Silos.ClientStatement_Notes.API(DBConnection.AppDbCredentials)
            End If
            _clientStatement_Notes_IsInstantiated = True
            Return _clientStatement_Notes
        End Get
    End Property
    ''' <summary>
    ''' Returns the raw flag for ClientStatement_Notes.
    ''' </summary>
    Public ReadOnly Property ClientStatement_Notes_IsInstantiated() As Boolean
        Get
            Return _clientStatement_Notes_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' ClientStatementReceipt has no underscore after ClientStatement and is its own silo, with its
    ''' own field and flag, separate from the ClientStatement_ accessors.
    ''' </summary>
    Public ReadOnly Property ClientStatementReceipt() As QUAVIRA.Common.DAL.Silos.ClientStatementReceipt.API
        Get
            If _clientStatementReceipt Is Nothing Then
                _clientStatementReceipt = New QUAVIRA.Common.DAL.Silos.ClientStatementReceipt.API(DBConnection.AppDbCredentials)
            End If
            _clientStatementReceipt_IsInstantiated = True
            Return _clientStatementReceipt
        End Get
    End Property
    ''' <summary>
    ''' Reports whether ClientStatementReceipt has been read, without constructing it.
    ''' </summary>
    Public ReadOnly Property ClientStatementReceipt_IsInstantiated() As Boolean
        Get
            Return _clientStatementReceipt_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Last accessor in the ClientStatement region. Like the others, it constructs its API from
    ''' DBConnection.AppDbCredentials on the first read only.
    ''' </summary>
    Public ReadOnly Property ClientStatementSalesOrder() As QUAVIRA.Common.DAL.Silos.ClientStatementSalesOrder.API
        Get
            If _clientStatementSalesOrder Is Nothing Then
                _clientStatementSalesOrder = New QUAVIRA.Common.DAL.Silos.ClientStatementSalesOrder.API(DBConnection.AppDbCredentials)
            End If
            _clientStatementSalesOrder_IsInstantiated = True
            Return _clientStatementSalesOrder
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for ClientStatementSalesOrder.
    ''' </summary>
    Public ReadOnly Property ClientStatementSalesOrder_IsInstantiated() As Boolean
        Get
            Return _clientStatementSalesOrder_IsInstantiated
        End Get
    End Property

#End Region

#Region " ClientType "

    ''' <summary>
    ''' Sits alone in its region with the identical pattern. Adding another silo means adding a
    ''' getter and flag-reader pair here along with a new backing field and flag field.
    ''' </summary>
    Public ReadOnly Property ClientType() As QUAVIRA.Common.DAL.Silos.ClientType.API
        Get
            If _clientType Is Nothing Then
                _clientType = New QUAVIRA.Common.DAL.Silos.ClientType.API(DBConnection.AppDbCredentials)
            End If
            _clientType_IsInstantiated = True
            Return _clientType
        End Get
    End Property
    ''' <summary>
    ''' Reads _clientType_IsInstantiated without touching _clientType.
    ''' </summary>
    Public ReadOnly Property ClientType_IsInstantiated() As Boolean
        Get
            Return _clientType_IsInstantiated
        End Get
    End Property

#End Region

#Region " Colour "

    ''' <summary>
    ''' Worked trace of the first two reads. First read: _colour is Nothing, so Colour.API is built,
    ''' _colour_IsInstantiated is set True, and the new object is returned. Second read: _colour is
    ''' set, so the build is skipped, the flag is set True again, and the same object is returned.
    ''' </summary>
    Public ReadOnly Property Colour() As QUAVIRA.Common.DAL.Silos.Colour.API
        Get
            If _colour Is Nothing Then
                _colour = New QUAVIRA.Common.DAL.Silos.Colour.API(DBConnection.AppDbCredentials)
            End If
            _colour_IsInstantiated = True
            Return _colour
        End Get
    End Property
    ''' <summary>
    ''' Never builds anything. After the trace above, it returns True.
    ''' </summary>
    Public ReadOnly Property Colour_IsInstantiated() As Boolean
        Get
            Return _colour_IsInstantiated
        End Get
    End Property

#End Region

#Region " CommType "

    ''' <summary>
    ''' The two By-accessors below are separate silos with separate caches, so reading CommType does
    ''' not prepare either of them.
    ''' </summary>
    Public ReadOnly Property CommType() As QUAVIRA.Common.DAL.Silos.CommType.API
        Get
            If _commType Is Nothing Then
                _commType = New QUAVIRA.Common.DAL.Silos.CommType.API(DBConnection.AppDbCredentials)
            End If
            _commType_IsInstantiated = True
            Return _commType
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for CommType only. It says nothing about the two By-variants.
    ''' </summary>
    Public ReadOnly Property CommType_IsInstantiated() As Boolean
        Get
            Return _commType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed from the same credentials as CommType. Its longer name only selects its own type
    ''' and field.
    ''' </summary>
    Public ReadOnly Property CommType_ByClientInvoiceSummary() As QUAVIRA.Common.DAL.Silos.CommType_ByClientInvoiceSummary.API
        Get
            If _commType_ByClientInvoiceSummary Is Nothing Then
                _commType_ByClientInvoiceSummary = New QUAVIRA.Common.DAL.Silos.CommType_ByClientInvoiceSummary.API(DBConnection.AppDbCredentials)
            End If
            _commType_ByClientInvoiceSummary_IsInstantiated = True
            Return _commType_ByClientInvoiceSummary
        End Get
    End Property
    ''' <summary>
    ''' Flag for CommType_ByClientInvoiceSummary, set only by the getter above.
    ''' </summary>
    Public ReadOnly Property CommType_ByClientInvoiceSummary_IsInstantiated() As Boolean
        Get
            Return _commType_ByClientInvoiceSummary_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same lazy build as its siblings. Its object is created on the first read and kept in
    ''' _commType_ByPurchaseOrder.
    ''' </summary>
    Public ReadOnly Property CommType_ByPurchaseOrder() As QUAVIRA.Common.DAL.Silos.CommType_ByPurchaseOrder.API
        Get
            If _commType_ByPurchaseOrder Is Nothing Then
                _commType_ByPurchaseOrder = New QUAVIRA.Common.DAL.Silos.CommType_ByPurchaseOrder.API(DBConnection.AppDbCredentials)
            End If
            _commType_ByPurchaseOrder_IsInstantiated = True
            Return _commType_ByPurchaseOrder
        End Get
    End Property
    ''' <summary>
    ''' Reports whether CommType_ByPurchaseOrder has been read.
    ''' </summary>
    Public ReadOnly Property CommType_ByPurchaseOrder_IsInstantiated() As Boolean
        Get
            Return _commType_ByPurchaseOrder_IsInstantiated
        End Get
    End Property

#End Region

#Region " Config "

    ''' <summary>
    ''' Heads the largest group in this file. Each Config_ accessor below is independent, so a
    ''' caller who reads only Config_WebStatus constructs exactly one API object, not the whole
    ''' group.
    ''' </summary>
    Public ReadOnly Property Config() As QUAVIRA.Common.DAL.Silos.Config.API
        Get
            If _config Is Nothing Then
                _config = New QUAVIRA.Common.DAL.Silos.Config.API(DBConnection.AppDbCredentials)
            End If
            _config_IsInstantiated = True
            Return _config
        End Get
    End Property
    ''' <summary>
    ''' Reads _config_IsInstantiated without constructing Config.
    ''' </summary>
    Public ReadOnly Property Config_IsInstantiated() As Boolean
        Get
            Return _config_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Behaves like the rest: it constructs with AppDbCredentials on the first read and returns the
    ''' cached object afterwards.
    ''' </summary>
    Public ReadOnly Property Config_AzureLevelElevatedDateTime() As QUAVIRA.Common.DAL.Silos.Config_AzureLevelElevatedDateTime.API
        Get
            If _config_AzureLevelElevatedDateTime Is Nothing Then
                _config_AzureLevelElevatedDateTime = New QUAVIRA.Common.DAL.Silos.Config_AzureLevelElevatedDateTime.API(DBConnection.AppDbCredentials)
            End If
            _config_AzureLevelElevatedDateTime_IsInstantiated = True
            Return _config_AzureLevelElevatedDateTime
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for Config_AzureLevelElevatedDateTime.
    ''' </summary>
    Public ReadOnly Property Config_AzureLevelElevatedDateTime_IsInstantiated() As Boolean
        Get
            Return _config_AzureLevelElevatedDateTime_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Config_ClearSecurityRefresh and Config_IsSecurityRefresh are two different silos with two
    ''' fields, so each builds its own API object.
    ''' </summary>
    Public ReadOnly Property Config_ClearSecurityRefresh() As QUAVIRA.Common.DAL.Silos.Config_ClearSecurityRefresh.API
        Get
            If _config_ClearSecurityRefresh Is Nothing Then
                _config_ClearSecurityRefresh = New QUAVIRA.Common.DAL.Silos.Config_ClearSecurityRefresh.API(DBConnection.AppDbCredentials)
            End If
            _config_ClearSecurityRefresh_IsInstantiated = True
            Return _config_ClearSecurityRefresh
        End Get
    End Property
    ''' <summary>
    ''' Set only when the ClearSecurityRefresh getter completes. It is independent of the
    ''' IsSecurityRefresh flag.
    ''' </summary>
    Public ReadOnly Property Config_ClearSecurityRefresh_IsInstantiated() As Boolean
        Get
            Return _config_ClearSecurityRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built and cached in _config_Deployment. This object is separate from the two
    ''' DeploymentInProgress silos below.
    ''' </summary>
    Public ReadOnly Property Config_Deployment() As QUAVIRA.Common.DAL.Silos.Config_Deployment.API
        Get
            If _config_Deployment Is Nothing Then
                _config_Deployment = New QUAVIRA.Common.DAL.Silos.Config_Deployment.API(DBConnection.AppDbCredentials)
            End If
            _config_Deployment_IsInstantiated = True
            Return _config_Deployment
        End Get
    End Property
    ''' <summary>
    ''' Reports whether Config_Deployment has been read.
    ''' </summary>
    Public ReadOnly Property Config_Deployment_IsInstantiated() As Boolean
        Get
            Return _config_Deployment_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on the first read, then reused. It is unaffected by whether
    ''' Config_ClearSecurityRefresh has been built.
    ''' </summary>
    Public ReadOnly Property Config_IsSecurityRefresh() As QUAVIRA.Common.DAL.Silos.Config_IsSecurityRefresh.API
        Get
            If _config_IsSecurityRefresh Is Nothing Then
                _config_IsSecurityRefresh = New QUAVIRA.Common.DAL.Silos.Config_IsSecurityRefresh.API(DBConnection.AppDbCredentials)
            End If
            _config_IsSecurityRefresh_IsInstantiated = True
            Return _config_IsSecurityRefresh
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for Config_IsSecurityRefresh.
    ''' </summary>
    Public ReadOnly Property Config_IsSecurityRefresh_IsInstantiated() As Boolean
        Get
            Return _config_IsSecurityRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same check, build, flag, return sequence, cached in _config_IsWebsiteActionNotification.
    ''' </summary>
    Public ReadOnly Property Config_IsWebsiteActionNotification() As QUAVIRA.Common.DAL.Silos.Config_IsWebsiteActionNotification.API
        Get
            If _config_IsWebsiteActionNotification Is Nothing Then
                _config_IsWebsiteActionNotification = New QUAVIRA.Common.DAL.Silos.Config_IsWebsiteActionNotification.API(DBConnection.AppDbCredentials)
            End If
            _config_IsWebsiteActionNotification_IsInstantiated = True
            Return _config_IsWebsiteActionNotification
        End Get
    End Property
    ''' <summary>
    ''' Returns the flag without building Config_IsWebsiteActionNotification.
    ''' </summary>
    Public ReadOnly Property Config_IsWebsiteActionNotification_IsInstantiated() As Boolean
        Get
            Return _config_IsWebsiteActionNotification_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' A failed constructor here leaves _config_MaskData as Nothing, so the next read retries
    ''' construction.
    ''' </summary>
    Public ReadOnly Property Config_MaskData() As QUAVIRA.Common.DAL.Silos.Config_MaskData.API
        Get
            If _config_MaskData Is Nothing Then
                _config_MaskData = New QUAVIRA.Common.DAL.Silos.Config_MaskData.API(DBConnection.AppDbCredentials)
            End If
            _config_MaskData_IsInstantiated = True
            Return _config_MaskData
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for Config_MaskData.
    ''' </summary>
    Public ReadOnly Property Config_MaskData_IsInstantiated() As Boolean
        Get
            Return _config_MaskData_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Config_ReSetIsDeploymentInProgress and Config_SetIsDeploymentInProgress below are separate
    ''' cached objects. Building one does not build the other, and their flags change independently.
    ''' </summary>
    Public ReadOnly Property Config_ReSetIsDeploymentInProgress() As QUAVIRA.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API
        Get
            If _config_ReSetIsDeploymentInProgress Is Nothing Then
                _config_ReSetIsDeploymentInProgress = New QUAVIRA.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
            End If
            _config_ReSetIsDeploymentInProgress_IsInstantiated = True
            Return _config_ReSetIsDeploymentInProgress
        End Get
    End Property
    ''' <summary>
    ''' Reports whether the ReSet accessor has been read. The Set accessor's flag is separate.
    ''' </summary>
    Public ReadOnly Property Config_ReSetIsDeploymentInProgress_IsInstantiated() As Boolean
        Get
            Return _config_ReSetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on its own first read, not on the first read of the ReSet accessor above.
    ''' </summary>
    Public ReadOnly Property Config_SetIsDeploymentInProgress() As QUAVIRA.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API
        Get
            If _config_SetIsDeploymentInProgress Is Nothing Then
                _config_SetIsDeploymentInProgress = New QUAVIRA.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
            End If
            _config_SetIsDeploymentInProgress_IsInstantiated = True
            Return _config_SetIsDeploymentInProgress
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for Config_SetIsDeploymentInProgress.
    ''' </summary>
    Public ReadOnly Property Config_SetIsDeploymentInProgress_IsInstantiated() As Boolean
        Get
            Return _config_SetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed from AppDbCredentials and reused on later reads.
    ''' </summary>
    Public ReadOnly Property Config_SMSAlertRecipientList() As QUAVIRA.Common.DAL.Silos.Config_SMSAlertRecipientList.API
        Get
            If _config_SMSAlertRecipientList Is Nothing Then
                _config_SMSAlertRecipientList = New QUAVIRA.Common.DAL.Silos.Config_SMSAlertRecipientList.API(DBConnection.AppDbCredentials)
            End If
            _config_SMSAlertRecipientList_IsInstantiated = True
            Return _config_SMSAlertRecipientList
        End Get
    End Property
    ''' <summary>
    ''' Reports whether Config_SMSAlertRecipientList has been read, without building it.
    ''' </summary>
    Public ReadOnly Property Config_SMSAlertRecipientList_IsInstantiated() As Boolean
        Get
            Return _config_SMSAlertRecipientList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached in _config_UpdateScript. The object is constructed once and then shared by all
    ''' readers of this property.
    ''' </summary>
    Public ReadOnly Property Config_UpdateScript() As QUAVIRA.Common.DAL.Silos.Config_UpdateScript.API
        Get
            If _config_UpdateScript Is Nothing Then
                _config_UpdateScript = New QUAVIRA.Common.DAL.Silos.Config_UpdateScript.API(DBConnection.AppDbCredentials)
            End If
            _config_UpdateScript_IsInstantiated = True
            Return _config_UpdateScript
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for Config_UpdateScript.
    ''' </summary>
    Public ReadOnly Property Config_UpdateScript_IsInstantiated() As Boolean
        Get
            Return _config_UpdateScript_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Last Config accessor. Like the rest, a read here constructs at most this one silo.
    ''' </summary>
    Public ReadOnly Property Config_WebStatus() As QUAVIRA.Common.DAL.Silos.Config_WebStatus.API
        Get
            If _config_WebStatus Is Nothing Then
                _config_WebStatus = New QUAVIRA.Common.DAL.Silos.Config_WebStatus.API(DBConnection.AppDbCredentials)
            End If
            _config_WebStatus_IsInstantiated = True
            Return _config_WebStatus
        End Get
    End Property
    ''' <summary>
    ''' Returns the Config_WebStatus flag. Reading it has no side effects.
    ''' </summary>
    Public ReadOnly Property Config_WebStatus_IsInstantiated() As Boolean
        Get
            Return _config_WebStatus_IsInstantiated
        End Get
    End Property

#End Region

#Region " Contact "

    ''' <summary>
    ''' Base Contact silo. The three Contact_ accessors below keep their own caches, so building
    ''' this one builds none of them.
    ''' </summary>
    Public ReadOnly Property Contact() As QUAVIRA.Common.DAL.Silos.Contact.API
        Get
            If _contact Is Nothing Then
                _contact = New QUAVIRA.Common.DAL.Silos.Contact.API(DBConnection.AppDbCredentials)
            End If
            _contact_IsInstantiated = True
            Return _contact
        End Get
    End Property
    ''' <summary>
    ''' Reads _contact_IsInstantiated only.
    ''' </summary>
    Public ReadOnly Property Contact_IsInstantiated() As Boolean
        Get
            Return _contact_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on the first read and then reused. It is independent of the base Contact object.
    ''' </summary>
    Public ReadOnly Property Contact_ClientDefault() As QUAVIRA.Common.DAL.Silos.Contact_ClientDefault.API
        Get
            If _contact_ClientDefault Is Nothing Then
                _contact_ClientDefault = New QUAVIRA.Common.DAL.Silos.Contact_ClientDefault.API(DBConnection.AppDbCredentials)
            End If
            _contact_ClientDefault_IsInstantiated = True
            Return _contact_ClientDefault
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for Contact_ClientDefault.
    ''' </summary>
    Public ReadOnly Property Contact_ClientDefault_IsInstantiated() As Boolean
        Get
            Return _contact_ClientDefault_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern. The object is stored in _contact_SimpleList for all later reads.
    ''' </summary>
    Public ReadOnly Property Contact_SimpleList() As QUAVIRA.Common.DAL.Silos.Contact_SimpleList.API
        Get
            If _contact_SimpleList Is Nothing Then
                _contact_SimpleList = New QUAVIRA.Common.DAL.Silos.Contact_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _contact_SimpleList_IsInstantiated = True
            Return _contact_SimpleList
        End Get
    End Property
    ''' <summary>
    ''' Reports whether Contact_SimpleList has been read.
    ''' </summary>
    Public ReadOnly Property Contact_SimpleList_IsInstantiated() As Boolean
        Get
            Return _contact_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Last Contact accessor. It is built from the same AppDbCredentials on the first read and
    ''' cached in its own field.
    ''' </summary>
    Public ReadOnly Property Contact_WooCommerce() As QUAVIRA.Common.DAL.Silos.Contact_WooCommerce.API
        Get
            If _contact_WooCommerce Is Nothing Then
                _contact_WooCommerce = New QUAVIRA.Common.DAL.Silos.Contact_WooCommerce.API(DBConnection.AppDbCredentials)
            End If
            _contact_WooCommerce_IsInstantiated = True
            Return _contact_WooCommerce
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for the accessor above. It never constructs that accessor's API.
    ''' </summary>
    Public ReadOnly Property Contact_WooCommerce_IsInstantiated() As Boolean
        Get
            Return _contact_WooCommerce_IsInstantiated
        End Get
    End Property

#End Region

#Region " ContactLog "

    ''' <summary>
    ''' Base ContactLog silo. The five ContactLog_ accessors below are separate silos with separate
    ''' caches.
    ''' </summary>
    Public ReadOnly Property ContactLog() As QUAVIRA.Common.DAL.Silos.ContactLog.API
        Get
            If _contactLog Is Nothing Then
                _contactLog = New QUAVIRA.Common.DAL.Silos.ContactLog.API(DBConnection.AppDbCredentials)
            End If
            _contactLog_IsInstantiated = True
            Return _contactLog
        End Get
    End Property
    ''' <summary>
    ''' Reads _contactLog_IsInstantiated only.
    ''' </summary>
    Public ReadOnly Property ContactLog_IsInstantiated() As Boolean
        Get
            Return _contactLog_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read and reused afterwards. ContactLog_ActionList next to it has a
    ''' different field.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionCount() As QUAVIRA.Common.DAL.Silos.ContactLog_ActionCount.API
        Get
            If _contactLog_ActionCount Is Nothing Then
                _contactLog_ActionCount = New QUAVIRA.Common.DAL.Silos.ContactLog_ActionCount.API(DBConnection.AppDbCredentials)
            End If
            _contactLog_ActionCount_IsInstantiated = True
            Return _contactLog_ActionCount
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for ContactLog_ActionCount.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionCount_IsInstantiated() As Boolean
        Get
            Return _contactLog_ActionCount_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached in _contactLog_ActionList, independently of ContactLog_ActionCount.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionList() As QUAVIRA.Common.DAL.Silos.ContactLog_ActionList.API
        Get
            If _contactLog_ActionList Is Nothing Then
                _contactLog_ActionList = New QUAVIRA.Common.DAL.Silos.ContactLog_ActionList.API(DBConnection.AppDbCredentials)
            End If
            _contactLog_ActionList_IsInstantiated = True
            Return _contactLog_ActionList
        End Get
    End Property
    ''' <summary>
    ''' Reports whether ContactLog_ActionList has been read.
    ''' </summary>
    Public ReadOnly Property ContactLog_ActionList_IsInstantiated() As Boolean
        Get
            Return _contactLog_ActionList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' ContactLog_Client and ContactLog_Supplier are parallel accessors, each with its own cached
    ''' API and flag.
    ''' </summary>
    Public ReadOnly Property ContactLog_Client() As QUAVIRA.Common.DAL.Silos.ContactLog_Client.API
        Get
            If _contactLog_Client Is Nothing Then
                _contactLog_Client = New QUAVIRA.Common.DAL.Silos.ContactLog_Client.API(DBConnection.AppDbCredentials)
            End If
            _contactLog_Client_IsInstantiated = True
            Return _contactLog_Client
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for ContactLog_Client.
    ''' </summary>
    Public ReadOnly Property ContactLog_Client_IsInstantiated() As Boolean
        Get
            Return _contactLog_Client_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Not shared with the other List silos in this file, because it has its own field and type.
    ''' </summary>
    Public ReadOnly Property ContactLog_List() As QUAVIRA.Common.DAL.Silos.ContactLog_List.API
        Get
            If _contactLog_List Is Nothing Then
                _contactLog_List = New QUAVIRA.Common.DAL.Silos.ContactLog_List.API(DBConnection.AppDbCredentials)
            End If
            _contactLog_List_IsInstantiated = True
            Return _contactLog_List
        End Get
    End Property
    ''' <summary>
    ''' Reports whether ContactLog_List has been read, without building it.
    ''' </summary>
    Public ReadOnly Property ContactLog_List_IsInstantiated() As Boolean
        Get
            Return _contactLog_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same check, build, flag, return order as ContactLog_Client.
    ''' </summary>
    Public ReadOnly Property ContactLog_Supplier() As QUAVIRA.Common.DAL.Silos.ContactLog_Supplier.API
        Get
            If _contactLog_Supplier Is Nothing Then
                _contactLog_Supplier = New QUAVIRA.Common.DAL.Silos.ContactLog_Supplier.API(DBConnection.AppDbCredentials)
            End If
            _contactLog_Supplier_IsInstantiated = True
            Return _contactLog_Supplier
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for ContactLog_Supplier.
    ''' </summary>
    Public ReadOnly Property ContactLog_Supplier_IsInstantiated() As Boolean
        Get
            Return _contactLog_Supplier_IsInstantiated
        End Get
    End Property

#End Region

#Region " ContactLogStatus "

    ''' <summary>
    ''' ContactLogStatus is a silo of its own, not part of the ContactLog_ family, and is cached
    ''' separately.
    ''' </summary>
    Public ReadOnly Property ContactLogStatus() As QUAVIRA.Common.DAL.Silos.ContactLogStatus.API
        Get
            If _contactLogStatus Is Nothing Then
                _contactLogStatus = New QUAVIRA.Common.DAL.Silos.ContactLogStatus.API(DBConnection.AppDbCredentials)
            End If
            _contactLogStatus_IsInstantiated = True
            Return _contactLogStatus
        End Get
    End Property
    ''' <summary>
    ''' Reads _contactLogStatus_IsInstantiated only.
    ''' </summary>
    Public ReadOnly Property ContactLogStatus_IsInstantiated() As Boolean
        Get
            Return _contactLogStatus_IsInstantiated
        End Get
    End Property

#End Region

#Region " CreditFromType "

    ''' <summary>
    ''' Lazily constructed from AppDbCredentials and reused on every later read.
    ''' </summary>
    Public ReadOnly Property CreditFromType() As QUAVIRA.Common.DAL.Silos.CreditFromType.API
        Get
            If _creditFromType Is Nothing Then
                _creditFromType = New QUAVIRA.Common.DAL.Silos.CreditFromType.API(DBConnection.AppDbCredentials)
            End If
            _creditFromType_IsInstantiated = True
            Return _creditFromType
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for CreditFromType.
    ''' </summary>
    Public ReadOnly Property CreditFromType_IsInstantiated() As Boolean
        Get
            Return _creditFromType_IsInstantiated
        End Get
    End Property

#End Region

#Region " CreditType "

    ''' <summary>
    ''' The CreditType region has no plain CreditType accessor. Its two members each construct and
    ''' cache their own API.
    ''' </summary>
    Public ReadOnly Property CreditType_PurchaseOrderAction() As QUAVIRA.Common.DAL.Silos.CreditType_PurchaseOrderAction.API
        Get
            If _creditType_PurchaseOrderAction Is Nothing Then
                _creditType_PurchaseOrderAction = New QUAVIRA.Common.DAL.Silos.CreditType_PurchaseOrderAction.API(DBConnection.AppDbCredentials)
            End If
            _creditType_PurchaseOrderAction_IsInstantiated = True
            Return _creditType_PurchaseOrderAction
        End Get
    End Property
    ''' <summary>
    ''' Reports whether CreditType_PurchaseOrderAction has been read.
    ''' </summary>
    Public ReadOnly Property CreditType_PurchaseOrderAction_IsInstantiated() As Boolean
        Get
            Return _creditType_PurchaseOrderAction_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Independent of the PurchaseOrderAction accessor above. Reading one leaves the other unbuilt.
    ''' </summary>
    Public ReadOnly Property CreditType_SalesOrderAction() As QUAVIRA.Common.DAL.Silos.CreditType_SalesOrderAction.API
        Get
            If _creditType_SalesOrderAction Is Nothing Then
                _creditType_SalesOrderAction = New QUAVIRA.Common.DAL.Silos.CreditType_SalesOrderAction.API(DBConnection.AppDbCredentials)
            End If
            _creditType_SalesOrderAction_IsInstantiated = True
            Return _creditType_SalesOrderAction
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for CreditType_SalesOrderAction.
    ''' </summary>
    Public ReadOnly Property CreditType_SalesOrderAction_IsInstantiated() As Boolean
        Get
            Return _creditType_SalesOrderAction_IsInstantiated
        End Get
    End Property

#End Region

#Region " Currency "

    ''' <summary>
    ''' Built once on the first read, then returned from _currency.
    ''' </summary>
    Public ReadOnly Property Currency() As QUAVIRA.Common.DAL.Silos.Currency.API
        Get
            If _currency Is Nothing Then
                _currency = New QUAVIRA.Common.DAL.Silos.Currency.API(DBConnection.AppDbCredentials)
            End If
            _currency_IsInstantiated = True
            Return _currency
        End Get
    End Property
    ''' <summary>
    ''' Reads _currency_IsInstantiated without constructing Currency.
    ''' </summary>
    Public ReadOnly Property Currency_IsInstantiated() As Boolean
        Get
            Return _currency_IsInstantiated
        End Get
    End Property

#End Region

#Region " CurrentVersion "

    ''' <summary>
    ''' Same lazy pattern. The credentials passed in are those in effect on the first read of this
    ''' property.
    ''' </summary>
    Public ReadOnly Property CurrentVersion() As QUAVIRA.Common.DAL.Silos.CurrentVersion.API
        Get
            If _currentVersion Is Nothing Then
                _currentVersion = New QUAVIRA.Common.DAL.Silos.CurrentVersion.API(DBConnection.AppDbCredentials)
            End If
            _currentVersion_IsInstantiated = True
            Return _currentVersion
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for CurrentVersion.
    ''' </summary>
    Public ReadOnly Property CurrentVersion_IsInstantiated() As Boolean
        Get
            Return _currentVersion_IsInstantiated
        End Get
    End Property

#End Region

#Region " DatabaseBackup "

    ''' <summary>
    ''' Constructed on demand and cached in _databaseBackup. Merely creating AppDBService does not
    ''' build it through this getter.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup() As QUAVIRA.Common.DAL.Silos.DatabaseBackup.API
        Get
            If _databaseBackup Is Nothing Then
                _databaseBackup = New QUAVIRA.Common.DAL.Silos.DatabaseBackup.API(DBConnection.AppDbCredentials)
            End If
            _databaseBackup_IsInstantiated = True
            Return _databaseBackup
        End Get
    End Property
    ''' <summary>
    ''' Reports whether DatabaseBackup has been read.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup_IsInstantiated() As Boolean
        Get
            Return _databaseBackup_IsInstantiated
        End Get
    End Property

#End Region

#Region " DayOfWeek "

    ''' <summary>
    ''' Inside AppDBService, the unqualified name DayOfWeek resolves to this property rather than to
    ''' System.DayOfWeek. Code in this class that needs the framework enum must write
    ''' System.DayOfWeek.
    ''' </summary>
    Public ReadOnly Property DayOfWeek() As QUAVIRA.Common.DAL.Silos.DayOfWeek.API
        Get
            If _dayOfWeek Is Nothing Then
                _dayOfWeek = New QUAVIRA.Common.DAL.Silos.DayOfWeek.API(DBConnection.AppDbCredentials)
            End If
            _dayOfWeek_IsInstantiated = True
            Return _dayOfWeek
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for the DayOfWeek property.
    ''' </summary>
    Public ReadOnly Property DayOfWeek_IsInstantiated() As Boolean
        Get
            Return _dayOfWeek_IsInstantiated
        End Get
    End Property

#End Region

#Region " DBMenuSection "

    ''' <summary>
    ''' Lazily built and cached in _dBMenuSection.
    ''' </summary>
    Public ReadOnly Property DBMenuSection() As QUAVIRA.Common.DAL.Silos.DBMenuSection.API
        Get
            If _dBMenuSection Is Nothing Then
                _dBMenuSection = New QUAVIRA.Common.DAL.Silos.DBMenuSection.API(DBConnection.AppDbCredentials)
            End If
            _dBMenuSection_IsInstantiated = True
            Return _dBMenuSection
        End Get
    End Property
    ''' <summary>
    ''' Reports whether DBMenuSection has been read, without building it.
    ''' </summary>
    Public ReadOnly Property DBMenuSection_IsInstantiated() As Boolean
        Get
            Return _dBMenuSection_IsInstantiated
        End Get
    End Property

#End Region

#Region " DBProcData "

    ''' <summary>
    ''' Same check, build, flag, return order, with its own field _dBProcData.
    ''' </summary>
    Public ReadOnly Property DBProcData() As QUAVIRA.Common.DAL.Silos.DBProcData.API
        Get
            If _dBProcData Is Nothing Then
                _dBProcData = New QUAVIRA.Common.DAL.Silos.DBProcData.API(DBConnection.AppDbCredentials)
            End If
            _dBProcData_IsInstantiated = True
            Return _dBProcData
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for DBProcData.
    ''' </summary>
    Public ReadOnly Property DBProcData_IsInstantiated() As Boolean
        Get
            Return _dBProcData_IsInstantiated
        End Get
    End Property

#End Region

#Region " DBSchedule "

    ''' <summary>
    ''' Base DBSchedule silo. DBSchedule_Cancel and DBSchedule_Immediate below are separate cached
    ''' objects.
    ''' </summary>
    Public ReadOnly Property DBSchedule() As QUAVIRA.Common.DAL.Silos.DBSchedule.API
        Get
            If _dBSchedule Is Nothing Then
                _dBSchedule = New QUAVIRA.Common.DAL.Silos.DBSchedule.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_IsInstantiated = True
            Return _dBSchedule
        End Get
    End Property
    ''' <summary>
    ''' Reads _dBSchedule_IsInstantiated only.
    ''' </summary>
    Public ReadOnly Property DBSchedule_IsInstantiated() As Boolean
        Get
            Return _dBSchedule_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on its own first read. Reading DBSchedule does not construct it.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel() As QUAVIRA.Common.DAL.Silos.DBSchedule_Cancel.API
        Get
            If _dBSchedule_Cancel Is Nothing Then
                _dBSchedule_Cancel = New QUAVIRA.Common.DAL.Silos.DBSchedule_Cancel.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Cancel_IsInstantiated = True
            Return _dBSchedule_Cancel
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for DBSchedule_Cancel.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel_IsInstantiated() As Boolean
        Get
            Return _dBSchedule_Cancel_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed from AppDbCredentials on the first read, then reused.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate() As QUAVIRA.Common.DAL.Silos.DBSchedule_Immediate.API
        Get
            If _dBSchedule_Immediate Is Nothing Then
                _dBSchedule_Immediate = New QUAVIRA.Common.DAL.Silos.DBSchedule_Immediate.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Immediate_IsInstantiated = True
            Return _dBSchedule_Immediate
        End Get
    End Property
    ''' <summary>
    ''' Reports whether DBSchedule_Immediate has been read.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate_IsInstantiated() As Boolean
        Get
            Return _dBSchedule_Immediate_IsInstantiated
        End Get
    End Property

#End Region

#Region " DBScheduleJob "

    ''' <summary>
    ''' DBScheduleJob is distinct from DBSchedule, with its own field and type. Its four underscore
    ''' accessors below each cache separately.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob() As QUAVIRA.Common.DAL.Silos.DBScheduleJob.API
        Get
            If _dBScheduleJob Is Nothing Then
                _dBScheduleJob = New QUAVIRA.Common.DAL.Silos.DBScheduleJob.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsInstantiated = True
            Return _dBScheduleJob
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for the base DBScheduleJob silo.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built. Once stored, the object is returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime() As QUAVIRA.Common.DAL.Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
        Get
            If _dBScheduleJob_ClearBlockedUntilDateTime Is Nothing Then
                _dBScheduleJob_ClearBlockedUntilDateTime = New QUAVIRA.Common.DAL.Silos.DBScheduleJob_ClearBlockedUntilDateTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated = True
            Return _dBScheduleJob_ClearBlockedUntilDateTime
        End Get
    End Property
    ''' <summary>
    ''' Reports whether DBScheduleJob_ClearBlockedUntilDateTime has been read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern, cached in _dBScheduleJob_IsBlackOutTime.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime() As QUAVIRA.Common.DAL.Silos.DBScheduleJob_IsBlackOutTime.API
        Get
            If _dBScheduleJob_IsBlackOutTime Is Nothing Then
                _dBScheduleJob_IsBlackOutTime = New QUAVIRA.Common.DAL.Silos.DBScheduleJob_IsBlackOutTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsBlackOutTime_IsInstantiated = True
            Return _dBScheduleJob_IsBlackOutTime
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for DBScheduleJob_IsBlackOutTime. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_IsBlackOutTime_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on the first read only. A throwing constructor leaves both the field and the
    ''' flag as they were.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset() As QUAVIRA.Common.DAL.Silos.DBScheduleJob_Reset.API
        Get
            If _dBScheduleJob_Reset Is Nothing Then
                _dBScheduleJob_Reset = New QUAVIRA.Common.DAL.Silos.DBScheduleJob_Reset.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_Reset_IsInstantiated = True
            Return _dBScheduleJob_Reset
        End Get
    End Property
    ''' <summary>
    ''' Reports whether DBScheduleJob_Reset has been read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_Reset_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Last DBScheduleJob_ accessor. It has its own field and flag, like the rest.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList() As QUAVIRA.Common.DAL.Silos.DBScheduleJob_TaskList.API
        Get
            If _dBScheduleJob_TaskList Is Nothing Then
                _dBScheduleJob_TaskList = New QUAVIRA.Common.DAL.Silos.DBScheduleJob_TaskList.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_TaskList_IsInstantiated = True
            Return _dBScheduleJob_TaskList
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for DBScheduleJob_TaskList.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_TaskList_IsInstantiated
        End Get
    End Property

#End Region

#Region " DBScheduleJobTable "

    ''' <summary>
    ''' DBScheduleJobTable is a separate silo from DBScheduleJob and is built and cached
    ''' independently.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable() As QUAVIRA.Common.DAL.Silos.DBScheduleJobTable.API
        Get
            If _dBScheduleJobTable Is Nothing Then
                _dBScheduleJobTable = New QUAVIRA.Common.DAL.Silos.DBScheduleJobTable.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJobTable_IsInstantiated = True
            Return _dBScheduleJobTable
        End Get
    End Property
    ''' <summary>
    ''' Reads _dBScheduleJobTable_IsInstantiated only.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJobTable_IsInstantiated
        End Get
    End Property

#End Region

#Region " DBScheduler "

    ''' <summary>
    ''' DBScheduler differs from DBSchedule and DBScheduleJob, and each has its own cached API
    ''' object.
    ''' </summary>
    Public ReadOnly Property DBScheduler() As QUAVIRA.Common.DAL.Silos.DBScheduler.API
        Get
            If _dBScheduler Is Nothing Then
                _dBScheduler = New QUAVIRA.Common.DAL.Silos.DBScheduler.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_IsInstantiated = True
            Return _dBScheduler
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for the base DBScheduler silo.
    ''' </summary>
    Public ReadOnly Property DBScheduler_IsInstantiated() As Boolean
        Get
            Return _dBScheduler_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own List silo, cached in _dBScheduler_List and never shared with the other List
    ''' accessors.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List() As QUAVIRA.Common.DAL.Silos.DBScheduler_List.API
        Get
            If _dBScheduler_List Is Nothing Then
                _dBScheduler_List = New QUAVIRA.Common.DAL.Silos.DBScheduler_List.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_List_IsInstantiated = True
            Return _dBScheduler_List
        End Get
    End Property
    ''' <summary>
    ''' Reports whether DBScheduler_List has been read, without building it.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List_IsInstantiated() As Boolean
        Get
            Return _dBScheduler_List_IsInstantiated
        End Get
    End Property

#End Region

#Region " DBSecurityGroup "

    ''' <summary>
    ''' Final accessor. Like every getter here, it constructs from DBConnection.AppDbCredentials
    ''' only when its field is Nothing, then flags and returns the cached object.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup() As QUAVIRA.Common.DAL.Silos.DBSecurityGroup.API
        Get
            If _dBSecurityGroup Is Nothing Then
                _dBSecurityGroup = New QUAVIRA.Common.DAL.Silos.DBSecurityGroup.API(DBConnection.AppDbCredentials)
            End If
            _dBSecurityGroup_IsInstantiated = True
            Return _dBSecurityGroup
        End Get
    End Property
    ''' <summary>
    ''' Flag reader for DBSecurityGroup. It becomes True once the getter above completes a read.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup_IsInstantiated() As Boolean
        Get
            Return _dBSecurityGroup_IsInstantiated
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
