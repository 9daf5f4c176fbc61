' Gathers the program's fixed integer codes for the data layer into enums inside one public
' module: user, order, stock and event states, payment, movement and error kinds, database and
' stored-procedure identifiers, and scheduled jobs. Every member except the single AppScreen
' member has an explicit number, so reordering or deleting members leaves the other values
' unchanged. Only ErrorType and AppScreen name the value 0, so an unset variable of any other enum
' here holds 0 and matches none of its members. Many enums reuse a member name with a different
' number, so casting a value from one enum to another does not carry its meaning across.
Namespace DAL.Constants
''' <summary>
''' As a VB Module, Enums is shared and never instantiated. Its nested enums are promoted into
''' DAL.Constants, so code that imports that namespace can write PaymentMethod.Card instead of
''' Enums.PaymentMethod.Card.
''' </summary>
Public Module Enums
  ''' <summary>
  ''' Values 20 to 25 run in sequence, and Help jumps to 106. A member added after Help without a
  ''' value would take 107, one more than the member above it, so new sections need an explicit
  ''' number.
  ''' </summary>
  Public Enum DBMenuSection
    Security = 20
    DataAdmin = 21
    FinanceAndInvestment = 22
    StockAndPurchasing = 23
    SalesAndPricing = 24
    Tools = 25
    Help = 106
  End Enum

  ''' <summary>
  ''' Values run from 1 to 13 with no gaps. Several states come as a base state plus a pending-email
  ''' variant, for example Locked = 8 with LockedPasswordResetEmailPending = 9 and
  ''' LockedUntilPasswordReset = 10. A check written as status = Locked therefore matches 8 alone
  ''' and misses the other two.
  ''' </summary>
  Public Enum DBUserStatus
    VerifyEmailPending = 1
    NotVerified = 2
    PasswordResetEmailPending = 3
    TwoFactorEmailPending = 4
    ''' <summary>
    ''' This member is 5, directly below ValidNoPassword (6) and Valid (7). A numeric range test
    ''' such as status &gt;= 5 would take in all three of these, plus every locked and later state.
    ''' </summary>
    ValidNoPasswordAndPasswordResetEmailPending = 5
    ValidNoPassword = 6
    Valid = 7
    Locked = 8
    LockedPasswordResetEmailPending = 9
    LockedUntilPasswordReset = 10
    Unauthorised = 11
    Inactive = 12
    SingleSignOnConfirmationEmailPending = 13
  End Enum

  ''' <summary>
  ''' Two kinds of user, numbered 1 and 2; no member is 0.
  ''' </summary>
  Public Enum DBUserType
    SQLServer = 1
    WebOnly = 2
  End Enum

  ''' <summary>
  ''' Values run from 1 to 10 without gaps. GiftVoucher is 5 here but 4 in ProductType, so the two
  ''' gift-voucher members cannot be swapped by value.
  ''' </summary>
  Public Enum PaymentMethod
    Cash = 1
    Card = 2
    Cheque = 3
    BACS = 4
    GiftVoucher = 5
    Split = 6
    Adjustment = 7
    WebsitePayment = 8
    VivinoCoupon = 9
    VivinoStripe = 10
  End Enum

  ''' <summary>
  ''' The brackets let GET stand as a member even though Get is a VB keyword; on SAVE they are
  ''' allowed but change nothing. After a dot, as in ProcType.GET, the brackets can be left off. The
  ''' four words match the Get, Save, Process and Delete prefixes of the DBProcData member names.
  ''' </summary>
  Public Enum ProcType
    [GET] = 1
    [SAVE] = 2
    PROCESS = 3
    DELETE = 4
  End Enum

  ''' <summary>
  ''' Only two roles are named, 1 and 8. DBUserRoleType.Admin is also 1, and DBSecurityGroup.System
  ''' and Admin are 74 and 76, so role, role-type and group numbers are separate ranges that only
  ''' partly coincide.
  ''' </summary>
  Public Enum DBUserRole
    Admin = 1
    System = 8
  End Enum
  ''' <summary>
  ''' Internal and Admin both hold 1, which VB accepts. A variable holding 1 equals both members,
  ''' and code cannot rely on which of the two names ToString returns, so the text form cannot tell
  ''' them apart.
  ''' </summary>
  Public Enum DBUserRoleType
    Internal = 1
    ' The type of the seeded Admin role; new roles take it.
    Admin = 1
  End Enum
  ' Screen numbers the screens' Fields name for AppScreenID; nothing reads them back.
  Public Enum AppScreen
    ''' <summary>
    ''' With no explicit value, this first member takes 0, the VB default. It is the only member in
    ''' the file that relies on that default.
    ''' </summary>
    DBUserRole
  End Enum
  ''' <summary>
  ''' Kinds of location, numbered 1 to 4. They are a separate set from the Location enum below,
  ''' which names individual sites.
  ''' </summary>
  Public Enum LocationType
    Shop = 1
    Warehouse = 2
    BondWarehouse = 3
    AtSupplier = 4
  End Enum
  ''' <summary>
  ''' Inv stands apart at 127, far from 1 to 3. RemoteServer uses the same four names as BoAEmail to
  ''' InvEmail with values 2 to 5. Casting Location.BoA (1) to RemoteServer therefore gives
  ''' MainEmail, and casting Location.Inv (127) gives no named member.
  ''' </summary>
  Public Enum Location
    BoA = 1
    Edin = 2
    Unit = 3
    Inv = 127
  End Enum
  ''' <summary>
  ''' No member uses 3. PartiallyDelivered is 4 here and 5 in PurchaseOrderStatus, and Delivered is
  ''' 2 here and 6 there. A delivery status and an order status must be matched by name, not by
  ''' number.
  ''' </summary>
  Public Enum DeliveryStatus
    Undelivered = 1
    Delivered = 2
    PartiallyDelivered = 4
    OverDelivered = 5
  End Enum
  ''' <summary>
  ''' The two negative members lie below every status from 1 up, so they can never equal one. Open,
  ''' Confirmed and Cancelled share their numbers (1, 4, 8) with PurchaseOrderStatus. Values 5 to 7
  ''' carry different names in the two enums, and Incomplete (9) exists only here.
  ''' </summary>
  Public Enum SalesOrderStatus
    AllConfirmed = -2
    AllExceptCancelled = -1
    Open = 1
    Confirmed = 4
    PartiallyDispatched = 5
    Dispatched = 6
    OverDispatched = 7
    Cancelled = 8
    Incomplete = 9
  End Enum
  ''' <summary>
  ''' Reasons for a credit, numbered 1 to 7 without gaps; the set is the same for both order sides
  ''' and has no 0.
  ''' </summary>
  Public Enum CreditType
    Rejected = 1
    StockReturn = 2
    NonDelivery = 3
    NotStockRelated = 4
    PriceCorrection = 5
    Faulty = 6
    Delivery = 7
  End Enum
  ''' <summary>
  ''' Partial is a VB keyword, hence the brackets. StockTakeType.Partial written after a dot needs
  ''' none.
  ''' </summary>
  Public Enum StockTakeType
    Full = 1
    [Partial] = 2
  End Enum
  ''' <summary>
  ''' Numbers 2, 3 and 9 are unused, and Invoiced (10) and Pending (11) come after Cancelled (8).
  ''' Comparing two statuses with &lt; or &gt; follows these numbers, which place Pending above
  ''' Cancelled, not the order in which statuses are reached.
  ''' </summary>
  Public Enum PurchaseOrderStatus
    AllConfirmed = -2
    AllExceptCancelled = -1
    Open = 1
    Confirmed = 4
    PartiallyDelivered = 5
    Delivered = 6
    OverDelivered = 7
    Cancelled = 8
    Invoiced = 10
    Pending = 11
  End Enum
  ''' <summary>
  ''' Only one supplier is named. A variable of this type can still hold any other supplier number,
  ''' because VB enums do not restrict values to their named members; [Enum].IsDefined is the check
  ''' for a named one.
  ''' </summary>
  Public Enum Supplier
    ObneRiaInternal = 4
  End Enum
  ''' <summary>
  ''' Anonymous is 1, the same number as Producer.OUR and many other first members in this module,
  ''' so only the declared type tells these apart.
  ''' </summary>
  Public Enum Client
    Anonymous = 1
  End Enum
  ''' <summary>
  ''' Three price sources, numbered 1 to 3. The enum does not itself settle which one wins when
  ''' several apply.
  ''' </summary>
  Public Enum ClientPriceType
    ClientPrice = 1
    GroupPrice = 2
    OverridePrice = 3
  End Enum
  ''' <summary>
  ''' Private is a VB keyword, hence the brackets. ClientType.Private after a dot needs none.
  ''' </summary>
  Public Enum ClientType
    Retail = 1
    [Private] = 2
    Trade = 3
    Corporate = 4
    Staff = 5
  End Enum
  ''' <summary>
  ''' No member uses 3. The BS and CBS names form two families, and BSBottling (9) comes after the
  ''' CBS block, so the BS members do not share one contiguous range.
  ''' </summary>
  Public Enum BondedPickListType
    BSTransfer = 1
    BSDutyPayment = 2
    BSDutyPaidRedemption = 4
    CBSTransfer = 5
    CBSDutyPayment = 6
    CBSBondedRedemption = 7
    CBSDutyPaidRedemption = 8
    BSBottling = 9
  End Enum
  ''' <summary>
  ''' Values are sparse: 3, 4, 7, 11, 14 and 16 are absent. A new movement needs an explicit, unused
  ''' number, because VB silently accepts a member that repeats an existing value, as DBUserRoleType
  ''' shows.
  ''' </summary>
  Public Enum MovementType
    StockIn = 1
    StockOut = 2
    StockCorrection = 5
    StockScrapped = 6
    StockDelivery = 8
    StockTakeCount = 9
    StockTakeCorrection = 10
    PickListIn = 12
    PickListOut = 13
    FaultyStockDelivery = 15
    SaleStockReturn = 17
    PurchaseStockReturn = 18
    Sample = 19
    Tasting = 20
    ClientBondedRedemption = 21
    StockDispatch = 22
    ClientDutyPaidRedemption = 23
    ClientBondedTransferOut = 24
    ClientBondedTransferIn = 25
    ''' <summary>
    ''' In/Out pairs do not keep one order. ClientBondedTransferOut is 24 and its In is 25, and
    ''' InternalBondedTransferIn is 26 with Out at 27, while InternalDutyPaidRedemptionOut is 28
    ''' with In at 29. The partner of a member cannot be found by adding or subtracting 1.
    ''' </summary>
    InternalBondedTransferIn = 26
    InternalBondedTransferOut = 27
    InternalDutyPaidRedemptionOut = 28
    InternalDutyPaidRedemptionIn = 29
    FaultyStockDispatch = 30
    BottlingOut = 31
    BottlingIn = 32
  End Enum
  ''' <summary>
  ''' BondedInBondDelivery is the only negative member, at -1. No member is 0, so an unset StockType
  ''' variable matches none. DutyPaid is 1 and Bonded is 3 here, unlike the same words in the export
  ''' category and tag enums.
  ''' </summary>
  Public Enum StockType
    BondedInBondDelivery = -1
    DutyPaid = 1
    Broking = 2
    Bonded = 3
    DutyOnly = 4
    BrokingBonded = 5
  End Enum
  ''' <summary>
  ''' Three excise categories, numbered 1 to 3.
  ''' </summary>
  Public Enum ExciseCategory
    FlatRate = 1
    StrengthRate = 2
    ZeroRate = 3
  End Enum
  ''' <summary>
  ''' Only two VAT kinds are named. Zero here is 2, not the numeric zero.
  ''' </summary>
  Public Enum VATType
    Standard = 1
    Zero = 2
  End Enum
  ''' <summary>
  ''' Numbers 3, 6 and 28 are unused. From 32 to 41 the values form two parallel runs of five with
  ''' the same suffixes: WebService* at 32 to 36 and SecurityWebService* at 37 to 41. Each security
  ''' code is therefore its plain counterpart plus 5, for example WebServiceAPIError 36 and
  ''' SecurityWebServiceAPIError 41.
  ''' </summary>
  Public Enum ErrorType
    ' Success and NonSuccessCode mark calls that did not fail; LogError writes no row for them.
    NonSuccessCode = -1
    Success = 0
    SQLException = 1
    SQLPerformance = 2
    AppCriticalError = 4
    WebMethodException = 5
    Login = 7
    JobError = 8
    SQLValidation = 9
    LoginValidation = 10
    WindowsMethodException = 11
    SQLRetrySuccess = 12
    DALError = 13
    DALValidation = 14
    SQLTimeout = 15
    CustomMethodDataError = 16
    CustomMethodException = 17
    CustomMethodCacheItemError = 18
    ScreenCriticalError = 19
    ScreenCacheItemError = 20
    ScreenDataError = 21
    ScreenProcResultError = 22
    CustomMethodProcResultError = 23
    MissingWebUID = 24
    MalwareIdentified = 25
    SecurityIssue = 26
    WebDALInitialised = 27
    ScreenRuntimeError = 29
    FileManagementError = 30
    WebApplicationException = 31
    WebServiceDataError = 32
    WebServiceCacheItemError = 33
    WebServiceProcResultError = 34
    WebServiceApplicationException = 35
    WebServiceAPIError = 36
    SecurityWebServiceDataError = 37
    SecurityWebServiceCacheItemError = 38
    SecurityWebServiceProcResultError = 39
    SecurityWebServiceApplicationException = 40
    SecurityWebServiceAPIError = 41
  End Enum
  ''' <summary>
  ''' AllPending (-2) and AllNotCompleted (-1) are the negative members, below every status from 1
  ''' up. Completed (2), CompletedWithWarnings (7) and CompletedWithErrors (8) are not adjacent, so
  ''' no single numeric range covers exactly the three completed states.
  ''' </summary>
  Public Enum EventStatus
    AllPending = -2
    AllNotCompleted = -1
    InProgress = 1
    Completed = 2
    AbortedWithCriticalError = 3
    Cancelled = 4
    Missing = 5
    Queued = 6
    CompletedWithWarnings = 7
    CompletedWithErrors = 8
    Blocked = 9
    BlackoutTime = 10
  End Enum
  ''' <summary>
  ''' Four event kinds, numbered 1 to 4.
  ''' </summary>
  Public Enum EventType
    Schedule = 1
    Immediate = 2
    Local = 3
    Flagged = 4
  End Enum
  ''' <summary>
  ''' Number 4 is unused. Custom here is 2, while DBOperationSubType.Custom is 27, so the shared
  ''' name does not mean a shared value.
  ''' </summary>
  Public Enum DBOperationType
    StoredProc = 1
    Custom = 2
    Deployment = 3
    Application = 5
  End Enum
  ''' <summary>
  ''' Values are sparse, from 18 to 58. Members have been numbered one by one rather than in
  ''' sequence, so each new subtype needs its own explicit, unused number.
  ''' </summary>
  Public Enum DBOperationSubType
    BACPACBackup = 18
    BACPACRestore = 19
    SynchroniseAllData = 21
    Custom = 27
    BackupDatabase = 30
    DataDeploySchedule = 31
    ManageBackups = 33
    ExecuteGenericProcedure = 36
    BCPCopy = 37
    FileImport = 39
    AccessImport = 40
    ExcelImport = 41
    ErrorLogSummary = 42
    FileChecker = 43
    SecurityRefresh = 45
    BackupToBlob = 46
    BlobToBackup = 47
    BAKRestore = 48
    ManageBlobBackups = 49
    SchemaDeployPreview = 50
    DataDeployPreview = 51
    FileRef_DeleteOrphans = 52
    WebsiteActionNotification = 53
    ExecProc = 54
    AzureLevelRestore = 55
    AzureLevelElevate = 56
    SQLTimeoutAlert = 57
    CopyAzureDatabase = 58
  End Enum
  ''' <summary>
  ''' Only one producer is named; any other producer number can still be held in a variable of this
  ''' type.
  ''' </summary>
  Public Enum Producer
    OUR = 1
  End Enum


  ''' <summary>
  ''' Four statuses, numbered 1 to 4; no member is 0.
  ''' </summary>
  Public Enum ContactLogStatus
    InfoOnly = 1
    Complete = 2
    Overdue = 3
    Pending = 4
  End Enum

  ''' <summary>
  ''' The four location-named email servers take 2 to 5, one above MainEmail. SecurityWebService is
  ''' 6 here but 5 in RemoteServerType, so the like-named members differ by one.
  ''' </summary>
  Public Enum RemoteServer
    MainEmail = 1
    BoAEmail = 2
    EdinEmail = 3
    UnitEmail = 4
    InvEmail = 5
    SecurityWebService = 6
  End Enum
  ''' <summary>
  ''' A lower number means a higher priority. Sorting ascending by value puts VeryHigh (1) first and
  ''' VeryLow (5) last.
  ''' </summary>
  Public Enum ActionPriority
    VeryHigh = 1
    High = 2
    Medium = 3
    Low = 4
    VeryLow = 5
  End Enum
  ''' <summary>
  ''' Four filter ranges, numbered 1 to 4. All is an ordinary positive member here, not a negative
  ''' one as in the status enums.
  ''' </summary>
  Public Enum ActionFilter
    Today = 1
    SevenDays = 2
    ThirtyDays = 3
    All = 4
  End Enum
  ''' <summary>
  ''' EmailAndPrint (3) happens to equal EmailOnly (1) plus PrintOnly (2), but the enum has no Flags
  ''' attribute. ToString of 3 gives EmailAndPrint because 3 is named, and HasFlag still compares
  ''' bits, so EmailAndPrint.HasFlag(EmailOnly) is True.
  ''' </summary>
  Public Enum CommType
    EmailOnly = 1
    PrintOnly = 2
    EmailAndPrint = 3
  End Enum


  ''' <summary>
  ''' Kinds of remote server, numbered 1 to 5. Email is 3 here, while the Email-named members of
  ''' RemoteServer run from 1 to 5, so a RemoteServer value is not a RemoteServerType.
  ''' </summary>
  Public Enum RemoteServerType
    FTP = 1
    Blob = 2
    Email = 3
    WebService = 4
    SecurityWebService = 5
  End Enum

  ''' <summary>
  ''' ReadOnly is a VB keyword, hence the brackets. DBPermissionType.ReadOnly written after a dot
  ''' needs none.
  ''' </summary>
  Public Enum DBPermissionType
    FullAccess = 1
    [ReadOnly] = 2
    AccessDenied = 3
  End Enum
  ''' <summary>
  ''' Four error kinds, numbered 1 to 4. Unknown takes 1, so no member is 0.
  ''' </summary>
  Public Enum SageError
    Unknown = 1
    DuplicateSA = 2
    DuplicateSI = 3
    Reconcilled = 4
  End Enum

  ''' <summary>
  ''' Values run from 1 to 31 with no gaps and no 0. A new colour appended as 32 keeps the run
  ''' contiguous.
  ''' </summary>
  Public Enum TrafficLight
    Green = 1
    Amber = 2
    Red = 3
    Blue = 4
    Yellow = 5
    White = 6
    Grey = 7
    DarkGrey = 8
    Purple = 9
    Brown = 10
    Black = 11
    GreyedOut = 12
    Cyan = 13
    LightPurple = 14
    DarkBlue = 15
    Teal = 16
    DarkGreen = 17
    Magenta = 18
    Salmon = 19
    Pink = 20
    Orange = 21
    RoyalBlue = 22
    DarkBrown = 23
    LightGreen = 24
    DarkPurple = 25
    PaleBlue = 26
    Turquoise = 27
    LightCyan = 28
    LightTurquoise = 29
    LightBrown = 30
    LightBlue = 31
  End Enum

  ''' <summary>
  ''' Each level is one more than the level above it, from TheWorld (1) to Subsubregion (6).
  ''' Subtracting two values therefore gives the number of levels between them; for Country (3) and
  ''' Subregion (5) that is 2.
  ''' </summary>
  Public Enum RegionType
    TheWorld = 1
    Continent = 2
    Country = 3
    Region = 4
    Subregion = 5
    Subsubregion = 6
  End Enum

  ''' <summary>
  ''' Four cost bases, numbered 1 to 4.
  ''' </summary>
  Public Enum DeliveryCostType
    ItemCost = 1
    BatchCost = 2
    BandCost = 3
    FlatCost = 4
  End Enum
  ''' <summary>
  ''' Three named methods, numbered 1 to 3; other method numbers can still be held in a variable of
  ''' this type.
  ''' </summary>
  Public Enum DeliveryMethod
    WWVan = 1
    LCBBand1 = 2
    Collection = 3
  End Enum

  ''' <summary>
  ''' Bonded is 7 and DutyPaid is 8 here, while WooCommerceExport_Tag has DutyPaid at 1 and Bonded
  ''' at 2, and StockType has DutyPaid at 1 and Bonded at 3. A category value cannot be reused as a
  ''' tag or stock type.
  ''' </summary>
  Public Enum WooCommerceExport_CategoryType
    Colour = 1
    Producer = 2
    Region = 3
    ProductType = 4
    Variety = 5
    Vintage = 6
    Bonded = 7
    DutyPaid = 8
  End Enum
  ''' <summary>
  ''' Tags, numbered 1 to 8 with no gaps. Their numbers are unrelated to the category-type values
  ''' above.
  ''' </summary>
  Public Enum WooCommerceExport_Tag
    DutyPaid = 1
    Bonded = 2
    Biodynamic = 3
    Organic = 4
    FineWine = 5
    Sparkling = 6
    Vegetarian = 7
    Vegan = 8
  End Enum
  ''' <summary>
  ''' Four attributes, numbered 1 to 4.
  ''' </summary>
  Public Enum WooCommerceExport_Attribute
    ProducerNotes = 1
    Volume = 2
    Strength = 3
    CaseSize = 4
  End Enum
  ''' <summary>
  ''' AllDirectDebits is the negative member at -1. NoDirectDebit is an ordinary positive value (5),
  ''' so a test for values greater than 0 includes it along with the real schedules.
  ''' </summary>
  Public Enum DirectDebitScheduleType
    AllDirectDebits = -1
    EndOfMonth = 1
    MiddleOfMonth = 2
    TwicePerMonth = 3
    Weekly = 4
    NoDirectDebit = 5
  End Enum
  ''' <summary>
  ''' Two second-factor kinds. Email is 1 here and also in RemoteServerType, which puts Email at 3,
  ''' so the two Email members are unrelated.
  ''' </summary>
  Public Enum TwoFactorType
    Email = 1
    AuthenticatorApp = 2
  End Enum

  ''' <summary>
  ''' Values are sparse: 1, 3, 4, 37 and 53. Only these types are named, but a variable of this type
  ''' can hold any product-type number.
  ''' </summary>
  Public Enum ProductType
    Wine = 1
    Selection = 3
    GiftVoucher = 4
    Whisky = 37
    BeerCider = 53
  End Enum

  ''' <summary>
  ''' Each name joins a server part and a database part with underscores. Values 2 and 165 both end
  ''' in WWTEST, so the database part alone does not pick out one entry.
  ''' </summary>
  Public Enum DBDatabase
    WW_SERVER4SQL2019_WWTEST = 2
    WW_jhzx0qn7ud_WW = 6
    WW_SERVER4SQL2019_WWDEV = 17
    WW_SERVER4SQL2019_WWLIVEBACKUP = 35
    WW_obneria2server_WW2 = 88
    WW_SERVER4SQL2019_WW2LIVEBACKUP = 90
    WW_obneria2server_WW2RESTORE = 129
    WW_jhzx0qn7ud_WWRESTORE = 130
    WW_obneriatestserver_WWTEST = 165
    WW_SERVER4SQL2019_WWTESTLIVEBACKUP = 205
    WW_SERVER4SQL2019_WWQA = 208
  End Enum
  ''' <summary>
  ''' Each member is spelled as a stored-procedure name, so ToString returns exactly the text
  ''' written here; renaming a member changes that text. Every member has an explicit value, and the
  ''' list runs in rising value order. From 2 to 344 the members are grouped by verb: Delete up to
  ''' 47, Get 48 to 170, Process 209 to 283 and Save 284 to 344.
  ''' </summary>
  Public Enum DBProcData
    usp_DeleteClient = 2
    usp_DeleteClientPrice = 5
    usp_DeleteClientStatement = 8
    usp_DeleteColour = 10
    usp_DeleteContact = 11
    usp_DeleteContactLog = 12
    usp_DeleteCurrency = 13
    usp_DeleteDeliveryOrderLine = 14
    usp_DeleteLocation = 17
    usp_DeleteProducer = 20
    usp_DeleteProduct = 21
    usp_DeleteProductPrice = 22
    usp_DeleteProductSelectionItem = 23
    usp_DeleteProductTag = 24
    usp_DeleteProductTagItem = 25
    usp_DeleteProductType = 26
    usp_DeleteProductVariety = 27
    usp_DeletePurchaseOrderCreditLine = 29
    usp_DeletePurchaseOrderLine = 30
    usp_DeleteRegion = 31
    usp_DeleteSalesOrderCreditLine = 33
    usp_DeleteSalesOrderLine = 34
    usp_DeleteStockLocation = 35
    usp_DeleteStockTake = 36
    usp_DeleteStockTarget = 37
    usp_DeleteSupplier = 38
    usp_DeleteSupplierInvoice = 39
    usp_DeleteSupplierPrice = 40
    usp_DeleteSupplierType = 42
    usp_DeleteTillReconciliation = 43
    usp_DeleteTitle = 44
    usp_DeleteVariety = 45
    usp_DeleteVATRate = 46
    usp_DeleteVATType = 47
    ''' <summary>
    ''' The Get block starts here at 48. Its first two entries are not in alphabetical order, so
    ''' position within a block gives no hint of a member's number.
    ''' </summary>
    usp_GetContactLog_ActionList = 48
    usp_GetActionPriority = 49
    usp_GetAddress = 51
    usp_GetBondedStockPurchaseDetails = 53
    usp_GetBondedStockPurchaseDutyDetails = 54
    usp_GetBondedStockPurchaseSummary = 55
    usp_GetBondedStockSaleDetails = 56
    usp_GetBondedStockSaleDutyDetails = 57
    usp_GetBondedStockSaleSummary = 58
    usp_GetClient = 59
    usp_GetClientInvoiceSummary = 60
    usp_GetClientPrice = 62
    usp_GetClientPriceGroup = 63
    usp_GetClientReceipt = 66
    usp_GetClientReceipt_Balance = 67
    usp_GetClientReceipt_Unallocated = 68
    usp_GetClientReceiptReconciliation = 69
    usp_GetClientStatement = 71
    usp_GetClientStatement_EmailList = 72
    usp_GetClientStatementReceipt = 73
    usp_GetClientStatementSalesOrder = 74
    usp_GetClientType = 75
    usp_GetColour = 76
    usp_GetContact = 77
    usp_GetContactLog = 78
    usp_GetCreditFromType = 80
    usp_GetCurrency = 82
    usp_GetDeliveryOrderLine = 83
    usp_GetDeliveryServiceLevel = 84
    usp_GetDeliveryStatus = 85
    usp_GetExciseCode = 87
    usp_GetLocation = 88
    usp_GetLocation_List = 89
    usp_GetLocationType = 90
    usp_GetMovement = 91
    usp_GetMovement_CurrentStock = 92
    usp_GetMovement_WineSearcherReport = 94
    usp_GetMovementType = 95
    usp_GetPaymentMethod = 97
    usp_GetProducer = 102
    usp_GetProduct = 103
    usp_GetProduct_AgedStockReport = 104
    usp_GetProduct_List = 106
    usp_GetProduct_SimpleList = 107
    usp_GetProductPrice = 108
    usp_GetProductSelection = 111
    usp_GetProductSelectionItem = 112
    usp_GetProductTag = 113
    usp_GetProductTagItem = 114
    usp_GetProductType = 115
    usp_GetProductVariety = 116
    usp_GetPurchaseOrder = 117
    usp_GetPurchaseOrder_List = 118
    usp_GetPurchaseOrder_Search = 119
    usp_GetPurchaseOrder_Unallocated = 120
    usp_GetPurchaseOrderCreditLine = 121
    usp_GetPurchaseOrderLine = 122
    usp_GetPurchaseOrderLine_List = 123
    usp_GetPurchaseOrderLine_Search = 124
    usp_GetRegion = 125
    usp_GetSage_ExportClientReceipt = 127
    usp_GetSage_ExportCustomer = 129
    usp_GetSage_ExportJournal = 130
    usp_GetSage_ExportSalesInvoice = 131
    usp_GetSage_ExportSupplier = 132
    usp_GetSage_ExportSupplierInvoice = 133
    usp_GetSalesOrder = 135
    usp_GetSalesOrder_List = 136
    usp_GetSalesOrder_TastingNotes = 139
    usp_GetSalesOrder_Unallocated = 140
    usp_GetSalesOrderCreditLine = 141
    usp_GetSalesOrderLine = 142
    usp_GetSalesOrderLine_List = 143
    usp_GetSalesOrderLine_LookUpInfo = 144
    usp_GetSalesOrderLine_SalesAnalysis = 145
    usp_GetSalesOrderLine_SalesAnalysis_EMailAddress = 146
    usp_GetSalesOrderLine_Search = 147
    usp_GetSalesOrderLine_TradingComparison = 148
    usp_GetStockLocation = 149
    usp_GetStockTake = 150
    usp_GetStocktakeItem = 151
    usp_GetStocktakeType = 152
    usp_GetStockTarget = 153
    usp_GetStockType = 154
    usp_GetSupplier = 155
    usp_GetSupplierInvoice = 156
    usp_GetSupplierInvoice_Balance = 157
    usp_GetSupplierInvoice_Unallocated = 158
    usp_GetSupplierInvoiceReconciliation = 159
    usp_GetSupplierPrice = 160
    usp_GetSupplierQuote = 162
    usp_GetSupplierType = 164
    usp_GetTillReconciliation = 165
    usp_GetTitle = 166
    usp_GetVariety = 167
    usp_GetVATRate = 168
    usp_GetVATType = 169
    usp_GetVoucherNo_List = 170
    ''' <summary>
    ''' The Process block starts at 209, leaving 171 to 208 unnamed. A member placed in a gap still
    ''' needs the value it is meant to carry; it cannot be inferred from its neighbours.
    ''' </summary>
    usp_ProcessClient_Add = 209
    usp_ProcessClientStatement_MarkAsSent = 216
    usp_ProcessDBUser_UpdateCurrentLocation = 218
    usp_ProcessMovement_CalcIsCurrent = 220
    usp_ProcessMovement_PopulateCurrentStock = 223
    usp_ProcessMovement_PurchaseStockDelivery = 224
    usp_ProcessMovement_PurchaseStockReturn = 225
    usp_ProcessMovement_SaleStockDispatch = 226
    usp_ProcessMovement_SaleStockReturn = 227
    usp_ProcessMovement_StockAdd = 228
    usp_ProcessMovement_StockCorrection = 229
    usp_ProcessMovement_StockMove = 230
    usp_ProcessMovement_StockScrap = 231
    usp_ProcessProduct_CalcAvgCostPrice = 240
    usp_ProcessProduct_Copy = 241
    usp_ProcessProductPrice_Commit = 242
    usp_ProcessProductPriceImport_Delete = 243
    usp_ProcessPurchaseOrder_CalcTotals = 244
    usp_ProcessPurchaseOrder_Confirm = 246
    usp_ProcessPurchaseOrder_MarkAsSent = 248
    usp_ProcessPurchaseOrder_OurDutyOnlyPurchase = 249
    usp_ProcessPurchaseOrder_ReOpen = 250
    usp_ProcessPurchaseOrderLine_CalcTotals = 251
    usp_ProcessSage_ExportErrorClientReceipt = 252
    usp_ProcessSage_ExportErrorCustomer = 254
    usp_ProcessSage_ExportErrorJournal = 255
    usp_ProcessSage_ExportErrorSalesInvoice = 256
    usp_ProcessSage_ExportErrorSupplier = 257
    usp_ProcessSage_ExportErrorSupplierInvoice = 258
    usp_ProcessSage_ImportClearTables = 259
    usp_ProcessSage_PopulateExportClientReceipt = 260
    usp_ProcessSage_PopulateExportCustomer = 262
    usp_ProcessSage_PopulateExportJournal = 263
    usp_ProcessSage_PopulateExportSalesInvoice = 264
    usp_ProcessSage_PopulateExportSupplier = 265
    usp_ProcessSage_PopulateExportSupplierInvoice = 266
    usp_ProcessSage_PopulateImportCustomer = 269
    usp_ProcessSage_PopulateImportJournal = 270
    usp_ProcessSage_PopulateImportSupplier = 272
    usp_ProcessSage_PopulateImportSupplierInvoice = 273
    usp_ProcessSalesOrder_AddFromClientPrice = 274
    usp_ProcessSalesOrder_CalcTotals = 275
    usp_ProcessSalesOrder_Confirm = 276
    usp_ProcessSalesOrder_ReOpen = 277
    usp_ProcessSalesOrderLine_CalcTotals = 278
    usp_ProcessStockTake_Confirm = 279
    usp_ProcessSupplierPrice_Commit = 280
    usp_ProcessSupplierPriceImport_Delete = 281
    usp_ProcessTillReconciliation_Add = 282
    usp_ProcessTillReconciliation_Confirm = 283
    usp_SaveAddress = 284
    usp_SaveClient = 285
    usp_SaveClientPriceGroup = 288
    usp_SaveClientReceipt = 290
    usp_SaveClientReceiptReconciliation = 291
    usp_SaveClientStatement = 292
    usp_SaveClientType = 293
    usp_SaveColour = 294
    usp_SaveContact = 295
    usp_SaveCurrency = 297
    usp_SaveDeliveryOrderLine = 298
    usp_SaveExciseCode = 300
    usp_SaveLocation = 301
    usp_SaveProducer = 306
    usp_SaveProduct = 307
    usp_SaveProductPrice = 308
    usp_SaveProductPriceImport = 309
    usp_SaveProductSelection = 310
    usp_SaveProductSelectionItem = 311
    usp_SaveProductTag = 312
    usp_SaveProductTagItem = 313
    usp_SaveProductType = 314
    usp_SaveProductVariety = 315
    usp_SavePurchaseOrder = 316
    usp_SavePurchaseOrderCreditLine = 317
    usp_SavePurchaseOrderLine = 318
    usp_SaveRegion = 319
    usp_SaveSage_ImportCustomer = 322
    usp_SaveSage_ImportSupplier = 323
    usp_SaveSage_ImportTransaction = 324
    usp_SaveSalesOrder = 326
    usp_SaveSalesOrderCreditLine = 327
    usp_SaveStockLocation = 329
    usp_SaveStockTake = 330
    usp_SaveStocktakeItem = 331
    usp_SaveStockTarget = 332
    usp_SaveSupplier = 333
    usp_SaveSupplierInvoice = 334
    usp_SaveSupplierInvoiceReconciliation = 335
    usp_SaveSupplierPrice = 336
    usp_SaveSupplierPriceImport = 337
    usp_SaveSupplierQuote = 338
    usp_SaveSupplierType = 339
    usp_SaveTillReconciliation = 340
    usp_SaveTitle = 341
    usp_SaveVariety = 342
    usp_SaveVATRate = 343
    usp_SaveVATType = 344
    ''' <summary>
    ''' From here to the end, members of all verbs are mixed and only rising value order is kept. A
    ''' new entry goes in at the position of its number.
    ''' </summary>
    usp_ProcessSalesOrder_AddToClientInvoiceSummary = 555
    usp_ProcessClientInvoiceSummary_MarkAsSent = 565
    usp_GetBondedPickList = 589
    usp_GetBondedPickListItem = 590
    usp_GetBondedPickListType = 591
    usp_SaveBondedPickList = 592
    usp_SaveBondedPickListItem = 593
    usp_ProcessBondedPickList_ClientBondedRedemption = 594
    usp_ProcessBondedPickList_ClientBondedTransfer = 595
    usp_ProcessBondedPickList_ClientDutyOnlySale = 596
    usp_ProcessBondedPickList_ClientDutyPaidRedemption = 597
    usp_ProcessBondedPickList_OurBondedTransfer = 599
    usp_ProcessBondedPickList_OurDutyOnlyPurchase = 600
    usp_ProcessBondedPickList_OurDutyPaidRedemption = 601
    usp_DeleteBondedPickList = 602
    usp_GetPickList = 603
    usp_GetPickListItem = 604
    usp_SavePickList = 605
    usp_ProcessPickList_Confirm = 606
    usp_DeletePickList = 607
    usp_SavePickListItem = 610
    usp_ProcessPurchaseOrder_Generate = 614
    usp_Permissions_DeleteDBUser = 709
    usp_Permissions_DeleteDBUserRole = 710
    usp_Permissions_GetDBMenuSection = 712
    usp_Permissions_GetDBSecurityGroup = 714
    usp_Permissions_GetDBUser = 715
    usp_Permissions_GetDBUserPermission = 716
    usp_Permissions_GetDBUserRole = 717
    usp_Permissions_GetDBUserRoleSecurity = 718
    usp_Permissions_GetPermissions = 721
    usp_Permissions_GetPermissionType = 722
    usp_Permissions_SaveDBUser = 739
    usp_Permissions_SaveDBUserRole = 740
    usp_Permissions_SaveDBUserRoleSecurity = 741
    usp_System_GetConfig = 798
    usp_System_GetCurrentVersion = 799
    usp_System_GetDayOfWeek = 800
    usp_System_GetServerEdition = 808
    usp_System_GetSysDate = 809
    usp_System_GetSysDateTime = 810
    usp_System_GetTrafficLight = 811
    usp_System_SaveConfig = 813
    usp_ProcessPurchaseOrder_SetAsPending = 1465
    usp_ProcessChildRegion_Refresh = 1861
    usp_GetProduct_Search = 1892
    usp_GetSupplier_Search = 1893
    usp_GetClient_Search = 1897
    usp_GetLocation_ByBondedPickListType = 1932
    usp_DeleteClientReceiptReconciliation = 1933
    usp_DeleteSupplierInvoiceReconciliation = 1934
    usp_GetSupplierPrice_InvalidImport = 1942
    usp_GetSupplierPrice_ValidImport = 1943
    usp_GetProductPrice_InvalidImport = 1946
    ''' <summary>
    ''' This name has a lower-case v, and ToString keeps that case. VB identifiers ignore case, so
    ''' adding usp_GetProductPrice_ValidImport would clash with this member as a duplicate
    ''' declaration.
    ''' </summary>
    usp_GetProductPrice_validImport = 1947
    usp_ProcessClientStatement_Generate = 2094
    usp_Permissions_ProcessSQLRoleMember_AddAll = 2100
    usp_Permissions_ProcessSQLRoleMember_DropAll = 2101
    usp_GetStocktakeItem_Totals = 3521
    usp_Admin_ProcessRefreshIndexes = 3539
    usp_Admin_ProcessRefreshViews = 3540
    usp_System_GetDBScheduleJob = 3541
    usp_System_GetDBScheduleJob_TaskList = 3542
    usp_System_GetEventLog = 3543
    usp_System_GetHourOfDay = 3544
    usp_System_ProcessEventLog_Complete = 3545
    usp_System_SaveEventLog = 3546
    usp_System_SaveCurrentVersion = 4059
    usp_System_GetErrorLog = 4121
    usp_System_SaveErrorLog = 4122
    usp_DeleteProductCategory = 5291
    usp_DeleteProductSubCategory = 5292
    usp_GetProductCategory = 5293
    usp_GetProductSubCategory = 5294
    usp_SaveProductCategory = 5295
    usp_SaveProductSubCategory = 5296
    usp_GetMovement_DiscontinuationStock = 6360
    usp_GetMovement_RetailStock = 6371
    usp_GetBrokingClientPrice = 6569
    usp_GetMovement_BrokingStock = 6570
    usp_SaveBrokingClientPrice = 6571
    usp_DeleteBrokingClientPrice = 6572
    usp_System_GetErrorType = 10073
    usp_GetClient_List = 10217
    usp_GetBrokingBondedStock = 10219
    usp_SaveBrokingBondedStock = 10220
    usp_DeleteBrokingBondedStock = 10221
    usp_System_GetDBScheduleJobTable = 10295
    usp_System_GetDBSchedule = 10302
    usp_System_GetEventStatus = 10343
    usp_GetBrokingStock_CombinedList = 10344
    usp_ProcessBrokingBondedStock_CalcStockQty = 10345
    usp_ProcessBondedPickList_OurBottling = 10397
    usp_ProcessAddress_DeleteOrphans = 10398
    usp_GetActionFilter = 10600
    usp_System_ProcessDBSchedule_Immediate = 10857
    usp_System_GetRemoteServer = 10890
    usp_System_GetRemoteServerType = 10891
    usp_System_SaveRemoteServer = 10892
    usp_System_DeleteRemoteServer = 10893
    usp_System_ProcessDBScheduleJob_Reset = 11920
    usp_GetSalesOrderLine_PickList = 12235
    usp_SaveClientPrice = 12728
    usp_DeleteClientPriceGroupPrice = 12729
    usp_GetClientPriceGroupPrice = 12730
    usp_SaveClientPriceGroupPrice = 12731
    usp_ProcessMovement_PopulateSalesOrderStock = 13165
    usp_ProcessClientPrice_Insert = 13242
    usp_ProcessClientStatement_Notes = 13365
    usp_GetSalesOrderStatus = 13366
    usp_GetPurchaseOrderStatus = 13367
    usp_ProcessPurchaseOrder_Cancel = 13371
    usp_GetSalesOrderLine_DispatchList = 13380
    usp_System_ProcessConfig_SetIsDeploymentInProgress = 13929
    usp_System_ProcessConfig_ReSetIsDeploymentInProgress = 13930
    usp_GetContactLog_ActionCount = 13946
    usp_ProcessClientPrice_DaysSinceLastSale = 13984
    usp_Permissions_ProcessConfig_ClearSecurityRefresh = 14408
    usp_Permissions_ProcessRevokeAndGrant = 14451
    usp_ProcessClient_CalcBalance = 14534
    usp_System_ProcessErrorLog_Retry = 14833
    usp_GetVoucherNo = 14853
    usp_System_ProcessEventLog_AutoComplete = 14937
    usp_GetCommType_ByClientInvoiceSummary = 14949
    usp_GetCommType_ByPurchaseOrder = 14950
    usp_System_GetDBScheduler = 14956
    usp_GetClientPrice_List = 14967
    usp_GetClient_SimpleList = 15202
    usp_GetContact_SimpleList = 15203
    usp_GetLocation_SimpleList = 15204
    usp_GetSupplier_SimpleList = 15205
    usp_GetSupplierPrice_SimpleList = 15206
    usp_GetSalesOrder_Editor = 15229
    usp_GetMovement_CurrentStock_Editor = 15230
    usp_GetBondedStockSaleSummary_Search = 15237
    usp_GetClientStatement_List = 15240
    usp_GetSupplier_List = 15241
    usp_GetTillReconciliation_List = 15242
    usp_GetBondedStockPurchaseSummary_Search = 15243
    usp_GetStockTake_List = 15246
    usp_GetStocktakeItem_List = 15247
    usp_GetSalesOrder_DispatchList = 15256
    usp_GetSalesOrder_ClientInvoiceSummaryList = 15257
    usp_GetPurchaseOrder_StockReturnList = 15275
    usp_GetSalesOrder_ClientInvoiceSummaryReport = 15277
    usp_GetSalesOrderLine_GridList = 15278
    ''' <summary>
    ''' The mixed-case LIst is part of the name and is kept by ToString. A member differing from it
    ''' only in case would be a duplicate in VB.
    ''' </summary>
    usp_GetSalesOrderCreditLine_GridLIst = 15279
    usp_GetPurchaseOrderLine_DeliveryList = 15281
    usp_GetLocation_ByStockType = 15451
    usp_GetSage_RecordCount = 15495
    usp_System_SaveEventLog_Notes = 15500
    usp_System_GetEventLog_List = 15513
    usp_GetEventLog_Sage = 15527
    usp_GetProductType_SimpleList = 15528
    usp_SaveContactLog_Client = 15529
    usp_SaveContactLog_Supplier = 15530
    usp_System_ProcessDBSchedule_Cancel = 15567
    usp_GetDeliveryOrderLine_List = 15614
    usp_GetProduct_BySalesOrder = 15622
    usp_GetCreditType_PurchaseOrderAction = 15624
    usp_GetCreditType_SalesOrderAction = 15625
    usp_SaveSalesOrder_Delivery = 15656
    usp_GetContact_ClientDefault = 15658
    usp_GetPurchaseOrder_RecipientList = 15660
    usp_ProcessSalesOrder_Cancel = 15675
    usp_GetContactLog_List = 15678
    usp_GetContactLogStatus = 15679
    usp_SaveSalesOrderLine_GiftVoucher = 15699
    usp_SaveSalesOrderLine_DutyPaid = 15701
    usp_SaveSalesOrderLine_Broking = 15704
    usp_SaveSalesOrderLine_Bonded = 15705
    usp_System_GetDBScheduler_List = 15713
    usp_GetDirectDebitScheduleType = 15757
    usp_GetClient_DirectDebitList = 15758
    usp_GetSalesOrder_InvoiceReport = 15798
    usp_SaveProduct_Additional = 15865
    usp_SaveProduct_TastingNotes = 15867
    usp_ProcessProductLocation_Populate = 15896
    usp_ProcessBondedStockSaleSummary_Populate = 15904
    usp_GetBondedStockSaleSummary_List = 15905
    usp_GetLocation_CompositeList = 15983
    usp_GetSalesOrderLine_ShortQty = 15988
    usp_GetStockTarget_List = 15989
    usp_SaveSupplierPrice_Update = 15991
    usp_SaveProduct_Flags = 15995
    usp_GetProducer_List = 16331
    usp_GetEventLog_WooCommerce = 16392
    usp_GetProduct_FlagList = 16395
    usp_GetPurchaseOrderLine_AnalysisList = 16567
    usp_Permissions_SaveDBUser_Options = 16571
    usp_ProcessClient_WooCommerce = 16679
    usp_ProcessContact_WooCommerce = 16680
    usp_SaveSalesOrder_DeliveryAddress = 16686
    usp_SaveSalesOrder_InvoiceAddress = 16687
    usp_GetVoucherNo_Search = 16732
    usp_GetSalesOrder_Report = 16752
    usp_Permissions_GetDBUser_ByUserName = 17115
    usp_Permissions_GetDBUser_List = 17116
    usp_ProcessSalesOrderLineTotal_Populate = 17120
    usp_GetSalesOrderLine_PendingList = 17121
    usp_GetProductItemCost_List = 17179
    usp_GetStocktakeItem_InvalidCorrectionList = 17182
    usp_Admin_ProcessDropAllFunctions = 17301
    usp_DeleteDeliveryMethod = 17419
    usp_GetDeliveryMethod = 17420
    usp_SaveDeliveryMethod = 17421
    usp_DeleteDeliveryItemCost = 17422
    usp_GetDeliveryItemCost = 17423
    usp_SaveDeliveryItemCost = 17424
    usp_DeleteDeliveryBandCost = 17425
    usp_GetDeliveryBandCost = 17426
    usp_SaveDeliveryBandCost = 17427
    usp_GetDeliveryCostType = 17428
    usp_GetDeliveryMethod_List = 17429
    usp_Permissions_GetDBUserRoleSecurity_List = 17434
    usp_GetPurchaseOrder_GRNIAnalysisList = 17728
    usp_GetClientReceipt_BalanceList = 17729
    usp_GetProduct_ByClientID = 17777
    usp_GetBondedPickList_List = 17912
    usp_ProcessDBUserProduct_Add = 17913
    usp_ProcessDBUserProduct_Clear = 17914
    usp_GetProduct_LabelList = 17915
    usp_GetMovement_LocationStock_DutyPaidList = 17945
    usp_GetMovement_LocationStockList = 17946
    usp_GetMovement_TotalStockList = 17948
    usp_Permissions_GetDBUserRoleSecurity_IsFullAccess = 18035
    usp_GetEventLog_WooCommerceFullSync = 18109
    usp_GetWooCommerceExport_Product = 18125
    usp_GetWooCommerceImport_Log = 18135
    usp_GetWooCommerceImport_LogCount = 18136
    usp_GetWooCommerceImport_LogList = 18137
    usp_GetWooCommerceImport_LogRetryList = 18138
    usp_ProcessWooCommerceExport_Calc = 18139
    usp_ProcessWooCommerceExport_CategorySent = 18140
    usp_ProcessWooCommerceExport_ProductSent = 18141
    usp_ProcessWooCommerceExport_TagSent = 18142
    usp_ProcessWooCommerceImport_Log = 18145
    usp_ProcessWooCommerceImport_LogRetry = 18146
    usp_GetWooCommerceExport_Category = 18152
    usp_GetWooCommerceExport_ProductAttribute = 18153
    usp_GetWooCommerceExport_ProductCategory = 18154
    usp_GetWooCommerceExport_ProductTag = 18155
    usp_GetWooCommerceExport_Tag = 18156
    usp_ProcessWooCommerceImport_ClearCategory = 18157
    usp_ProcessWooCommerceImport_ClearProduct = 18158
    usp_ProcessWooCommerceImport_ClearTag = 18159
    usp_SaveWooCommerceImport_Category = 18160
    usp_SaveWooCommerceImport_Product = 18161
    usp_SaveWooCommerceImport_Tag = 18162
    usp_ProcessWooCommerceExport_Refresh = 18165
    usp_Permissions_GetDBUser_ForcedLogOut = 18258
    usp_Permissions_ProcessDBUser_CheckPassword = 18262
    usp_Permissions_ProcessDBUser_ForcedLogOutDateTime = 18263
    usp_Permissions_ProcessDBUser_PasswordResetEmailSent = 18266
    usp_Permissions_ProcessDBUser_SqlLoginAgentPassword = 18269
    usp_Permissions_ProcessDBUserRoleSecurity_Refresh = 18272
    usp_Permissions_SaveDBUserPassword = 18273
    usp_GetPickList_List = 18409
    usp_GetProductPrice_List = 18420
    usp_GetSupplierPrice_List = 18421
    usp_Admin_ProcessDatabaseBackup = 18448
    usp_Permissions_GetPermissions_Web = 18449
    usp_GetBondedStockSummary = 18454
    usp_ProcessBondedStock_Multi = 18456
    usp_System_GetDBProcData = 18544
    usp_System_DeleteDBWebCacheExpiry = 18633
    usp_System_GetDBWebCacheExpiry = 18634
    usp_System_SaveDBWebCacheExpiry = 18635
    usp_GetWooCommerceExport_ProductBySKU = 18643
    usp_Permissions_GetUnauthorisedSession = 18714
    usp_GetPurchaseOrder_DeliveryCheckInList = 18885
    usp_GetPurchaseOrderLine_DeliveryCheckInList = 18886
    usp_System_GetLocalDateTime = 19005
    usp_GetSalesOrderLine_VCISList = 19314
    usp_Permissions_GetLoginSession = 19327
    usp_DeleteClientPriceGroup = 19363
    usp_System_GetConfig_Deployment = 19716
    usp_ProcessConfig_IsWebsiteActionNotification = 19785
    usp_ProcessConfig_MaskData = 19947
    usp_GetAddress_List = 20007
    usp_GetAddress_SalesOrderDeliveryList = 20022
    usp_GetAddress_SalesOrderInvoiceList = 20023
    usp_ProcessAddress_Copy = 20024
    usp_SaveAddress_SaleOrderDelivery = 20025
    usp_SaveAddress_SaleOrderInvoice = 20026
    usp_GetAddress_SalesOrderDelivery = 20028
    usp_GetAddress_SalesOrderInvoice = 20029
    usp_DeleteAddress = 20036
    usp_System_ProcessErrorLog_Overnight = 20075
    usp_System_ProcessEventLog_Overnight = 20076
    usp_System_ProcessLoginSession_Overnight = 20077
    usp_System_GetEventLog_DeploymentList = 20109
    usp_GetRegion_SimpleList = 20136
    usp_GetCommType = 20174
    usp_System_ProcessOvernight = 20223
    usp_GetPurchaseOrderLine_StockReturnList = 20375
    usp_GetBondedPickListItem_List = 20453
    usp_DeleteSupplierQuote = 20750
    usp_System_GetConfig_WebStatus = 20859
    usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime = 20881
    usp_ProcessMovement_PurchaseStockReturn_Warning = 20941
    usp_Permissions_GetSQLUser_Invalid = 20995
    usp_Permissions_GetSQLUser_Missing = 20996
    usp_Permissions_GetDBUser_SQLServerList = 21172
    usp_GetDBUser_SimpleList = 21223
    usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending = 21224
    usp_Permissions_GetDBUser_IsVerifyEmailPending = 21226
    usp_Permissions_ProcessDBUser_DeleteIsNotVerified = 21227
    usp_Permissions_ProcessDBUser_PasswordResetRequest = 21228
    usp_Permissions_ProcessDBUser_PasswordResetRequestAll = 21229
    usp_Permissions_ProcessDBUser_Unauthorised = 21232
    usp_Permissions_ProcessDBUser_ValidateCode = 21233
    usp_Permissions_ProcessDBUser_Verified = 21234
    usp_Permissions_ProcessDBUser_VerifyEmailSent = 21235
    usp_Permissions_ProcessDBUser_VerifyRequest = 21236
    usp_Permissions_ProcessLogin = 21237
    usp_ProcessConfig_IsSecurityRefresh = 21238
    usp_System_ProcessDBUser_ClearPasswordReset = 21239
    usp_System_GetWebsiteAction = 21315
    usp_Permissions_ProcessDBUserPassword_IsCurrent = 21359
    usp_System_GetConfig_SMSAlertRecipientList = 21496
    usp_System_GetErrorLog_SQLTimeoutAlertText = 21497
    usp_System_GetErrorLog_SQLTimeoutList = 21498
    usp_System_GetConfig_UpdateScript = 21574
    usp_System_GetRemoteServer_UpdateScript = 21575
    usp_System_GetDBScheduleJob_IsBlackOutTime = 21600
    usp_Permissions_GetDBUserRole_InvalidSQLRole = 21647
    usp_Permissions_GetDBUserRole_MissingSQLRole = 21648
    usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending = 21799
    usp_Permissions_GetTwoFactorDevice = 21800
    usp_Permissions_GetTwoFactorType = 21801
    usp_Permissions_ProcessDBUser_TwoFactorAccessCode = 21802
    usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest = 21803
    usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent = 21804
    usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest = 21805
    usp_System_ProcessTwoFactorDevice_Overnight = 21806
    usp_ProcessSalesOrder_CancelConfirmedSalesOrder = 21938
    usp_System_ProcessConfig_AzureLevelElevatedDateTime = 21970
  End Enum
  ''' <summary>
  ''' Member names here, such as ExecProcOvernight or SQLTimeoutAlert, reappear in DBScheduleJob
  ''' below with a database part appended.
  ''' </summary>
  Public Enum DBScheduleJobDef
    CustomSageExport = 31
    CustomSageImport = 32
    CustomSageQuickSync = 33
    CustomWooCommerceExport = 139
    CustomWooCommerceSalesOrderImport = 172
    CustomWooCommerceExportFullSync = 173
    CustomWooCommerceExportFullSyncPreview = 175
    ExecProcLoginSessionOvernight = 278
    ExecProcErrorLogRetry = 279
    ExecProcEventLogOvernight = 280
    ExecProcErrorLogOvernight = 281
    ExecProcRefreshIndexes = 282
    ExecProcAddressDeleteOrphans = 286
    ExecProcBondedStockSaleSummaryPopulate = 564
    ExecProcMovementCalcIsCurrent = 565
    ExecProcProductLocationPopulate = 567
    ExecProcProductCalcAvgCostPrice = 568
    ExecProcSalesOrderLineTotalPopulate = 569
    ExecProcBrokingBondedStockCalcStockQty = 570
    ExecProcClientCalcBalance = 571
    ExecProcClientPriceDaysSinceLastSale = 572
    ExecProcMovementPopulateCurrentStock = 585
    SecurityRefresh = 596
    ExecProcOvernight = 614
    ExecProcDBUserDeleteIsNotVerified = 688
    SQLTimeoutAlert = 703
  End Enum
  ''' <summary>
  ''' Each name is a DBScheduleJobDef name followed by a database part, for example
  ''' ExecProcOvernight (614) becoming ExecProcOvernightWWTEST (1950) and ExecProcOvernightWWQA
  ''' (2024). Nothing in these numbers links a job to its def, so the pairing rests on the name
  ''' alone.
  ''' </summary>
  Public Enum DBScheduleJob

    ExecProcRefreshIndexesjhzx0qn7udWW = 367
    SecurityRefreshWWTEST = 673
    SecurityRefreshjhzx0qn7udWW = 674
    ExecProcErrorLogRetryjhzx0qn7udWW = 850
    ExecProcMovementCalcIsCurrentWWTEST = 959
    CustomSageImportjhzx0qn7udWW = 963
    CustomSageImportWWTEST = 964
    CustomSageExportWWTEST = 966
    CustomSageExportjhzx0qn7udWW = 967
    CustomSageQuickSyncWWTEST = 969
    CustomSageQuickSyncjhzx0qn7udWW = 970
    ExecProcProductLocationPopulatejhzx0qn7udWW = 994
    ExecProcMovementCalcIsCurrentjhzx0qn7udWW = 1000
    ExecProcBondedStockSaleSummaryPopulatejhzx0qn7udWW = 1008
    CustomWooCommerceExportWWTEST = 1026
    CustomWooCommerceExportjhzx0qn7udWW = 1028
    CustomWooCommerceSalesOrderImportWWTEST = 1133
    CustomWooCommerceSalesOrderImportjhzx0qn7udWW = 1134
    CustomWooCommerceExportFullSyncWWTEST = 1238
    CustomWooCommerceExportFullSyncPreviewWWTEST = 1239
    CustomWooCommerceExportFullSyncjhzx0qn7udWW = 1240
    CustomWooCommerceExportFullSyncPreviewjhzx0qn7udWW = 1241
    ExecProcErrorLogOvernightjhzx0qn7udWW = 1612
    ExecProcEventLogOvernightjhzx0qn7udWW = 1614
    ExecProcLoginSessionOvernightjhzx0qn7udWW = 1616
    ExecProcProductCalcAvgCostPricejhzx0qn7udWW = 1618
    ExecProcSalesOrderLineTotalPopulatejhzx0qn7udWW = 1620
    ExecProcBrokingBondedStockCalcStockQtyjhzx0qn7udWW = 1622
    ExecProcClientCalcBalancejhzx0qn7udWW = 1624
    ExecProcAddressDeleteOrphansjhzx0qn7udWW = 1626
    ExecProcClientPriceDaysSinceLastSalejhzx0qn7udWW = 1628
    ExecProcRefreshIndexesWWTEST = 1710
    ExecProcErrorLogRetryWWTEST = 1715
    ExecProcProductLocationPopulateWWTEST = 1722
    ExecProcBondedStockSaleSummaryPopulateWWTEST = 1723
    ExecProcErrorLogOvernightWWTEST = 1828
    ExecProcEventLogOvernightWWTEST = 1829
    ExecProcLoginSessionOvernightWWTEST = 1830
    ExecProcProductCalcAvgCostPriceWWTEST = 1831
    ExecProcSalesOrderLineTotalPopulateWWTEST = 1832
    ExecProcBrokingBondedStockCalcStockQtyWWTEST = 1833
    ExecProcClientCalcBalanceWWTEST = 1834
    ExecProcAddressDeleteOrphansWWTEST = 1835
    ExecProcClientPriceDaysSinceLastSaleWWTEST = 1836
    ExecProcOvernightjhzx0qn7udWW = 1949
    ExecProcOvernightWWTEST = 1950
    CustomSageImportWWQA = 1969
    CustomSageExportWWQA = 1970
    CustomSageQuickSyncWWQA = 1971
    CustomWooCommerceExportWWQA = 1973
    CustomWooCommerceSalesOrderImportWWQA = 1974
    CustomWooCommerceExportFullSyncWWQA = 1975
    CustomWooCommerceExportFullSyncPreviewWWQA = 1976
    SecurityRefreshWWQA = 1979
    ExecProcRefreshIndexesWWQA = 1983
    ExecProcErrorLogRetryWWQA = 1988
    ExecProcProductLocationPopulateWWQA = 1990
    ExecProcMovementCalcIsCurrentWWQA = 1991
    ExecProcBondedStockSaleSummaryPopulateWWQA = 1992
    ExecProcErrorLogOvernightWWQA = 1994
    ExecProcEventLogOvernightWWQA = 1995
    ExecProcLoginSessionOvernightWWQA = 1996
    ExecProcProductCalcAvgCostPriceWWQA = 1997
    ExecProcSalesOrderLineTotalPopulateWWQA = 1998
    ExecProcBrokingBondedStockCalcStockQtyWWQA = 1999
    ExecProcClientCalcBalanceWWQA = 2000
    ExecProcAddressDeleteOrphansWWQA = 2001
    ExecProcClientPriceDaysSinceLastSaleWWQA = 2002
    ExecProcOvernightWWQA = 2024
    ExecProcMovementPopulateCurrentStockjhzx0qn7udWW = 2187
    ExecProcMovementPopulateCurrentStockWWTEST = 2188
    ExecProcMovementPopulateCurrentStockWWQA = 2189
    ExecProcDBUserDeleteIsNotVerifiedjhzx0qn7udWW = 2259
    ExecProcDBUserDeleteIsNotVerifiedWWTEST = 2260
    ExecProcDBUserDeleteIsNotVerifiedWWQA = 2261
    ''' <summary>
    ''' SQLTimeoutAlert (703 in DBScheduleJobDef) has only this one job member. Other defs have up
    ''' to three, one for each database suffix.
    ''' </summary>
    SQLTimeoutAlertjhzx0qn7udWW = 2311
  End Enum
  ''' <summary>
  ''' System is 74 here but 8 in DBUserRole, and Admin is 76 here but 1 there. Security-group and
  ''' role numbers must not be swapped even where the names match.
  ''' </summary>
  Public Enum DBSecurityGroup
    System = 74
    UniversalFullAccess = 75
    Admin = 76
  End Enum

End Module
End Namespace
