' Gives the data-access service one lazily built API object per silo: each is created from
' DBConnection.AppDbCredentials the first time its property is read, then kept in a class field
' for every later read. Each silo property is paired with a read-only _IsInstantiated property
' that turns True whenever the matching getter runs. Callers can therefore learn which silo
' objects have been touched without causing any construction themselves. The pairs are
' independent: reading one silo never builds or flags another. Nothing shown here resets a flag or
' clears a cached object, so both stay set for the life of the service instance.
Namespace DAL
Partial Public Class AppDBService
#Region "Columns"

#End Region    ' Columns

#Region "Properties"

    ''' <summary>
    ''' Reports whether the ActionFilter getter has ever been read on this service instance. It only
    ''' returns the stored Boolean, so checking it never constructs the silo object. That makes it
    ''' usable in code that must not trigger a database-credential lookup or object creation just to
    ''' ask the question. It stays False until the first ActionFilter read completes its
    ''' construction step.
    ''' </summary>
    Public ReadOnly Property ActionFilter_IsInstantiated As Boolean
        Get
            Return _actionFilter_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazy getter that the other silo properties below all mirror. Trace of three reads: the first
    ''' finds _actionFilter as Nothing, builds one API from the current credentials, sets the flag
    ''' and returns it. The second and third skip the constructor, set the flag again and return
    ''' that same object. So callers share one instance per service, and any state the API object
    ''' keeps is shared too.
    ''' </summary>
    Public ReadOnly Property ActionFilter As Silos.ActionFilter.API
        Get
            ' The Nothing test is the only guard against rebuilding. Once the field holds an
            ' object it is never replaced here, so a later change to DBConnection.AppDbCredentials
            ' does not reach an ActionFilter object that already exists.
            If _actionFilter Is Nothing Then
                ' DBConnection.AppDbCredentials is read only on this first-access path. If the
                ' constructor throws, the assignment never happens and the flag line below is
                ' never reached. The field stays Nothing and the flag stays False, so the next
                ' read simply tries construction again.
                _actionFilter = New Silos.ActionFilter.API(DBConnection.AppDbCredentials)
            End If
            ' Sits after the If block, so it runs on every read, not just the first. Setting True
            ' when it is already True changes nothing, which keeps the flag equal to "the getter
            ' has completed a read at least once".
            _actionFilter_IsInstantiated = True
            Return _actionFilter
        End Get
    End Property

    ''' <summary>
    ''' Independent of the ActionFilter flag: reading ActionFilter leaves this False, and it only
    ''' becomes True through the ActionPriority getter below.
    ''' </summary>
    Public ReadOnly Property ActionPriority_IsInstantiated As Boolean
        Get
            Return _actionPriority_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same build-once pattern with its own backing field. An ActionPriority API and an
    ''' ActionFilter API are therefore two distinct objects, even though both are constructed from
    ''' the same credentials source.
    ''' </summary>
    Public ReadOnly Property ActionPriority As Silos.ActionPriority.API
        Get
            If _actionPriority Is Nothing Then
                _actionPriority = New Silos.ActionPriority.API(DBConnection.AppDbCredentials)
            End If
            _actionPriority_IsInstantiated = True
            Return _actionPriority
        End Get
    End Property


    ''' <summary>
    ''' Pure read of the Address flag. Because the getters set their flag after construction
    ''' succeeds, a True here also means _address holds a non-Nothing object.
    ''' </summary>
    Public ReadOnly Property Address_IsInstantiated As Boolean
        Get
            Return _address_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read constructs the Address API and caches it in _address. Every later read returns
    ''' that cached reference without touching DBConnection again.
    ''' </summary>
    Public ReadOnly Property Address As Silos.Address.API
        Get
            If _address Is Nothing Then
                _address = New Silos.Address.API(DBConnection.AppDbCredentials)
            End If
            _address_IsInstantiated = True
            Return _address
        End Get
    End Property

    ''' <summary>
    ''' Tracks only the Address_Copy getter. Reading Address above does not set it, even though the
    ''' names share a prefix.
    ''' </summary>
    Public ReadOnly Property Address_Copy_IsInstantiated As Boolean
        Get
            Return _address_Copy_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Address_Copy has its own API type and its own field. Building it leaves _address and its
    ''' flag untouched, and the reverse also holds.
    ''' </summary>
    Public ReadOnly Property Address_Copy As Silos.Address_Copy.API
        Get
            If _address_Copy Is Nothing Then
                _address_Copy = New Silos.Address_Copy.API(DBConnection.AppDbCredentials)
            End If
            _address_Copy_IsInstantiated = True
            Return _address_Copy
        End Get
    End Property

    ''' <summary>
    ''' Flag for the Address_DeleteOrphans getter. Reading it has no side effects.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans_IsInstantiated As Boolean
        Get
            Return _address_DeleteOrphans_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Whatever work this silo's API does, it happens only when a method on the returned object is
    ''' called. This getter itself only builds the object and sets the flag.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans As Silos.Address_DeleteOrphans.API
        Get
            If _address_DeleteOrphans Is Nothing Then
                _address_DeleteOrphans = New Silos.Address_DeleteOrphans.API(DBConnection.AppDbCredentials)
            End If
            _address_DeleteOrphans_IsInstantiated = True
            Return _address_DeleteOrphans
        End Get
    End Property

    ''' <summary>
    ''' Becomes True only after Address_List has been read at least once.
    ''' </summary>
    Public ReadOnly Property Address_List_IsInstantiated As Boolean
        Get
            Return _address_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the Address_List API. Two reads yield the same instance, so callers must not
    ''' assume they get a fresh object each time.
    ''' </summary>
    Public ReadOnly Property Address_List As Silos.Address_List.API
        Get
            If _address_List Is Nothing Then
                _address_List = New Silos.Address_List.API(DBConnection.AppDbCredentials)
            End If
            _address_List_IsInstantiated = True
            Return _address_List
        End Get
    End Property

    ''' <summary>
    ''' Flag paired with Address_SaleOrderDelivery, spelled "Sale", which is a different property
    ''' from the "Sales" one further down.
    ''' </summary>
    Public ReadOnly Property Address_SaleOrderDelivery_IsInstantiated As Boolean
        Get
            Return _address_SaleOrderDelivery_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Address_SaleOrderDelivery and Address_SalesOrderDelivery differ only by one letter but use
    ''' different API types and fields. Choosing one never builds or flags the other, so check the
    ''' exact spelling when changing callers.
    ''' </summary>
    Public ReadOnly Property Address_SaleOrderDelivery As Silos.Address_SaleOrderDelivery.API
        Get
            If _address_SaleOrderDelivery Is Nothing Then
                _address_SaleOrderDelivery = New Silos.Address_SaleOrderDelivery.API(DBConnection.AppDbCredentials)
            End If
            _address_SaleOrderDelivery_IsInstantiated = True
            Return _address_SaleOrderDelivery
        End Get
    End Property

    ''' <summary>
    ''' Flag for the "Sale" spelling of the invoice-address silo. It stays independent of the
    ''' "Sales" spelling flag.
    ''' </summary>
    Public ReadOnly Property Address_SaleOrderInvoice_IsInstantiated As Boolean
        Get
            Return _address_SaleOrderInvoice_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds Address_SaleOrderInvoice on first read. It is distinct from
    ''' Address_SalesOrderInvoice, with a separate field, type and flag.
    ''' </summary>
    Public ReadOnly Property Address_SaleOrderInvoice As Silos.Address_SaleOrderInvoice.API
        Get
            If _address_SaleOrderInvoice Is Nothing Then
                _address_SaleOrderInvoice = New Silos.Address_SaleOrderInvoice.API(DBConnection.AppDbCredentials)
            End If
            _address_SaleOrderInvoice_IsInstantiated = True
            Return _address_SaleOrderInvoice
        End Get
    End Property

    ''' <summary>
    ''' Flag for Address_SalesOrderDelivery. It is set by that getter only, not by the similarly
    ''' named "Sale" variant.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderDelivery_IsInstantiated As Boolean
        Get
            Return _address_SalesOrderDelivery_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read creates the Address_SalesOrderDelivery API from the current credentials. Later
    ''' reads return the cached object.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderDelivery As Silos.Address_SalesOrderDelivery.API
        Get
            If _address_SalesOrderDelivery Is Nothing Then
                _address_SalesOrderDelivery = New Silos.Address_SalesOrderDelivery.API(DBConnection.AppDbCredentials)
            End If
            _address_SalesOrderDelivery_IsInstantiated = True
            Return _address_SalesOrderDelivery
        End Get
    End Property

    ''' <summary>
    ''' Reports whether Address_SalesOrderDeliveryList has been read. The single-item
    ''' Address_SalesOrderDelivery silo does not affect it.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderDeliveryList_IsInstantiated As Boolean
        Get
            Return _address_SalesOrderDeliveryList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' List variant with its own API type and field. Reading it does not construct
    ''' Address_SalesOrderDelivery.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderDeliveryList As Silos.Address_SalesOrderDeliveryList.API
        Get
            If _address_SalesOrderDeliveryList Is Nothing Then
                _address_SalesOrderDeliveryList = New Silos.Address_SalesOrderDeliveryList.API(DBConnection.AppDbCredentials)
            End If
            _address_SalesOrderDeliveryList_IsInstantiated = True
            Return _address_SalesOrderDeliveryList
        End Get
    End Property

    ''' <summary>
    ''' Pure read of the Address_SalesOrderInvoice flag.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderInvoice_IsInstantiated As Boolean
        Get
            Return _address_SalesOrderInvoice_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed once per service instance. If the constructor fails, _address_SalesOrderInvoice
    ''' stays Nothing and the flag stays False until a later read succeeds.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderInvoice As Silos.Address_SalesOrderInvoice.API
        Get
            If _address_SalesOrderInvoice Is Nothing Then
                _address_SalesOrderInvoice = New Silos.Address_SalesOrderInvoice.API(DBConnection.AppDbCredentials)
            End If
            _address_SalesOrderInvoice_IsInstantiated = True
            Return _address_SalesOrderInvoice
        End Get
    End Property

    ''' <summary>
    ''' Flag for the invoice-address list silo.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderInvoiceList_IsInstantiated As Boolean
        Get
            Return _address_SalesOrderInvoiceList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds Address_SalesOrderInvoiceList and caches it. Repeated reads reuse it.
    ''' </summary>
    Public ReadOnly Property Address_SalesOrderInvoiceList As Silos.Address_SalesOrderInvoiceList.API
        Get
            If _address_SalesOrderInvoiceList Is Nothing Then
                _address_SalesOrderInvoiceList = New Silos.Address_SalesOrderInvoiceList.API(DBConnection.AppDbCredentials)
            End If
            _address_SalesOrderInvoiceList_IsInstantiated = True
            Return _address_SalesOrderInvoiceList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether BondedPickList has been read. The many BondedPickList_ variants below each
    ''' keep their own flag.
    ''' </summary>
    Public ReadOnly Property BondedPickList_IsInstantiated As Boolean
        Get
            Return _bondedPickList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the base BondedPickList API once. None of the BondedPickList_ properties that follow
    ''' reuse this object, and each constructs its own.
    ''' </summary>
    Public ReadOnly Property BondedPickList As Silos.BondedPickList.API
        Get
            If _bondedPickList Is Nothing Then
                _bondedPickList = New Silos.BondedPickList.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_IsInstantiated = True
            Return _bondedPickList
        End Get
    End Property

    ''' <summary>
    ''' Set only by the BondedPickList_ClientBondedRedemption getter.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientBondedRedemption_IsInstantiated As Boolean
        Get
            Return _bondedPickList_ClientBondedRedemption_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Separate API type and field from BondedPickList. Reading this silo leaves _bondedPickList
    ''' Nothing if it has not been read yet.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientBondedRedemption As Silos.BondedPickList_ClientBondedRedemption.API
        Get
            If _bondedPickList_ClientBondedRedemption Is Nothing Then
                _bondedPickList_ClientBondedRedemption = New Silos.BondedPickList_ClientBondedRedemption.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_ClientBondedRedemption_IsInstantiated = True
            Return _bondedPickList_ClientBondedRedemption
        End Get
    End Property

    ''' <summary>
    ''' Flag for the ClientBondedTransfer pick-list silo.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientBondedTransfer_IsInstantiated As Boolean
        Get
            Return _bondedPickList_ClientBondedTransfer_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read builds BondedPickList_ClientBondedTransfer from the credentials. Later reads
    ''' return the same object.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientBondedTransfer As Silos.BondedPickList_ClientBondedTransfer.API
        Get
            If _bondedPickList_ClientBondedTransfer Is Nothing Then
                _bondedPickList_ClientBondedTransfer = New Silos.BondedPickList_ClientBondedTransfer.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_ClientBondedTransfer_IsInstantiated = True
            Return _bondedPickList_ClientBondedTransfer
        End Get
    End Property

    ''' <summary>
    ''' Flag for the ClientDutyOnlySale pick-list silo. Reading it creates nothing.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientDutyOnlySale_IsInstantiated As Boolean
        Get
            Return _bondedPickList_ClientDutyOnlySale_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed. A failed constructor leaves both the field and the flag unchanged, so
    ''' the next read tries again.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientDutyOnlySale As Silos.BondedPickList_ClientDutyOnlySale.API
        Get
            If _bondedPickList_ClientDutyOnlySale Is Nothing Then
                _bondedPickList_ClientDutyOnlySale = New Silos.BondedPickList_ClientDutyOnlySale.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_ClientDutyOnlySale_IsInstantiated = True
            Return _bondedPickList_ClientDutyOnlySale
        End Get
    End Property

    ''' <summary>
    ''' Flag for the ClientDutyPaidRedemption pick-list silo.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientDutyPaidRedemption_IsInstantiated As Boolean
        Get
            Return _bondedPickList_ClientDutyPaidRedemption_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds BondedPickList_ClientDutyPaidRedemption on first access and caches it.
    ''' </summary>
    Public ReadOnly Property BondedPickList_ClientDutyPaidRedemption As Silos.BondedPickList_ClientDutyPaidRedemption.API
        Get
            If _bondedPickList_ClientDutyPaidRedemption Is Nothing Then
                _bondedPickList_ClientDutyPaidRedemption = New Silos.BondedPickList_ClientDutyPaidRedemption.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_ClientDutyPaidRedemption_IsInstantiated = True
            Return _bondedPickList_ClientDutyPaidRedemption
        End Get
    End Property

    ''' <summary>
    ''' True once BondedPickList_List has been read. It is unrelated to the BondedPickList flag.
    ''' </summary>
    Public ReadOnly Property BondedPickList_List_IsInstantiated As Boolean
        Get
            Return _bondedPickList_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' List silo for pick lists, cached separately from the base BondedPickList object.
    ''' </summary>
    Public ReadOnly Property BondedPickList_List As Silos.BondedPickList_List.API
        Get
            If _bondedPickList_List Is Nothing Then
                _bondedPickList_List = New Silos.BondedPickList_List.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_List_IsInstantiated = True
            Return _bondedPickList_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for the OurBondedTransfer pick-list silo.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurBondedTransfer_IsInstantiated As Boolean
        Get
            Return _bondedPickList_OurBondedTransfer_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Build-once getter. Every caller after the first receives the same
    ''' BondedPickList_OurBondedTransfer instance.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurBondedTransfer As Silos.BondedPickList_OurBondedTransfer.API
        Get
            If _bondedPickList_OurBondedTransfer Is Nothing Then
                _bondedPickList_OurBondedTransfer = New Silos.BondedPickList_OurBondedTransfer.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_OurBondedTransfer_IsInstantiated = True
            Return _bondedPickList_OurBondedTransfer
        End Get
    End Property

    ''' <summary>
    ''' Flag for the OurBottling pick-list silo.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurBottling_IsInstantiated As Boolean
        Get
            Return _bondedPickList_OurBottling_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates BondedPickList_OurBottling. The flag is set on every read, including reads
    ''' that only return the cached object.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurBottling As Silos.BondedPickList_OurBottling.API
        Get
            If _bondedPickList_OurBottling Is Nothing Then
                _bondedPickList_OurBottling = New Silos.BondedPickList_OurBottling.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_OurBottling_IsInstantiated = True
            Return _bondedPickList_OurBottling
        End Get
    End Property

    ''' <summary>
    ''' Flag for the OurDutyOnlyPurchase pick-list silo.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurDutyOnlyPurchase_IsInstantiated As Boolean
        Get
            Return _bondedPickList_OurDutyOnlyPurchase_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed from DBConnection.AppDbCredentials only when _bondedPickList_OurDutyOnlyPurchase
    ''' is still Nothing.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurDutyOnlyPurchase As Silos.BondedPickList_OurDutyOnlyPurchase.API
        Get
            If _bondedPickList_OurDutyOnlyPurchase Is Nothing Then
                _bondedPickList_OurDutyOnlyPurchase = New Silos.BondedPickList_OurDutyOnlyPurchase.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_OurDutyOnlyPurchase_IsInstantiated = True
            Return _bondedPickList_OurDutyOnlyPurchase
        End Get
    End Property

    ''' <summary>
    ''' Flag for the OurDutyPaidRedemption pick-list silo.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurDutyPaidRedemption_IsInstantiated As Boolean
        Get
            Return _bondedPickList_OurDutyPaidRedemption_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Caches one BondedPickList_OurDutyPaidRedemption API for the life of the service instance.
    ''' </summary>
    Public ReadOnly Property BondedPickList_OurDutyPaidRedemption As Silos.BondedPickList_OurDutyPaidRedemption.API
        Get
            If _bondedPickList_OurDutyPaidRedemption Is Nothing Then
                _bondedPickList_OurDutyPaidRedemption = New Silos.BondedPickList_OurDutyPaidRedemption.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickList_OurDutyPaidRedemption_IsInstantiated = True
            Return _bondedPickList_OurDutyPaidRedemption
        End Get
    End Property

    ''' <summary>
    ''' Flag for the pick-list item silo. It is separate from the pick-list flags above.
    ''' </summary>
    Public ReadOnly Property BondedPickListItem_IsInstantiated As Boolean
        Get
            Return _bondedPickListItem_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds BondedPickListItem on first read. Later reads reuse that object.
    ''' </summary>
    Public ReadOnly Property BondedPickListItem As Silos.BondedPickListItem.API
        Get
            If _bondedPickListItem Is Nothing Then
                _bondedPickListItem = New Silos.BondedPickListItem.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickListItem_IsInstantiated = True
            Return _bondedPickListItem
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedPickListItem_List.
    ''' </summary>
    Public ReadOnly Property BondedPickListItem_List_IsInstantiated As Boolean
        Get
            Return _bondedPickListItem_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Item-list silo with its own field, so reading it does not build BondedPickListItem.
    ''' </summary>
    Public ReadOnly Property BondedPickListItem_List As Silos.BondedPickListItem_List.API
        Get
            If _bondedPickListItem_List Is Nothing Then
                _bondedPickListItem_List = New Silos.BondedPickListItem_List.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickListItem_List_IsInstantiated = True
            Return _bondedPickListItem_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for the pick-list type silo.
    ''' </summary>
    Public ReadOnly Property BondedPickListType_IsInstantiated As Boolean
        Get
            Return _bondedPickListType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazy BondedPickListType API, created at most once per successful construction.
    ''' </summary>
    Public ReadOnly Property BondedPickListType As Silos.BondedPickListType.API
        Get
            If _bondedPickListType Is Nothing Then
                _bondedPickListType = New Silos.BondedPickListType.API(DBConnection.AppDbCredentials)
            End If
            _bondedPickListType_IsInstantiated = True
            Return _bondedPickListType
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStock_Multi.
    ''' </summary>
    Public ReadOnly Property BondedStock_Multi_IsInstantiated As Boolean
        Get
            Return _bondedStock_Multi_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read creates the BondedStock_Multi API. After that the cached reference is returned
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property BondedStock_Multi As Silos.BondedStock_Multi.API
        Get
            If _bondedStock_Multi Is Nothing Then
                _bondedStock_Multi = New Silos.BondedStock_Multi.API(DBConnection.AppDbCredentials)
            End If
            _bondedStock_Multi_IsInstantiated = True
            Return _bondedStock_Multi
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockPurchaseDetails.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseDetails_IsInstantiated As Boolean
        Get
            Return _bondedStockPurchaseDetails_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once from the credentials. The duty-details and summary silos below keep separate
    ''' objects.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseDetails As Silos.BondedStockPurchaseDetails.API
        Get
            If _bondedStockPurchaseDetails Is Nothing Then
                _bondedStockPurchaseDetails = New Silos.BondedStockPurchaseDetails.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockPurchaseDetails_IsInstantiated = True
            Return _bondedStockPurchaseDetails
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockPurchaseDutyDetails.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseDutyDetails_IsInstantiated As Boolean
        Get
            Return _bondedStockPurchaseDutyDetails_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed and cached. Reading it does not touch BondedStockPurchaseDetails.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseDutyDetails As Silos.BondedStockPurchaseDutyDetails.API
        Get
            If _bondedStockPurchaseDutyDetails Is Nothing Then
                _bondedStockPurchaseDutyDetails = New Silos.BondedStockPurchaseDutyDetails.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockPurchaseDutyDetails_IsInstantiated = True
            Return _bondedStockPurchaseDutyDetails
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockPurchaseSummary.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseSummary_IsInstantiated As Boolean
        Get
            Return _bondedStockPurchaseSummary_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Caches the purchase-summary API. Its _Search variant below is a different object.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseSummary As Silos.BondedStockPurchaseSummary.API
        Get
            If _bondedStockPurchaseSummary Is Nothing Then
                _bondedStockPurchaseSummary = New Silos.BondedStockPurchaseSummary.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockPurchaseSummary_IsInstantiated = True
            Return _bondedStockPurchaseSummary
        End Get
    End Property

    ''' <summary>
    ''' Flag for the purchase-summary search silo.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseSummary_Search_IsInstantiated As Boolean
        Get
            Return _bondedStockPurchaseSummary_Search_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds BondedStockPurchaseSummary_Search on first read. It is independent of the
    ''' BondedStockPurchaseSummary instance.
    ''' </summary>
    Public ReadOnly Property BondedStockPurchaseSummary_Search As Silos.BondedStockPurchaseSummary_Search.API
        Get
            If _bondedStockPurchaseSummary_Search Is Nothing Then
                _bondedStockPurchaseSummary_Search = New Silos.BondedStockPurchaseSummary_Search.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockPurchaseSummary_Search_IsInstantiated = True
            Return _bondedStockPurchaseSummary_Search
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockSaleDetails.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleDetails_IsInstantiated As Boolean
        Get
            Return _bondedStockSaleDetails_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read constructs the sale-details API. Later reads return the cached one.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleDetails As Silos.BondedStockSaleDetails.API
        Get
            If _bondedStockSaleDetails Is Nothing Then
                _bondedStockSaleDetails = New Silos.BondedStockSaleDetails.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockSaleDetails_IsInstantiated = True
            Return _bondedStockSaleDetails
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockSaleDutyDetails.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleDutyDetails_IsInstantiated As Boolean
        Get
            Return _bondedStockSaleDutyDetails_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Separate cached object from BondedStockSaleDetails, with its own flag.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleDutyDetails As Silos.BondedStockSaleDutyDetails.API
        Get
            If _bondedStockSaleDutyDetails Is Nothing Then
                _bondedStockSaleDutyDetails = New Silos.BondedStockSaleDutyDetails.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockSaleDutyDetails_IsInstantiated = True
            Return _bondedStockSaleDutyDetails
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockSaleSummary.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary_IsInstantiated As Boolean
        Get
            Return _bondedStockSaleSummary_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Base sale-summary silo. Its _List, _Populate and _Search variants below each hold their own
    ''' instance.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary As Silos.BondedStockSaleSummary.API
        Get
            If _bondedStockSaleSummary Is Nothing Then
                _bondedStockSaleSummary = New Silos.BondedStockSaleSummary.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockSaleSummary_IsInstantiated = True
            Return _bondedStockSaleSummary
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockSaleSummary_List.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary_List_IsInstantiated As Boolean
        Get
            Return _bondedStockSaleSummary_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the sale-summary list API. It does not construct BondedStockSaleSummary.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary_List As Silos.BondedStockSaleSummary_List.API
        Get
            If _bondedStockSaleSummary_List Is Nothing Then
                _bondedStockSaleSummary_List = New Silos.BondedStockSaleSummary_List.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockSaleSummary_List_IsInstantiated = True
            Return _bondedStockSaleSummary_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockSaleSummary_Populate. Reading it does not run anything on that silo.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary_Populate_IsInstantiated As Boolean
        Get
            Return _bondedStockSaleSummary_Populate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Only builds and caches the Populate API object. Any populate work happens when callers
    ''' invoke methods on the returned instance.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary_Populate As Silos.BondedStockSaleSummary_Populate.API
        Get
            If _bondedStockSaleSummary_Populate Is Nothing Then
                _bondedStockSaleSummary_Populate = New Silos.BondedStockSaleSummary_Populate.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockSaleSummary_Populate_IsInstantiated = True
            Return _bondedStockSaleSummary_Populate
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockSaleSummary_Search.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary_Search_IsInstantiated As Boolean
        Get
            Return _bondedStockSaleSummary_Search_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Build-once getter for the sale-summary search API.
    ''' </summary>
    Public ReadOnly Property BondedStockSaleSummary_Search As Silos.BondedStockSaleSummary_Search.API
        Get
            If _bondedStockSaleSummary_Search Is Nothing Then
                _bondedStockSaleSummary_Search = New Silos.BondedStockSaleSummary_Search.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockSaleSummary_Search_IsInstantiated = True
            Return _bondedStockSaleSummary_Search
        End Get
    End Property

    ''' <summary>
    ''' Flag for BondedStockSummary.
    ''' </summary>
    Public ReadOnly Property BondedStockSummary_IsInstantiated As Boolean
        Get
            Return _bondedStockSummary_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Caches a single BondedStockSummary API per service instance.
    ''' </summary>
    Public ReadOnly Property BondedStockSummary As Silos.BondedStockSummary.API
        Get
            If _bondedStockSummary Is Nothing Then
                _bondedStockSummary = New Silos.BondedStockSummary.API(DBConnection.AppDbCredentials)
            End If
            _bondedStockSummary_IsInstantiated = True
            Return _bondedStockSummary
        End Get
    End Property

    ''' <summary>
    ''' Flag for BrokingBondedStock.
    ''' </summary>
    Public ReadOnly Property BrokingBondedStock_IsInstantiated As Boolean
        Get
            Return _brokingBondedStock_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read builds BrokingBondedStock. The _CalcStockQty silo below is built separately.
    ''' </summary>
    Public ReadOnly Property BrokingBondedStock As Silos.BrokingBondedStock.API
        Get
            If _brokingBondedStock Is Nothing Then
                _brokingBondedStock = New Silos.BrokingBondedStock.API(DBConnection.AppDbCredentials)
            End If
            _brokingBondedStock_IsInstantiated = True
            Return _brokingBondedStock
        End Get
    End Property

    ''' <summary>
    ''' Flag for BrokingBondedStock_CalcStockQty.
    ''' </summary>
    Public ReadOnly Property BrokingBondedStock_CalcStockQty_IsInstantiated As Boolean
        Get
            Return _brokingBondedStock_CalcStockQty_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructing this object does no calculation by itself. It is only created, cached and
    ''' returned.
    ''' </summary>
    Public ReadOnly Property BrokingBondedStock_CalcStockQty As Silos.BrokingBondedStock_CalcStockQty.API
        Get
            If _brokingBondedStock_CalcStockQty Is Nothing Then
                _brokingBondedStock_CalcStockQty = New Silos.BrokingBondedStock_CalcStockQty.API(DBConnection.AppDbCredentials)
            End If
            _brokingBondedStock_CalcStockQty_IsInstantiated = True
            Return _brokingBondedStock_CalcStockQty
        End Get
    End Property

    ''' <summary>
    ''' Flag for BrokingClientPrice. It is separate from the ClientPrice flags further down.
    ''' </summary>
    Public ReadOnly Property BrokingClientPrice_IsInstantiated As Boolean
        Get
            Return _brokingClientPrice_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the BrokingClientPrice API, which is distinct from the ClientPrice silo.
    ''' </summary>
    Public ReadOnly Property BrokingClientPrice As Silos.BrokingClientPrice.API
        Get
            If _brokingClientPrice Is Nothing Then
                _brokingClientPrice = New Silos.BrokingClientPrice.API(DBConnection.AppDbCredentials)
            End If
            _brokingClientPrice_IsInstantiated = True
            Return _brokingClientPrice
        End Get
    End Property

    ''' <summary>
    ''' Flag for BrokingStock_CombinedList.
    ''' </summary>
    Public ReadOnly Property BrokingStock_CombinedList_IsInstantiated As Boolean
        Get
            Return _brokingStock_CombinedList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Build-once getter. Later reads return the same combined-list API object.
    ''' </summary>
    Public ReadOnly Property BrokingStock_CombinedList As Silos.BrokingStock_CombinedList.API
        Get
            If _brokingStock_CombinedList Is Nothing Then
                _brokingStock_CombinedList = New Silos.BrokingStock_CombinedList.API(DBConnection.AppDbCredentials)
            End If
            _brokingStock_CombinedList_IsInstantiated = True
            Return _brokingStock_CombinedList
        End Get
    End Property

    ''' <summary>
    ''' Flag for ChildRegion_Refresh. Reading it triggers no refresh.
    ''' </summary>
    Public ReadOnly Property ChildRegion_Refresh_IsInstantiated As Boolean
        Get
            Return _childRegion_Refresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Only constructs and caches the API. Nothing is refreshed until a method is called on the
    ''' returned object.
    ''' </summary>
    Public ReadOnly Property ChildRegion_Refresh As Silos.ChildRegion_Refresh.API
        Get
            If _childRegion_Refresh Is Nothing Then
                _childRegion_Refresh = New Silos.ChildRegion_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _childRegion_Refresh_IsInstantiated = True
            Return _childRegion_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Flag for the base Client silo. It is independent of the Client_ variants.
    ''' </summary>
    Public ReadOnly Property Client_IsInstantiated As Boolean
        Get
            Return _client_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Trace for three reads: one Client API is constructed, the flag is written True three times,
    ''' and all three callers get the same reference.
    ''' </summary>
    Public ReadOnly Property Client As Silos.Client.API
        Get
            If _client Is Nothing Then
                _client = New Silos.Client.API(DBConnection.AppDbCredentials)
            End If
            _client_IsInstantiated = True
            Return _client
        End Get
    End Property

    ''' <summary>
    ''' Flag for Client_Add.
    ''' </summary>
    Public ReadOnly Property Client_Add_IsInstantiated As Boolean
        Get
            Return _client_Add_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the Client_Add API. It does not construct or flag Client.
    ''' </summary>
    Public ReadOnly Property Client_Add As Silos.Client_Add.API
        Get
            If _client_Add Is Nothing Then
                _client_Add = New Silos.Client_Add.API(DBConnection.AppDbCredentials)
            End If
            _client_Add_IsInstantiated = True
            Return _client_Add
        End Get
    End Property

    ''' <summary>
    ''' Flag for Client_CalcBalance.
    ''' </summary>
    Public ReadOnly Property Client_CalcBalance_IsInstantiated As Boolean
        Get
            Return _client_CalcBalance_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Building this object computes nothing. It is created once and returned on every read.
    ''' </summary>
    Public ReadOnly Property Client_CalcBalance As Silos.Client_CalcBalance.API
        Get
            If _client_CalcBalance Is Nothing Then
                _client_CalcBalance = New Silos.Client_CalcBalance.API(DBConnection.AppDbCredentials)
            End If
            _client_CalcBalance_IsInstantiated = True
            Return _client_CalcBalance
        End Get
    End Property

    ''' <summary>
    ''' Flag for Client_DirectDebitList.
    ''' </summary>
    Public ReadOnly Property Client_DirectDebitList_IsInstantiated As Boolean
        Get
            Return _client_DirectDebitList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read constructs the direct-debit list API from the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property Client_DirectDebitList As Silos.Client_DirectDebitList.API
        Get
            If _client_DirectDebitList Is Nothing Then
                _client_DirectDebitList = New Silos.Client_DirectDebitList.API(DBConnection.AppDbCredentials)
            End If
            _client_DirectDebitList_IsInstantiated = True
            Return _client_DirectDebitList
        End Get
    End Property

    ''' <summary>
    ''' Flag for Client_List.
    ''' </summary>
    Public ReadOnly Property Client_List_IsInstantiated As Boolean
        Get
            Return _client_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Caches the Client_List API. Client_SimpleList below is a different object.
    ''' </summary>
    Public ReadOnly Property Client_List As Silos.Client_List.API
        Get
            If _client_List Is Nothing Then
                _client_List = New Silos.Client_List.API(DBConnection.AppDbCredentials)
            End If
            _client_List_IsInstantiated = True
            Return _client_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for Client_Search.
    ''' </summary>
    Public ReadOnly Property Client_Search_IsInstantiated As Boolean
        Get
            Return _client_Search_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Build-once getter for Client_Search, with its own field and flag.
    ''' </summary>
    Public ReadOnly Property Client_Search As Silos.Client_Search.API
        Get
            If _client_Search Is Nothing Then
                _client_Search = New Silos.Client_Search.API(DBConnection.AppDbCredentials)
            End If
            _client_Search_IsInstantiated = True
            Return _client_Search
        End Get
    End Property

    ''' <summary>
    ''' Flag for Client_SimpleList.
    ''' </summary>
    Public ReadOnly Property Client_SimpleList_IsInstantiated As Boolean
        Get
            Return _client_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates Client_SimpleList. It is unrelated to the Client_List instance.
    ''' </summary>
    Public ReadOnly Property Client_SimpleList As Silos.Client_SimpleList.API
        Get
            If _client_SimpleList Is Nothing Then
                _client_SimpleList = New Silos.Client_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _client_SimpleList_IsInstantiated = True
            Return _client_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for Client_WooCommerce.
    ''' </summary>
    Public ReadOnly Property Client_WooCommerce_IsInstantiated As Boolean
        Get
            Return _client_WooCommerce_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the Client_WooCommerce API with the same database credentials as every other silo
    ''' here, then caches it.
    ''' </summary>
    Public ReadOnly Property Client_WooCommerce As Silos.Client_WooCommerce.API
        Get
            If _client_WooCommerce Is Nothing Then
                _client_WooCommerce = New Silos.Client_WooCommerce.API(DBConnection.AppDbCredentials)
            End If
            _client_WooCommerce_IsInstantiated = True
            Return _client_WooCommerce
        End Get
    End Property

    ''' <summary>
    ''' Flag for ClientInvoiceSummary.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceSummary_IsInstantiated As Boolean
        Get
            Return _clientInvoiceSummary_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read constructs the invoice-summary API. The MarkAsSent silo below is separate.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceSummary As Silos.ClientInvoiceSummary.API
        Get
            If _clientInvoiceSummary Is Nothing Then
                _clientInvoiceSummary = New Silos.ClientInvoiceSummary.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceSummary_IsInstantiated = True
            Return _clientInvoiceSummary
        End Get
    End Property

    ''' <summary>
    ''' Flag for ClientInvoiceSummary_MarkAsSent. Reading it marks nothing.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceSummary_MarkAsSent_IsInstantiated As Boolean
        Get
            Return _clientInvoiceSummary_MarkAsSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Only creates and caches the API object. No record changes until its methods are called.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceSummary_MarkAsSent As Silos.ClientInvoiceSummary_MarkAsSent.API
        Get
            If _clientInvoiceSummary_MarkAsSent Is Nothing Then
                _clientInvoiceSummary_MarkAsSent = New Silos.ClientInvoiceSummary_MarkAsSent.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceSummary_MarkAsSent_IsInstantiated = True
            Return _clientInvoiceSummary_MarkAsSent
        End Get
    End Property

    ''' <summary>
    ''' Flag for the base ClientPrice silo.
    ''' </summary>
    Public ReadOnly Property ClientPrice_IsInstantiated As Boolean
        Get
            Return _clientPrice_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Caches one ClientPrice API. The _DaysSinceLastSale, _Insert and _List variants each build
    ''' their own.
    ''' </summary>
    Public ReadOnly Property ClientPrice As Silos.ClientPrice.API
        Get
            If _clientPrice Is Nothing Then
                _clientPrice = New Silos.ClientPrice.API(DBConnection.AppDbCredentials)
            End If
            _clientPrice_IsInstantiated = True
            Return _clientPrice
        End Get
    End Property

    ''' <summary>
    ''' Flag for ClientPrice_DaysSinceLastSale.
    ''' </summary>
    Public ReadOnly Property ClientPrice_DaysSinceLastSale_IsInstantiated As Boolean
        Get
            Return _clientPrice_DaysSinceLastSale_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed. Once the field is assigned, repeated reads always return that object.
    ''' </summary>
    Public ReadOnly Property ClientPrice_DaysSinceLastSale As Silos.ClientPrice_DaysSinceLastSale.API
        Get
            If _clientPrice_DaysSinceLastSale Is Nothing Then
                _clientPrice_DaysSinceLastSale = New Silos.ClientPrice_DaysSinceLastSale.API(DBConnection.AppDbCredentials)
            End If
            _clientPrice_DaysSinceLastSale_IsInstantiated = True
            Return _clientPrice_DaysSinceLastSale
        End Get
    End Property

    ''' <summary>
    ''' Flag for ClientPrice_Insert.
    ''' </summary>
    Public ReadOnly Property ClientPrice_Insert_IsInstantiated As Boolean
        Get
            Return _clientPrice_Insert_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Building this API inserts nothing. Inserts happen only through calls on the returned
    ''' instance.
    ''' </summary>
    Public ReadOnly Property ClientPrice_Insert As Silos.ClientPrice_Insert.API
        Get
            If _clientPrice_Insert Is Nothing Then
                _clientPrice_Insert = New Silos.ClientPrice_Insert.API(DBConnection.AppDbCredentials)
            End If
            _clientPrice_Insert_IsInstantiated = True
            Return _clientPrice_Insert
        End Get
    End Property

    ''' <summary>
    ''' Flag for ClientPrice_List.
    ''' </summary>
    Public ReadOnly Property ClientPrice_List_IsInstantiated As Boolean
        Get
            Return _clientPrice_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Build-once getter for the client price list API.
    ''' </summary>
    Public ReadOnly Property ClientPrice_List As Silos.ClientPrice_List.API
        Get
            If _clientPrice_List Is Nothing Then
                _clientPrice_List = New Silos.ClientPrice_List.API(DBConnection.AppDbCredentials)
            End If
            _clientPrice_List_IsInstantiated = True
            Return _clientPrice_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for ClientPriceGroup.
    ''' </summary>
    Public ReadOnly Property ClientPriceGroup_IsInstantiated As Boolean
        Get
            Return _clientPriceGroup_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the ClientPriceGroup API on first read. ClientPriceGroupPrice below is a separate
    ''' object.
    ''' </summary>
    Public ReadOnly Property ClientPriceGroup As Silos.ClientPriceGroup.API
        Get
            If _clientPriceGroup Is Nothing Then
                _clientPriceGroup = New Silos.ClientPriceGroup.API(DBConnection.AppDbCredentials)
            End If
            _clientPriceGroup_IsInstantiated = True
            Return _clientPriceGroup
        End Get
    End Property

    ''' <summary>
    ''' Flag for ClientPriceGroupPrice.
    ''' </summary>
    Public ReadOnly Property ClientPriceGroupPrice_IsInstantiated As Boolean
        Get
            Return _clientPriceGroupPrice_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds and caches ClientPriceGroupPrice. It leaves ClientPriceGroup and its flag
    ''' untouched.
    ''' </summary>
    Public ReadOnly Property ClientPriceGroupPrice As Silos.ClientPriceGroupPrice.API
        Get
            If _clientPriceGroupPrice Is Nothing Then
                _clientPriceGroupPrice = New Silos.ClientPriceGroupPrice.API(DBConnection.AppDbCredentials)
            End If
            _clientPriceGroupPrice_IsInstantiated = True
            Return _clientPriceGroupPrice
        End Get
    End Property

    ''' <summary>
    ''' Returns _clientReceipt_IsInstantiated as stored, with no side effect. A VB Boolean field
    ''' reads False until some code assigns it True.
    ''' </summary>
    Public ReadOnly Property ClientReceipt_IsInstantiated As Boolean
        Get
            Return _clientReceipt_IsInstantiated
        End Get
    End Property

#End Region    ' Properties
End Class
End Namespace
