' Exposes a long run of database access objects on AppDBService, each built on first use and then
' reused by later reads. Every accessor follows the same steps. Its getter tests a backing field,
' constructs the API object with DBConnection.AppDbCredentials only when the field is Nothing,
' sets a matching flag to True and returns the cached object. A companion _IsInstantiated property
' returns that flag without building anything, so callers can ask whether an accessor has been
' used without causing construction. Accessors do not depend on one another, so no call order is
' required.
Namespace DAL
Partial Public Class AppDBService

#Region "Product_Copy"

    ''' <summary>
    ''' Answers whether the Product_Copy getter has completed at least once. It only returns the
    ''' flag and never constructs the API object, so checking it cannot cause the object to be
    ''' built.
    ''' </summary>
    Public ReadOnly Property Product_Copy_IsInstantiated() As Boolean
        Get
            Return _product_Copy_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built. The first read constructs one Product_Copy.API, and each later read returns
    ''' that same object. For example, two reads in a row perform one construction and return
    ''' references that compare equal with Is.
    ''' </summary>
    Public ReadOnly Property Product_Copy() As QUAVIRA.Common.DAL.Silos.Product_Copy.API
        Get
            ' Only a field that is Nothing triggers construction. Once the field holds an object
            ' it is not rebuilt here, so state kept inside that object carries across every caller
            ' of this property.
            If _product_Copy Is Nothing Then
                ' DBConnection.AppDbCredentials is read only at this moment. If that value changes
                ' after the first read, the cached object keeps whatever it was built with,
                ' because later reads skip this line.
                _product_Copy = New QUAVIRA.Common.DAL.Silos.Product_Copy.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is written after construction. If the constructor throws, the field stays
            ' Nothing, the flag is not touched, and the next read tries construction again. The
            ' flag is also rewritten on every read, which changes nothing once it is True.
            Me._product_Copy_IsInstantiated = True
            Return _product_Copy
        End Get
    End Property

#End Region

#Region "Product_FlagList"

    ''' <summary>
    ''' Nothing in this file sets this flag back to False. Once Product_FlagList has been read, this
    ''' property keeps returning True.
    ''' </summary>
    Public ReadOnly Property Product_FlagList_IsInstantiated() As Boolean
        Get
            Return _product_FlagList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The short Silos.Product_FlagList.API name is resolved relative to the enclosing DAL
    ''' namespace. The lazy-build pattern is the same as in the accessors that spell out the full
    ''' QUAVIRA.Common.DAL.Silos path.
    ''' </summary>
    Public ReadOnly Property Product_FlagList() As Silos.Product_FlagList.API
        Get
            If _product_FlagList Is Nothing Then
                _product_FlagList = New Silos.Product_FlagList.API(DBConnection.AppDbCredentials)
            End If
            Me._product_FlagList_IsInstantiated = True
            Return _product_FlagList
        End Get
    End Property

#End Region

#Region "Product_Flags"

    ''' <summary>
    ''' A getter sets its flag only after its field has been assigned. Within this file's code, a
    ''' True value here therefore means the field behind Product_Flags holds an object.
    ''' </summary>
    Public ReadOnly Property Product_Flags_IsInstantiated() As Boolean
        Get
            Return _product_Flags_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading Product_Flags builds only Product_Flags.API and leaves every other field and flag
    ''' untouched. For example, Product_FlagList stays unbuilt and its flag unchanged.
    ''' </summary>
    Public ReadOnly Property Product_Flags() As Silos.Product_Flags.API
        Get
            If _product_Flags Is Nothing Then
                _product_Flags = New Silos.Product_Flags.API(DBConnection.AppDbCredentials)
            End If
            Me._product_Flags_IsInstantiated = True
            Return _product_Flags
        End Get
    End Property

#End Region

#Region "Product_LabelList"

    ''' <summary>
    ''' Reading this property has no side effect. Product_LabelList is different: its getter may
    ''' construct an object and always writes the flag.
    ''' </summary>
    Public ReadOnly Property Product_LabelList_IsInstantiated() As Boolean
        Get
            Return _product_LabelList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Because this getter writes state, evaluating Product_LabelList in a debugger watch also
    ''' constructs the object and sets its flag. The IsInstantiated value can then differ between a
    ''' debugging session and a normal run.
    ''' </summary>
    Public ReadOnly Property Product_LabelList() As Silos.Product_LabelList.API
        Get
            If _product_LabelList Is Nothing Then
                _product_LabelList = New Silos.Product_LabelList.API(DBConnection.AppDbCredentials)
            End If
            Me._product_LabelList_IsInstantiated = True
            Return _product_LabelList
        End Get
    End Property

#End Region

#Region "Product_List"

    ''' <summary>
    ''' Returns the flag as it stands. It is False or unchanged until the Product_List getter below
    ''' completes without an exception.
    ''' </summary>
    Public ReadOnly Property Product_List_IsInstantiated() As Boolean
        Get
            Return _product_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Being ReadOnly, this property gives callers no way to swap in another instance. The cached
    ''' object could only change through an assignment to the backing field from inside the class.
    ''' </summary>
    Public ReadOnly Property Product_List() As QUAVIRA.Common.DAL.Silos.Product_List.API
        Get
            If _product_List Is Nothing Then
                _product_List = New QUAVIRA.Common.DAL.Silos.Product_List.API(DBConnection.AppDbCredentials)
            End If
            Me._product_List_IsInstantiated = True
            Return _product_List
        End Get
    End Property

#End Region

#Region "Product_Search"

    ''' <summary>
    ''' Use this flag, not a test such as Product_Search IsNot Nothing. That test would itself build
    ''' the object and set the flag before comparing, so it could not tell you about earlier use.
    ''' </summary>
    Public ReadOnly Property Product_Search_IsInstantiated() As Boolean
        Get
            Return _product_Search_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Code inside the class that reads the backing field directly gets Nothing before first use
    ''' and does not set the flag. Going through this property keeps the field and the flag in step.
    ''' </summary>
    Public ReadOnly Property Product_Search() As QUAVIRA.Common.DAL.Silos.Product_Search.API
        Get
            If _product_Search Is Nothing Then
                _product_Search = New QUAVIRA.Common.DAL.Silos.Product_Search.API(DBConnection.AppDbCredentials)
            End If
            Me._product_Search_IsInstantiated = True
            Return _product_Search
        End Get
    End Property

#End Region

#Region "Product_SimpleList"

    Public ReadOnly Property Product_SimpleList_IsInstantiated() As Boolean
        Get
            Return _product_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The cost falls on the first read, where the constructor runs once. Every later read costs
    ''' only a Nothing test, a Boolean write and a return.
    ''' </summary>
    Public ReadOnly Property Product_SimpleList() As Silos.Product_SimpleList.API
        Get
            If _product_SimpleList Is Nothing Then
                _product_SimpleList = New Silos.Product_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            Me._product_SimpleList_IsInstantiated = True
            Return _product_SimpleList
        End Get
    End Property

#End Region

#Region "Product_TastingNotes"

    ''' <summary>
    ''' True means only that the getter below has completed at least once. It says nothing about
    ''' whether any later work done through the returned object succeeded.
    ''' </summary>
    Public ReadOnly Property Product_TastingNotes_IsInstantiated() As Boolean
        Get
            Return _product_TastingNotes_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' A caller may keep the returned reference. A later read yields the same object, so a kept
    ''' reference and a fresh read can be used interchangeably.
    ''' </summary>
    Public ReadOnly Property Product_TastingNotes() As Silos.Product_TastingNotes.API
        Get
            If _product_TastingNotes Is Nothing Then
                _product_TastingNotes = New Silos.Product_TastingNotes.API(DBConnection.AppDbCredentials)
            End If
            Me._product_TastingNotes_IsInstantiated = True
            Return _product_TastingNotes
        End Get
    End Property

#End Region

#Region "ProductCategory"

    Public ReadOnly Property ProductCategory_IsInstantiated() As Boolean
        Get
            Return _productCategory_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Each accessor captures the credentials at its own first read. For example, if
    ''' ProductCategory is first read before the credentials value changes and ProductSubCategory
    ''' after, the two objects are built from different values.
    ''' </summary>
    Public ReadOnly Property ProductCategory() As Silos.ProductCategory.API
        Get
            If _productCategory Is Nothing Then
                _productCategory = New Silos.ProductCategory.API(DBConnection.AppDbCredentials)
            End If
            Me._productCategory_IsInstantiated = True
            Return _productCategory
        End Get
    End Property

#End Region

#Region "ProductItemCost_List"

    Public ReadOnly Property ProductItemCost_List_IsInstantiated() As Boolean
        Get
            Return _productItemCost_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The full QUAVIRA.Common.DAL.Silos path and the short Silos form differ only in spelling. The
    ''' check, build, flag and return steps below are identical.
    ''' </summary>
    Public ReadOnly Property ProductItemCost_List() As QUAVIRA.Common.DAL.Silos.ProductItemCost_List.API
        Get
            If _productItemCost_List Is Nothing Then
                _productItemCost_List = New QUAVIRA.Common.DAL.Silos.ProductItemCost_List.API(DBConnection.AppDbCredentials)
            End If
            ' The Me. prefix on the flag and its absence on the field make no difference to
            ' behaviour. Both refer to members reached from the same object.
            Me._productItemCost_List_IsInstantiated = True
            Return _productItemCost_List
        End Get
    End Property

#End Region

#Region "ProductLocation_Populate"
    ''' <summary>
    ''' The flag is set by the getter below, not at construction of the API object. A flag read
    ''' before any call to ProductLocation_Populate reflects no work on this accessor.
    ''' </summary>
    Public ReadOnly Property ProductLocation_Populate_IsInstantiated() As Boolean
        Get
            Return _productLocation_Populate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' A new accessor added here needs its own field and flag. It should keep the order: check for
    ''' Nothing, construct, set the flag, return. That way the flag never reports True for an object
    ''' whose construction threw.
    ''' </summary>
    Public ReadOnly Property ProductLocation_Populate() As QUAVIRA.Common.DAL.Silos.ProductLocation_Populate.API
        Get
            If _productLocation_Populate Is Nothing Then
                _productLocation_Populate = New QUAVIRA.Common.DAL.Silos.ProductLocation_Populate.API(DBConnection.AppDbCredentials)
            End If
            Me._productLocation_Populate_IsInstantiated = True
            Return _productLocation_Populate
        End Get
    End Property
#End Region

#Region "ProductPrice"

    Public ReadOnly Property ProductPrice_IsInstantiated() As Boolean
        Get
            Return _productPrice_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Several accessors share the ProductPrice stem, but each has its own field. Reading
    ''' ProductPrice builds nothing for ProductPrice_Commit, ProductPrice_List or the import
    ''' accessors.
    ''' </summary>
    Public ReadOnly Property ProductPrice() As Silos.ProductPrice.API
        Get
            If _productPrice Is Nothing Then
                _productPrice = New Silos.ProductPrice.API(DBConnection.AppDbCredentials)
            End If
            Me._productPrice_IsInstantiated = True
            Return _productPrice
        End Get
    End Property

#End Region

#Region "ProductPrice_Commit"

    Public ReadOnly Property ProductPrice_Commit_IsInstantiated() As Boolean
        Get
            Return _productPrice_Commit_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This getter takes no arguments and reads no other accessor. The first read of
    ''' ProductPrice_Commit can therefore come before or after ProductPrice with the same outcome.
    ''' </summary>
    Public ReadOnly Property ProductPrice_Commit() As QUAVIRA.Common.DAL.Silos.ProductPrice_Commit.API
        Get
            If _productPrice_Commit Is Nothing Then
                _productPrice_Commit = New QUAVIRA.Common.DAL.Silos.ProductPrice_Commit.API(DBConnection.AppDbCredentials)
            End If
            Me._productPrice_Commit_IsInstantiated = True
            Return _productPrice_Commit
        End Get
    End Property

#End Region

#Region "ProductPrice_InvalidImport"

    Public ReadOnly Property ProductPrice_InvalidImport_IsInstantiated() As Boolean
        Get
            Return _productPrice_InvalidImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' An exception from this constructor is not caught here. It reaches the caller on the read of
    ''' ProductPrice_InvalidImport itself, and the field stays Nothing for a later retry.
    ''' </summary>
    Public ReadOnly Property ProductPrice_InvalidImport() As Silos.ProductPrice_InvalidImport.API
        Get
            If _productPrice_InvalidImport Is Nothing Then
                _productPrice_InvalidImport = New Silos.ProductPrice_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            Me._productPrice_InvalidImport_IsInstantiated = True
            Return _productPrice_InvalidImport
        End Get
    End Property

#End Region

#Region "ProductPrice_List"

    ''' <summary>
    ''' Answers whether ProductPrice_List has been read, without making the read.
    ''' </summary>
    Public ReadOnly Property ProductPrice_List_IsInstantiated() As Boolean
        Get
            Return _productPrice_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the one ProductPrice_List.API built on the first successful read. Repeated reads
    ''' never build a second instance.
    ''' </summary>
    Public ReadOnly Property ProductPrice_List() As QUAVIRA.Common.DAL.Silos.ProductPrice_List.API
        Get
            If _productPrice_List Is Nothing Then
                _productPrice_List = New QUAVIRA.Common.DAL.Silos.ProductPrice_List.API(DBConnection.AppDbCredentials)
            End If
            Me._productPrice_List_IsInstantiated = True
            Return _productPrice_List
        End Get
    End Property

#End Region

#Region "ProductPrice_validImport"

    ''' <summary>
    ''' The lower-case v appears in the property, field and flag names alike. VB matches identifiers
    ''' regardless of case, but any lookup by string, such as reflection, must use this spelling.
    ''' </summary>
    Public ReadOnly Property ProductPrice_validImport_IsInstantiated() As Boolean
        Get
            Return _productPrice_validImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' As with the other import accessors, the object is built from the credentials current at the
    ''' first read of ProductPrice_validImport. It is reused unchanged afterwards.
    ''' </summary>
    Public ReadOnly Property ProductPrice_validImport() As QUAVIRA.Common.DAL.Silos.ProductPrice_validImport.API
        Get
            If _productPrice_validImport Is Nothing Then
                _productPrice_validImport = New QUAVIRA.Common.DAL.Silos.ProductPrice_validImport.API(DBConnection.AppDbCredentials)
            End If
            Me._productPrice_validImport_IsInstantiated = True
            Return _productPrice_validImport
        End Get
    End Property

#End Region

#Region "ProductPriceImport"

    Public ReadOnly Property ProductPriceImport_IsInstantiated() As Boolean
        Get
            Return _productPriceImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading ProductPriceImport does not build ProductPriceImport_Delete, and the reverse holds
    ''' too. Each flag reports only its own getter.
    ''' </summary>
    Public ReadOnly Property ProductPriceImport() As Silos.ProductPriceImport.API
        Get
            If _productPriceImport Is Nothing Then
                _productPriceImport = New Silos.ProductPriceImport.API(DBConnection.AppDbCredentials)
            End If
            Me._productPriceImport_IsInstantiated = True
            Return _productPriceImport
        End Get
    End Property

#End Region

#Region "ProductPriceImport_Delete"

    Public ReadOnly Property ProductPriceImport_Delete_IsInstantiated() As Boolean
        Get
            Return _productPriceImport_Delete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' After the first read, later reads skip construction entirely. Only the flag assignment and
    ''' the return run, and that flag assignment writes a value it already holds.
    ''' </summary>
    Public ReadOnly Property ProductPriceImport_Delete() As Silos.ProductPriceImport_Delete.API
        Get
            If _productPriceImport_Delete Is Nothing Then
                _productPriceImport_Delete = New Silos.ProductPriceImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            Me._productPriceImport_Delete_IsInstantiated = True
            Return _productPriceImport_Delete
        End Get
    End Property

#End Region

#Region "ProductSelection"

    Public ReadOnly Property ProductSelection_IsInstantiated() As Boolean
        Get
            Return _productSelection_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading ProductSelection leaves ProductSelectionItem untouched. Each of the two has its own
    ''' field and flag.
    ''' </summary>
    Public ReadOnly Property ProductSelection() As Silos.ProductSelection.API
        Get
            If _productSelection Is Nothing Then
                _productSelection = New Silos.ProductSelection.API(DBConnection.AppDbCredentials)
            End If
            Me._productSelection_IsInstantiated = True
            Return _productSelection
        End Get
    End Property

#End Region

#Region "ProductSelectionItem"

    ''' <summary>
    ''' Answers whether the ProductSelectionItem getter has completed at least once, without
    ''' invoking it.
    ''' </summary>
    Public ReadOnly Property ProductSelectionItem_IsInstantiated() As Boolean
        Get
            Return _productSelectionItem_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' If construction throws on the first read, this getter can be called again. The field is
    ''' still Nothing, so a fresh attempt runs with the credentials as they are at that later
    ''' moment.
    ''' </summary>
    Public ReadOnly Property ProductSelectionItem() As Silos.ProductSelectionItem.API
        Get
            If _productSelectionItem Is Nothing Then
                _productSelectionItem = New Silos.ProductSelectionItem.API(DBConnection.AppDbCredentials)
            End If
            Me._productSelectionItem_IsInstantiated = True
            Return _productSelectionItem
        End Get
    End Property

#End Region

#Region "ProductSubCategory"

    Public ReadOnly Property ProductSubCategory_IsInstantiated() As Boolean
        Get
            Return _productSubCategory_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Worked case: first read, the field is Nothing, so it is built and the flag set. Second read,
    ''' the field is set, so construction is skipped. ProductSubCategory_IsInstantiated is True
    ''' after the first read and stays True.
    ''' </summary>
    Public ReadOnly Property ProductSubCategory() As Silos.ProductSubCategory.API
        Get
            If _productSubCategory Is Nothing Then
                _productSubCategory = New Silos.ProductSubCategory.API(DBConnection.AppDbCredentials)
            End If
            Me._productSubCategory_IsInstantiated = True
            Return _productSubCategory
        End Get
    End Property

#End Region

#Region "ProductTag"

    Public ReadOnly Property ProductTag_IsInstantiated() As Boolean
        Get
            Return _productTag_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the cached ProductTag.API. Because the property has no setter, the only way to get a
    ''' different object is through code inside the class that assigns the field.
    ''' </summary>
    Public ReadOnly Property ProductTag() As Silos.ProductTag.API
        Get
            If _productTag Is Nothing Then
                _productTag = New Silos.ProductTag.API(DBConnection.AppDbCredentials)
            End If
            Me._productTag_IsInstantiated = True
            Return _productTag
        End Get
    End Property

#End Region

#Region "ProductTagItem"

    Public ReadOnly Property ProductTagItem_IsInstantiated() As Boolean
        Get
            Return _productTagItem_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' ProductTagItem is cached separately from ProductTag. Reading either one sets only its own
    ''' flag.
    ''' </summary>
    Public ReadOnly Property ProductTagItem() As Silos.ProductTagItem.API
        Get
            If _productTagItem Is Nothing Then
                _productTagItem = New Silos.ProductTagItem.API(DBConnection.AppDbCredentials)
            End If
            Me._productTagItem_IsInstantiated = True
            Return _productTagItem
        End Get
    End Property

#End Region

#Region "ProductType"

    ''' <summary>
    ''' Answers whether ProductType has been read. Reading ProductType_SimpleList does not change
    ''' this flag.
    ''' </summary>
    Public ReadOnly Property ProductType_IsInstantiated() As Boolean
        Get
            Return _productType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The constructor receives DBConnection.AppDbCredentials exactly once per accessor, on the
    ''' read that finds the field Nothing. No later read passes it again.
    ''' </summary>
    Public ReadOnly Property ProductType() As Silos.ProductType.API
        Get
            If _productType Is Nothing Then
                _productType = New Silos.ProductType.API(DBConnection.AppDbCredentials)
            End If
            Me._productType_IsInstantiated = True
            Return _productType
        End Get
    End Property

#End Region

#Region "ProductType_SimpleList"

    Public ReadOnly Property ProductType_SimpleList_IsInstantiated() As Boolean
        Get
            Return _productType_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The SimpleList accessors, such as Product_SimpleList, ProductType_SimpleList and
    ''' Region_SimpleList, each hold a separate object. Reading one never builds another.
    ''' </summary>
    Public ReadOnly Property ProductType_SimpleList() As Silos.ProductType_SimpleList.API
        Get
            If _productType_SimpleList Is Nothing Then
                _productType_SimpleList = New Silos.ProductType_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            Me._productType_SimpleList_IsInstantiated = True
            Return _productType_SimpleList
        End Get
    End Property

#End Region

#Region "ProductVariety"

    Public ReadOnly Property ProductVariety_IsInstantiated() As Boolean
        Get
            Return _productVariety_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The getter has side effects, so merely reading ProductVariety to inspect it counts as use.
    ''' Afterwards the flag reports True.
    ''' </summary>
    Public ReadOnly Property ProductVariety() As Silos.ProductVariety.API
        Get
            If _productVariety Is Nothing Then
                _productVariety = New Silos.ProductVariety.API(DBConnection.AppDbCredentials)
            End If
            Me._productVariety_IsInstantiated = True
            Return _productVariety
        End Get
    End Property

#End Region

#Region "PurchaseOrder"

    ''' <summary>
    ''' Reports use of PurchaseOrder only. The many PurchaseOrder_ and PurchaseOrderLine accessors
    ''' below keep flags of their own.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read builds PurchaseOrder.API, and later reads return it. Reading PurchaseOrder
    ''' constructs none of the PurchaseOrder_ or PurchaseOrderLine objects below.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder() As QUAVIRA.Common.DAL.Silos.PurchaseOrder.API
        Get
            If _purchaseOrder Is Nothing Then
                _purchaseOrder = New QUAVIRA.Common.DAL.Silos.PurchaseOrder.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_IsInstantiated = True
            Return _purchaseOrder
        End Get
    End Property

#End Region

#Region "PurchaseOrder_CalcTotals"
    Public ReadOnly Property PurchaseOrder_CalcTotals_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_CalcTotals_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Uses the same steps as its neighbours, even though this region has no blank lines around its
    ''' members.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_CalcTotals() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_CalcTotals.API
        Get
            If _purchaseOrder_CalcTotals Is Nothing Then
                _purchaseOrder_CalcTotals = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_CalcTotals_IsInstantiated = True
            Return _purchaseOrder_CalcTotals
        End Get
    End Property
#End Region

#Region "PurchaseOrder_Cancel"

    Public ReadOnly Property PurchaseOrder_Cancel_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_Cancel_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' A caller that stores the result of PurchaseOrder_Cancel and then reads the property again
    ''' holds the same object twice, not two objects.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_Cancel() As Silos.PurchaseOrder_Cancel.API
        Get
            If _purchaseOrder_Cancel Is Nothing Then
                _purchaseOrder_Cancel = New Silos.PurchaseOrder_Cancel.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_Cancel_IsInstantiated = True
            Return _purchaseOrder_Cancel
        End Get
    End Property

#End Region

#Region "PurchaseOrder_Confirm"

    Public ReadOnly Property PurchaseOrder_Confirm_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_Confirm_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The flag for this accessor only goes from False to True, and only on a read that finishes
    ''' without an exception.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_Confirm() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_Confirm.API
        Get
            If _purchaseOrder_Confirm Is Nothing Then
                _purchaseOrder_Confirm = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_Confirm.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_Confirm_IsInstantiated = True
            Return _purchaseOrder_Confirm
        End Get
    End Property

#End Region

#Region "PurchaseOrder_DeliveryCheckInList"

    Public ReadOnly Property PurchaseOrder_DeliveryCheckInList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_DeliveryCheckInList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The getter's order means a True flag and a Nothing field cannot both result from this
    ''' getter. Construction must have returned before the flag line runs.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_DeliveryCheckInList() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.API
        Get
            If _purchaseOrder_DeliveryCheckInList Is Nothing Then
                _purchaseOrder_DeliveryCheckInList = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_DeliveryCheckInList_IsInstantiated = True
            Return _purchaseOrder_DeliveryCheckInList
        End Get
    End Property

#End Region

#Region "PurchaseOrder_Generate"

    Public ReadOnly Property PurchaseOrder_Generate_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_Generate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading PurchaseOrder_Generate returns the object built on the first read. It does not build
    ''' a new one per call, so any state the object keeps between calls is shared by all callers.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_Generate() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_Generate.API
        Get
            If _purchaseOrder_Generate Is Nothing Then
                _purchaseOrder_Generate = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_Generate.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_Generate_IsInstantiated = True
            Return _purchaseOrder_Generate
        End Get
    End Property

#End Region

#Region "PurchaseOrder_GRNIAnalysisList"

    Public ReadOnly Property PurchaseOrder_GRNIAnalysisList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_GRNIAnalysisList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Written with the short Silos form. It resolves within DAL like the other short-form
    ''' accessors and behaves the same as the fully qualified ones.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_GRNIAnalysisList() As Silos.PurchaseOrder_GRNIAnalysisList.API
        Get
            If _purchaseOrder_GRNIAnalysisList Is Nothing Then
                _purchaseOrder_GRNIAnalysisList = New Silos.PurchaseOrder_GRNIAnalysisList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_GRNIAnalysisList_IsInstantiated = True
            Return _purchaseOrder_GRNIAnalysisList
        End Get
    End Property

#End Region

#Region "PurchaseOrder_List"

    Public ReadOnly Property PurchaseOrder_List_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' PurchaseOrder_List and PurchaseOrderLine_List are unrelated fields. Building one leaves the
    ''' other's flag False or as it was.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_List() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_List.API
        Get
            If _purchaseOrder_List Is Nothing Then
                _purchaseOrder_List = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_List.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_List_IsInstantiated = True
            Return _purchaseOrder_List
        End Get
    End Property

#End Region

#Region "PurchaseOrder_MarkAsSent"

    Public ReadOnly Property PurchaseOrder_MarkAsSent_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_MarkAsSent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Checking PurchaseOrder_MarkAsSent_IsInstantiated first lets a caller skip work for an
    ''' accessor that was never used. Reading this property would instead create the object.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_MarkAsSent() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_MarkAsSent.API
        Get
            If _purchaseOrder_MarkAsSent Is Nothing Then
                _purchaseOrder_MarkAsSent = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_MarkAsSent.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_MarkAsSent_IsInstantiated = True
            Return _purchaseOrder_MarkAsSent
        End Get
    End Property

#End Region

#Region "PurchaseOrder_OurDutyOnlyPurchase"

    Public ReadOnly Property PurchaseOrder_OurDutyOnlyPurchase_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_OurDutyOnlyPurchase_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Construction happens inside the getter, so any delay or exception from the constructor
    ''' surfaces on the first read of this property, not when AppDBService itself is created.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_OurDutyOnlyPurchase() As Silos.PurchaseOrder_OurDutyOnlyPurchase.API
        Get
            If _purchaseOrder_OurDutyOnlyPurchase Is Nothing Then
                _purchaseOrder_OurDutyOnlyPurchase = New Silos.PurchaseOrder_OurDutyOnlyPurchase.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_OurDutyOnlyPurchase_IsInstantiated = True
            Return _purchaseOrder_OurDutyOnlyPurchase
        End Get
    End Property

#End Region

#Region "PurchaseOrder_RecipientList"

    Public ReadOnly Property PurchaseOrder_RecipientList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_RecipientList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' After the first read, the return value is stable. Repeated reads return references that are
    ''' equal with Is.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_RecipientList() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_RecipientList.API
        Get
            If _purchaseOrder_RecipientList Is Nothing Then
                _purchaseOrder_RecipientList = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_RecipientList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_RecipientList_IsInstantiated = True
            Return _purchaseOrder_RecipientList
        End Get
    End Property

#End Region

#Region "PurchaseOrder_ReOpen"

    Public ReadOnly Property PurchaseOrder_ReOpen_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_ReOpen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reopen, SetAsPending, Confirm and Cancel each keep a separate object. Using one does not
    ''' make another's flag True.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_ReOpen() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_ReOpen.API
        Get
            If _purchaseOrder_ReOpen Is Nothing Then
                _purchaseOrder_ReOpen = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_ReOpen.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_ReOpen_IsInstantiated = True
            Return _purchaseOrder_ReOpen
        End Get
    End Property

#End Region

#Region "PurchaseOrder_Search"

    Public ReadOnly Property PurchaseOrder_Search_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_Search_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The credentials used are those present at the first read of PurchaseOrder_Search. Reads
    ''' after a credentials change still get the object built earlier.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_Search() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_Search.API
        Get
            If _purchaseOrder_Search Is Nothing Then
                _purchaseOrder_Search = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_Search.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_Search_IsInstantiated = True
            Return _purchaseOrder_Search
        End Get
    End Property

#End Region

#Region "PurchaseOrder_SetAsPending"

    Public ReadOnly Property PurchaseOrder_SetAsPending_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_SetAsPending_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The flag is written even when the field was already set. That write is harmless because it
    ''' only ever stores True.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_SetAsPending() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_SetAsPending.API
        Get
            If _purchaseOrder_SetAsPending Is Nothing Then
                _purchaseOrder_SetAsPending = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_SetAsPending.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_SetAsPending_IsInstantiated = True
            Return _purchaseOrder_SetAsPending
        End Get
    End Property

#End Region

#Region "PurchaseOrder_StockReturnList"

    Public ReadOnly Property PurchaseOrder_StockReturnList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_StockReturnList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' A later read that finds the field set returns at once, with no call to DBConnection.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_StockReturnList() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_StockReturnList.API
        Get
            If _purchaseOrder_StockReturnList Is Nothing Then
                _purchaseOrder_StockReturnList = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_StockReturnList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_StockReturnList_IsInstantiated = True
            Return _purchaseOrder_StockReturnList
        End Get
    End Property

#End Region

#Region "PurchaseOrder_Unallocated"

    Public ReadOnly Property PurchaseOrder_Unallocated_IsInstantiated() As Boolean
        Get
            Return _purchaseOrder_Unallocated_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' If the first read throws, PurchaseOrder_Unallocated_IsInstantiated stays as it was. The next
    ''' read repeats the construction attempt.
    ''' </summary>
    Public ReadOnly Property PurchaseOrder_Unallocated() As QUAVIRA.Common.DAL.Silos.PurchaseOrder_Unallocated.API
        Get
            If _purchaseOrder_Unallocated Is Nothing Then
                _purchaseOrder_Unallocated = New QUAVIRA.Common.DAL.Silos.PurchaseOrder_Unallocated.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrder_Unallocated_IsInstantiated = True
            Return _purchaseOrder_Unallocated
        End Get
    End Property

#End Region

#Region "PurchaseOrderCreditLine"

    Public ReadOnly Property PurchaseOrderCreditLine_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderCreditLine_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The credit-line accessor is cached independently of PurchaseOrderLine. Each is built only on
    ''' its own first read.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderCreditLine() As QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.API
        Get
            If _purchaseOrderCreditLine Is Nothing Then
                _purchaseOrderCreditLine = New QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderCreditLine_IsInstantiated = True
            Return _purchaseOrderCreditLine
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine"

    Public ReadOnly Property PurchaseOrderLine_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read of PurchaseOrderLine builds its object, and later reads reuse it. None of the
    ''' PurchaseOrderLine_ accessors below are built as a side effect.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.API
        Get
            If _purchaseOrderLine Is Nothing Then
                _purchaseOrderLine = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_IsInstantiated = True
            Return _purchaseOrderLine
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine_AnalysisList"

    Public ReadOnly Property PurchaseOrderLine_AnalysisList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_AnalysisList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading this getter counts as use even when the returned object is discarded. The flag is
    ''' set before the object is returned.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine_AnalysisList() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_AnalysisList.API
        Get
            If _purchaseOrderLine_AnalysisList Is Nothing Then
                _purchaseOrderLine_AnalysisList = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_AnalysisList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_AnalysisList_IsInstantiated = True
            Return _purchaseOrderLine_AnalysisList
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine_CalcTotals"

    Public ReadOnly Property PurchaseOrderLine_CalcTotals_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_CalcTotals_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' PurchaseOrderLine_CalcTotals and PurchaseOrder_CalcTotals are separate accessors with
    ''' separate fields and flags.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine_CalcTotals() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_CalcTotals.API
        Get
            If _purchaseOrderLine_CalcTotals Is Nothing Then
                _purchaseOrderLine_CalcTotals = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_CalcTotals_IsInstantiated = True
            Return _purchaseOrderLine_CalcTotals
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine_DeliveryCheckInList"

    Public ReadOnly Property PurchaseOrderLine_DeliveryCheckInList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_DeliveryCheckInList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Like its PurchaseOrder_DeliveryCheckInList counterpart, this is built on first read. The two
    ''' are independent, so either can be read first.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine_DeliveryCheckInList() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.API
        Get
            If _purchaseOrderLine_DeliveryCheckInList Is Nothing Then
                _purchaseOrderLine_DeliveryCheckInList = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_DeliveryCheckInList_IsInstantiated = True
            Return _purchaseOrderLine_DeliveryCheckInList
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine_DeliveryList"

    Public ReadOnly Property PurchaseOrderLine_DeliveryList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_DeliveryList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the single cached PurchaseOrderLine_DeliveryList.API. Only a read that finds the
    ''' field Nothing constructs it.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine_DeliveryList() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryList.API
        Get
            If _purchaseOrderLine_DeliveryList Is Nothing Then
                _purchaseOrderLine_DeliveryList = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_DeliveryList_IsInstantiated = True
            Return _purchaseOrderLine_DeliveryList
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine_List"

    Public ReadOnly Property PurchaseOrderLine_List_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading PurchaseOrderLine_List never touches the PurchaseOrder_List field or its flag.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine_List() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_List.API
        Get
            If _purchaseOrderLine_List Is Nothing Then
                _purchaseOrderLine_List = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_List.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_List_IsInstantiated = True
            Return _purchaseOrderLine_List
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine_Search"

    Public ReadOnly Property PurchaseOrderLine_Search_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_Search_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' A caller that needs a fresh object gets none here. Every read after the first returns the
    ''' same instance.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine_Search() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_Search.API
        Get
            If _purchaseOrderLine_Search Is Nothing Then
                _purchaseOrderLine_Search = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_Search.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_Search_IsInstantiated = True
            Return _purchaseOrderLine_Search
        End Get
    End Property

#End Region

#Region "PurchaseOrderLine_StockReturnList"

    Public ReadOnly Property PurchaseOrderLine_StockReturnList_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderLine_StockReturnList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The constructor runs at most once per successful build. A failed build leaves nothing
    ''' cached, so the next read runs it again.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderLine_StockReturnList() As QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_StockReturnList.API
        Get
            If _purchaseOrderLine_StockReturnList Is Nothing Then
                _purchaseOrderLine_StockReturnList = New QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_StockReturnList.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderLine_StockReturnList_IsInstantiated = True
            Return _purchaseOrderLine_StockReturnList
        End Get
    End Property

#End Region

#Region "PurchaseOrderStatus"

    Public ReadOnly Property PurchaseOrderStatus_IsInstantiated() As Boolean
        Get
            Return _purchaseOrderStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built from the credentials as they stand on the first read of PurchaseOrderStatus, then
    ''' reused.
    ''' </summary>
    Public ReadOnly Property PurchaseOrderStatus() As QUAVIRA.Common.DAL.Silos.PurchaseOrderStatus.API
        Get
            If _purchaseOrderStatus Is Nothing Then
                _purchaseOrderStatus = New QUAVIRA.Common.DAL.Silos.PurchaseOrderStatus.API(DBConnection.AppDbCredentials)
            End If
            Me._purchaseOrderStatus_IsInstantiated = True
            Return _purchaseOrderStatus
        End Get
    End Property

#End Region

#Region "RefreshIndexes"

    ''' <summary>
    ''' Returns only the flag. Checking it does not construct RefreshIndexes.API.
    ''' </summary>
    Public ReadOnly Property RefreshIndexes_IsInstantiated() As Boolean
        Get
            Return _refreshIndexes_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading RefreshIndexes builds the object but runs nothing else. Whatever the object does
    ''' happens only when the caller uses it.
    ''' </summary>
    Public ReadOnly Property RefreshIndexes() As QUAVIRA.Common.DAL.Silos.RefreshIndexes.API
        Get
            If _refreshIndexes Is Nothing Then
                _refreshIndexes = New QUAVIRA.Common.DAL.Silos.RefreshIndexes.API(DBConnection.AppDbCredentials)
            End If
            Me._refreshIndexes_IsInstantiated = True
            Return _refreshIndexes
        End Get
    End Property

#End Region

#Region "RefreshViews"

    Public ReadOnly Property RefreshViews_IsInstantiated() As Boolean
        Get
            Return _refreshViews_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy steps as RefreshIndexes, with its own field and flag. Reading one leaves the other
    ''' untouched.
    ''' </summary>
    Public ReadOnly Property RefreshViews() As QUAVIRA.Common.DAL.Silos.RefreshViews.API
        Get
            If _refreshViews Is Nothing Then
                _refreshViews = New QUAVIRA.Common.DAL.Silos.RefreshViews.API(DBConnection.AppDbCredentials)
            End If
            Me._refreshViews_IsInstantiated = True
            Return _refreshViews
        End Get
    End Property

#End Region

#Region "Region"

    Public ReadOnly Property Region_IsInstantiated() As Boolean
        Get
            Return _region_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Region is an ordinary identifier here. The #Region lines around it are preprocessor
    ''' directives and do not conflict with this property name.
    ''' </summary>
    Public ReadOnly Property Region() As Silos.Region.API
        Get
            If _region Is Nothing Then
                _region = New Silos.Region.API(DBConnection.AppDbCredentials)
            End If
            Me._region_IsInstantiated = True
            Return _region
        End Get
    End Property

#End Region

#Region "Region_SimpleList"

    Public ReadOnly Property Region_SimpleList_IsInstantiated() As Boolean
        Get
            Return _region_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Independent of the Region accessor above. Its first read builds Region_SimpleList.API, and
    ''' later reads reuse it.
    ''' </summary>
    Public ReadOnly Property Region_SimpleList() As Silos.Region_SimpleList.API
        Get
            If _region_SimpleList Is Nothing Then
                _region_SimpleList = New Silos.Region_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            Me._region_SimpleList_IsInstantiated = True
            Return _region_SimpleList
        End Get
    End Property

#End Region

#Region "RemoteServer"

    Public ReadOnly Property RemoteServer_IsInstantiated() As Boolean
        Get
            Return _remoteServer_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read builds RemoteServer.API with the credentials of that moment. Later reads
    ''' return that object even if those credentials have since changed.
    ''' </summary>
    Public ReadOnly Property RemoteServer() As QUAVIRA.Common.DAL.Silos.RemoteServer.API
        Get
            If _remoteServer Is Nothing Then
                _remoteServer = New QUAVIRA.Common.DAL.Silos.RemoteServer.API(DBConnection.AppDbCredentials)
            End If
            Me._remoteServer_IsInstantiated = True
            Return _remoteServer
        End Get
    End Property

#End Region

#Region "RemoteServer_UpdateScript"

    Public ReadOnly Property RemoteServer_UpdateScript_IsInstantiated() As Boolean
        Get
            Return _remoteServer_UpdateScript_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' RemoteServer_UpdateScript and RemoteServer do not share an object. Reading one does not set
    ''' the other's flag.
    ''' </summary>
    Public ReadOnly Property RemoteServer_UpdateScript() As QUAVIRA.Common.DAL.Silos.RemoteServer_UpdateScript.API
        Get
            If _remoteServer_UpdateScript Is Nothing Then
                _remoteServer_UpdateScript = New QUAVIRA.Common.DAL.Silos.RemoteServer_UpdateScript.API(DBConnection.AppDbCredentials)
            End If
            Me._remoteServer_UpdateScript_IsInstantiated = True
            Return _remoteServer_UpdateScript
        End Get
    End Property

#End Region

#Region "RemoteServerType"

    Public ReadOnly Property RemoteServerType_IsInstantiated() As Boolean
        Get
            Return _remoteServerType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Uses the short Silos form. Its flag becomes True only after this getter's constructor call
    ''' returns.
    ''' </summary>
    Public ReadOnly Property RemoteServerType() As Silos.RemoteServerType.API
        Get
            If _remoteServerType Is Nothing Then
                _remoteServerType = New Silos.RemoteServerType.API(DBConnection.AppDbCredentials)
            End If
            Me._remoteServerType_IsInstantiated = True
            Return _remoteServerType
        End Get
    End Property

#End Region

#Region "RevokeAndGrant"

    Public ReadOnly Property RevokeAndGrant_IsInstantiated() As Boolean
        Get
            Return _revokeAndGrant_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The getter builds RevokeAndGrant.API once and then returns it on every read. A True flag
    ''' records that the getter ran, not that anything was revoked or granted through the object.
    ''' </summary>
    Public ReadOnly Property RevokeAndGrant() As Silos.RevokeAndGrant.API
        Get
            If _revokeAndGrant Is Nothing Then
                _revokeAndGrant = New Silos.RevokeAndGrant.API(DBConnection.AppDbCredentials)
            End If
            Me._revokeAndGrant_IsInstantiated = True
            Return _revokeAndGrant
        End Get
    End Property

#End Region

#Region "Sage_ExportClientReceipt"

    ''' <summary>
    ''' This region declares only the flag reader. None of the getters in this file assign the field
    ''' it returns.
    ''' </summary>
    Public ReadOnly Property Sage_ExportClientReceipt_IsInstantiated() As Boolean
        Get
            Return _sage_ExportClientReceipt_IsInstantiated
        End Get
    End Property

#End Region
End Class
End Namespace
