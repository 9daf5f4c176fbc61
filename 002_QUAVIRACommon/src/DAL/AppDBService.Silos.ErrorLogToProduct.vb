Namespace DAL
Partial Public Class AppDBService

    ''' <summary>
    ''' Each accessor property in this class follows the same rule: the accessor is created on the
    ''' first read and the same instance is returned on every later read. Callers therefore share
    ''' one accessor per area for the life of this service instance.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText As Silos.ErrorLog_SQLTimeoutAlertText.API
        Get
            ' If the constructor throws, the field stays Nothing and the flag is not set, so the
            ' next read tries to build the accessor again. AppDbCredentials is read only on the
            ' read that creates the accessor, so a later change to DBConnection.AppDbCredentials
            ' does not reach an accessor that already exists.
            If _errorLog_SQLTimeoutAlertText Is Nothing Then _errorLog_SQLTimeoutAlertText = New Silos.ErrorLog_SQLTimeoutAlertText.API(DBConnection.AppDbCredentials)
            ' The flag is set only after the field has been assigned, so a True flag always means
            ' the field holds an instance. Setting the flag before the If would leave it True
            ' after a failed construction. It is set again on every read and the getter never sets
            ' it back to False.
            _errorLog_SQLTimeoutAlertText_IsInstantiated = True
            ' The getter returns the stored field rather than a fresh object. Three reads in a row
            ' therefore run the constructor once, write the flag three times and hand back the
            ' same reference each time.
            Return _errorLog_SQLTimeoutAlertText
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never creates the accessor, unlike the property below. It tells whether
    ''' the getter has run at least once without causing a construction.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutList_IsInstantiated As Boolean
        Get
            ' This getter only returns the backing Boolean and has no branch, so it builds
            ' nothing. Checking it before and after some call shows whether that call read
            ' ErrorLog_SQLTimeoutList.
            Return _errorLog_SQLTimeoutList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The property is ReadOnly, so callers can get the accessor but cannot put a different one in
    ''' its place. In this file, this getter is the only code that writes the field or its flag.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutList As Silos.ErrorLog_SQLTimeoutList.API
        Get
            ' Same check, create, flag and return order as above. The order matters for the same
            ' reason.
            If _errorLog_SQLTimeoutList Is Nothing Then _errorLog_SQLTimeoutList = New Silos.ErrorLog_SQLTimeoutList.API(DBConnection.AppDbCredentials)
            ' This line runs on every read, not just the first. The If above is written on one
            ' line, so it covers only the assignment, and the flag write that follows is outside
            ' the condition.
            _errorLog_SQLTimeoutList_IsInstantiated = True
            ' If the constructor above threw, control never reaches this line. The caller gets the
            ' exception instead of Nothing, and the field stays empty for the next attempt.
            Return _errorLog_SQLTimeoutList
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag has no side effect. It changes to True only through the ErrorType getter.
    ''' </summary>
    Public ReadOnly Property ErrorType_IsInstantiated As Boolean
        Get
            ' The stored flag is returned as it is. A caller can check it to avoid code that would
            ' otherwise cause an ErrorType accessor to be built only to test for it.
            Return _errorType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Credentials reach Silos.ErrorType.API once, as the only argument to its constructor. That
    ''' happens on the read that finds the field empty, and later reads pass nothing.
    ''' </summary>
    Public ReadOnly Property ErrorType As Silos.ErrorType.API
        Get
            ' Because the If is on one line, DBConnection.AppDbCredentials is not evaluated at all
            ' on a read that finds the field already set. Only the first successful read depends
            ' on it.
            If _errorType Is Nothing Then _errorType = New Silos.ErrorType.API(DBConnection.AppDbCredentials)
            ' This line is reached whether the line above built a new instance or skipped
            ' construction. It is not reached if construction threw.
            _errorType_IsInstantiated = True
            ' A caller that stores this result and one that reads the property again later hold
            ' the same object, because the field is not replaced once it is set.
            Return _errorType
        End Get
    End Property

    ''' <summary>
    ''' Each event-log accessor from here on is created on its own. Reading one never creates
    ''' another, so each flag has to be checked separately.
    ''' </summary>
    Public ReadOnly Property EventLog_IsInstantiated As Boolean
        Get
            ' This getter is a plain read of the flag. Unlike EventLog, it has no condition and
            ' creates nothing.
            Return _eventLog_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This getter passes only the credentials to Silos.EventLog.API. The accessor is built on the
    ''' first read through this property, not ahead of time by the code in this file.
    ''' </summary>
    Public ReadOnly Property EventLog As Silos.EventLog.API
        Get
            ' The first read of EventLog creates only this accessor. EventLog_List, EventLog_Notes
            ' and the other event-log accessors stay uncreated until they are read themselves.
            If _eventLog Is Nothing Then _eventLog = New Silos.EventLog.API(DBConnection.AppDbCredentials)
            ' The flag is written after the field, so code that sees the flag True can read
            ' EventLog and get the stored instance without a construction.
            _eventLog_IsInstantiated = True
            ' The result is the cached field. Between the second read and any later read, no new
            ' EventLog.API object is created by this getter.
            Return _eventLog
        End Get
    End Property

    ''' <summary>
    ''' True only after EventLog_AutoComplete has been read at least once. It says nothing about
    ''' EventLog or the other event-log accessors.
    ''' </summary>
    Public ReadOnly Property EventLog_AutoComplete_IsInstantiated As Boolean
        Get
            ' This getter reads the backing flag only. If the EventLog_AutoComplete constructor
            ' throws on every attempt, this flag keeps its prior value, because the getter below
            ' never reaches its flag write.
            Return _eventLog_AutoComplete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This accessor follows the same check, create, flag and return steps as the others. It has
    ''' its own field, so the accessors created earlier in this file are not reused here.
    ''' </summary>
    Public ReadOnly Property EventLog_AutoComplete As Silos.EventLog_AutoComplete.API
        Get
            ' Worked case: the first read throws and leaves the field Nothing. The second read
            ' builds the instance and sets the flag. The third read finds the field filled and
            ' skips construction.
            If _eventLog_AutoComplete Is Nothing Then _eventLog_AutoComplete = New Silos.EventLog_AutoComplete.API(DBConnection.AppDbCredentials)
            _eventLog_AutoComplete_IsInstantiated = True
            Return _eventLog_AutoComplete
        End Get
    End Property

    ''' <summary>
    ''' This flag is written only by the EventLog_Complete getter below, and only with True. Within
    ''' this file, once it reads True it does not change back.
    ''' </summary>
    Public ReadOnly Property EventLog_Complete_IsInstantiated As Boolean
        Get
            Return _eventLog_Complete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The cost of constructing Silos.EventLog_Complete.API falls on whichever caller reads this
    ''' property first. Every later caller gets the stored instance without that cost.
    ''' </summary>
    Public ReadOnly Property EventLog_Complete As Silos.EventLog_Complete.API
        Get
            ' The credentials are read at construction time. Suppose EventLog was first read
            ' before DBConnection.AppDbCredentials changed, and this property after the change.
            ' Then the two accessors were built from different credentials.
            If _eventLog_Complete Is Nothing Then _eventLog_Complete = New Silos.EventLog_Complete.API(DBConnection.AppDbCredentials)
            _eventLog_Complete_IsInstantiated = True
            ' A repeated read returns the instance stored by the first successful read. The getter
            ' has no path that clears or rebuilds it.
            Return _eventLog_Complete
        End Get
    End Property

    ''' <summary>
    ''' This getter returns the flag that only the EventLog_DeploymentList getter sets. Reading
    ''' EventLog, EventLog_Complete or EventLog_List leaves it as it was.
    ''' </summary>
    Public ReadOnly Property EventLog_DeploymentList_IsInstantiated As Boolean
        Get
            Return _eventLog_DeploymentList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading this property builds at most one object, the Silos.EventLog_DeploymentList.API
    ''' instance, and only while its field is still Nothing.
    ''' </summary>
    Public ReadOnly Property EventLog_DeploymentList As Silos.EventLog_DeploymentList.API
        Get
            ' Construction is the only step here that can fail. The field assignment happens only
            ' after the constructor returns, so a half-built object is never stored.
            If _eventLog_DeploymentList Is Nothing Then _eventLog_DeploymentList = New Silos.EventLog_DeploymentList.API(DBConnection.AppDbCredentials)
            _eventLog_DeploymentList_IsInstantiated = True
            Return _eventLog_DeploymentList
        End Get
    End Property

    ''' <summary>
    ''' This getter returns the flag for EventLog_List. EventLog_IsInstantiated is a separate flag,
    ''' so the two must be checked one by one when both matter.
    ''' </summary>
    Public ReadOnly Property EventLog_List_IsInstantiated As Boolean
        Get
            Return _eventLog_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Separate accessor from EventLog, with its own field and flag. Having one of them does not
    ''' imply the other exists.
    ''' </summary>
    Public ReadOnly Property EventLog_List As Silos.EventLog_List.API
        Get
            ' The condition tests this accessor's own field, so an existing EventLog instance has
            ' no effect on whether this one is built.
            If _eventLog_List Is Nothing Then _eventLog_List = New Silos.EventLog_List.API(DBConnection.AppDbCredentials)
            _eventLog_List_IsInstantiated = True
            ' The stored Silos.EventLog_List.API is returned, the same reference on every read
            ' once the field is set.
            Return _eventLog_List
        End Get
    End Property

    ''' <summary>
    ''' This getter reads the EventLog_Notes flag without side effects. It is set only by reading
    ''' EventLog_Notes itself.
    ''' </summary>
    Public ReadOnly Property EventLog_Notes_IsInstantiated As Boolean
        Get
            Return _eventLog_Notes_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The steps match the other accessors: check the field, build it if it is empty, mark the
    ''' flag, then return the field. Keep that order when editing.
    ''' </summary>
    Public ReadOnly Property EventLog_Notes As Silos.EventLog_Notes.API
        Get
            ' Nothing is built when the field already holds a value, so repeated reads of
            ' EventLog_Notes cost only a null check and a flag write.
            If _eventLog_Notes Is Nothing Then _eventLog_Notes = New Silos.EventLog_Notes.API(DBConnection.AppDbCredentials)
            _eventLog_Notes_IsInstantiated = True
            Return _eventLog_Notes
        End Get
    End Property

    ''' <summary>
    ''' This getter returns the stored flag for EventLog_Overnight. Reading Overnight or
    ''' LoginSession_Overnight has no effect on it.
    ''' </summary>
    Public ReadOnly Property EventLog_Overnight_IsInstantiated As Boolean
        Get
            Return _eventLog_Overnight_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The accessor gets the credentials that are current on its first read. Later changes to
    ''' DBConnection.AppDbCredentials are not passed on by this getter.
    ''' </summary>
    Public ReadOnly Property EventLog_Overnight As Silos.EventLog_Overnight.API
        Get
            ' The check, the construction and the assignment all sit on one line. The flag write
            ' is the separate statement on the next line.
            If _eventLog_Overnight Is Nothing Then _eventLog_Overnight = New Silos.EventLog_Overnight.API(DBConnection.AppDbCredentials)
            _eventLog_Overnight_IsInstantiated = True
            Return _eventLog_Overnight
        End Get
    End Property

    ''' <summary>
    ''' This getter returns the backing flag for EventLog_Sage and does not touch the accessor
    ''' field.
    ''' </summary>
    Public ReadOnly Property EventLog_Sage_IsInstantiated As Boolean
        Get
            Return _eventLog_Sage_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read creates Silos.EventLog_Sage.API. Every later read returns that object, and
    ''' the other event-log fields stay as they are.
    ''' </summary>
    Public ReadOnly Property EventLog_Sage As Silos.EventLog_Sage.API
        Get
            ' The constructor runs only while _eventLog_Sage is Nothing. After it succeeds once,
            ' this line does nothing more than test the field.
            If _eventLog_Sage Is Nothing Then _eventLog_Sage = New Silos.EventLog_Sage.API(DBConnection.AppDbCredentials)
            _eventLog_Sage_IsInstantiated = True
            Return _eventLog_Sage
        End Get
    End Property

    ''' <summary>
    ''' This flag is set by reading EventLog_WooCommerce. It gives no sign of whether
    ''' EventLog_WooCommerceFullSync exists.
    ''' </summary>
    Public ReadOnly Property EventLog_WooCommerce_IsInstantiated As Boolean
        Get
            Return _eventLog_WooCommerce_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Each read of this property returns the one stored Silos.EventLog_WooCommerce.API. The
    ''' property offers no way to ask for a new instance.
    ''' </summary>
    Public ReadOnly Property EventLog_WooCommerce As Silos.EventLog_WooCommerce.API
        Get
            ' The test is against this accessor's own field. An EventLog_WooCommerceFullSync
            ' instance being present does not skip construction here.
            If _eventLog_WooCommerce Is Nothing Then _eventLog_WooCommerce = New Silos.EventLog_WooCommerce.API(DBConnection.AppDbCredentials)
            _eventLog_WooCommerce_IsInstantiated = True
            Return _eventLog_WooCommerce
        End Get
    End Property

    ''' <summary>
    ''' Separate from EventLog_WooCommerce. Reading that accessor leaves this flag False.
    ''' </summary>
    Public ReadOnly Property EventLog_WooCommerceFullSync_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag and creates nothing, so it can be called freely
            ' before deciding whether to read EventLog_WooCommerceFullSync.
            Return _eventLog_WooCommerceFullSync_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This accessor is built on its first read, with the credentials current at that time, and
    ''' kept for the life of the service instance.
    ''' </summary>
    Public ReadOnly Property EventLog_WooCommerceFullSync As Silos.EventLog_WooCommerceFullSync.API
        Get
            ' Worked case: EventLog_WooCommerce is read twice and this property once. That makes
            ' two separate constructions, one for each type, and both flags end up True.
            If _eventLog_WooCommerceFullSync Is Nothing Then _eventLog_WooCommerceFullSync = New Silos.EventLog_WooCommerceFullSync.API(DBConnection.AppDbCredentials)
            _eventLog_WooCommerceFullSync_IsInstantiated = True
            Return _eventLog_WooCommerceFullSync
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag has no side effect. It changes to True only through the EventStatus
    ''' getter.
    ''' </summary>
    Public ReadOnly Property EventStatus_IsInstantiated As Boolean
        Get
            ' The flag is returned as it is. Because the EventStatus getter writes it only after a
            ' successful assignment, True here means a later read of EventStatus will not
            ' construct.
            Return _eventStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This getter has the same lazy shape. The first read pays for the Silos.EventStatus.API
    ''' constructor, and later reads return the cached object.
    ''' </summary>
    Public ReadOnly Property EventStatus As Silos.EventStatus.API
        Get
            ' When the field is already set, this line neither reads the credentials nor calls the
            ' constructor.
            If _eventStatus Is Nothing Then _eventStatus = New Silos.EventStatus.API(DBConnection.AppDbCredentials)
            _eventStatus_IsInstantiated = True
            Return _eventStatus
        End Get
    End Property

    ''' <summary>
    ''' This getter returns the ExciseCode flag. Its only writer in this file is the ExciseCode
    ''' getter, which writes True.
    ''' </summary>
    Public ReadOnly Property ExciseCode_IsInstantiated As Boolean
        Get
            Return _exciseCode_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The Silos.ExciseCode.API instance is created on demand, so a service that never reads this
    ''' property never builds one through this getter.
    ''' </summary>
    Public ReadOnly Property ExciseCode As Silos.ExciseCode.API
        Get
            ' The assignment takes place only after the constructor returns. An exception leaves
            ' _exciseCode unchanged, and the flag line below is skipped.
            If _exciseCode Is Nothing Then _exciseCode = New Silos.ExciseCode.API(DBConnection.AppDbCredentials)
            _exciseCode_IsInstantiated = True
            Return _exciseCode
        End Get
    End Property

    ''' <summary>
    ''' This getter reads the HourOfDay flag without creating the accessor.
    ''' </summary>
    Public ReadOnly Property HourOfDay_IsInstantiated As Boolean
        Get
            Return _hourOfDay_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read of HourOfDay builds its accessor with the current credentials, and each later
    ''' read returns that same object.
    ''' </summary>
    Public ReadOnly Property HourOfDay As Silos.HourOfDay.API
        Get
            ' The one-line If makes construction conditional while keeping the flag write
            ' unconditional.
            If _hourOfDay Is Nothing Then _hourOfDay = New Silos.HourOfDay.API(DBConnection.AppDbCredentials)
            _hourOfDay_IsInstantiated = True
            Return _hourOfDay
        End Get
    End Property

    ''' <summary>
    ''' This getter returns the stored flag for LocalDateTime and has no other effect.
    ''' </summary>
    Public ReadOnly Property LocalDateTime_IsInstantiated As Boolean
        Get
            Return _localDateTime_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The Silos.LocalDateTime.API instance is cached in its own field, apart from HourOfDay and
    ''' every other accessor here.
    ''' </summary>
    Public ReadOnly Property LocalDateTime As Silos.LocalDateTime.API
        Get
            ' On a read that finds the field set, AppDbCredentials is not consulted. Any value it
            ' held at first construction is the one this accessor was given.
            If _localDateTime Is Nothing Then _localDateTime = New Silos.LocalDateTime.API(DBConnection.AppDbCredentials)
            _localDateTime_IsInstantiated = True
            Return _localDateTime
        End Get
    End Property

    ''' <summary>
    ''' Each location accessor from here on is created on its own. Reading Location does not create
    ''' Location_List, Location_SimpleList or the other location accessors.
    ''' </summary>
    Public ReadOnly Property Location_IsInstantiated As Boolean
        Get
            ' This getter returns the Location flag only. Each Location_* accessor below keeps a
            ' flag of its own.
            Return _location_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Location As Silos.Location.API
        Get
            ' The credentials are passed once, when the field is still Nothing. Every later read
            ' returns the stored instance unchanged.
            If _location Is Nothing Then _location = New Silos.Location.API(DBConnection.AppDbCredentials)
            ' The flag is set after the field and again on each later read. Moving it above the If
            ' would make it True even when construction fails.
            _location_IsInstantiated = True
            Return _location
        End Get
    End Property

    ''' <summary>
    ''' True only after Location_ByBondedPickListType has been read. It is independent of the other
    ''' location flags.
    ''' </summary>
    Public ReadOnly Property Location_ByBondedPickListType_IsInstantiated As Boolean
        Get
            ' This getter reads the flag as stored. Creating Location or Location_List does not
            ' change it.
            Return _location_ByBondedPickListType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The constructor gets only the credentials. Whatever selects locations by bonded pick-list
    ''' type happens inside Silos.Location_ByBondedPickListType.API, not in this getter.
    ''' </summary>
    Public ReadOnly Property Location_ByBondedPickListType As Silos.Location_ByBondedPickListType.API
        Get
            ' This accessor is built once, on the first read that finds the field empty, and is
            ' then reused.
            If _location_ByBondedPickListType Is Nothing Then _location_ByBondedPickListType = New Silos.Location_ByBondedPickListType.API(DBConnection.AppDbCredentials)
            _location_ByBondedPickListType_IsInstantiated = True
            Return _location_ByBondedPickListType
        End Get
    End Property

    Public ReadOnly Property Location_ByStockType_IsInstantiated As Boolean
        Get
            ' This getter returns the Location_ByStockType flag, which is written only by its own
            ' getter.
            Return _location_ByStockType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This accessor has the same lazy, cached behaviour as the other location accessors. It has
    ''' its own instance, which is not shared with Location_ByBondedPickListType.
    ''' </summary>
    Public ReadOnly Property Location_ByStockType As Silos.Location_ByStockType.API
        Get
            If _location_ByStockType Is Nothing Then _location_ByStockType = New Silos.Location_ByStockType.API(DBConnection.AppDbCredentials)
            _location_ByStockType_IsInstantiated = True
            Return _location_ByStockType
        End Get
    End Property

    Public ReadOnly Property Location_CompositeList_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag for Location_CompositeList without building
            ' anything.
            Return _location_CompositeList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Location_CompositeList As Silos.Location_CompositeList.API
        Get
            ' Worked case: reading Location_CompositeList, then Location_SimpleList, builds two
            ' objects. Reading Location_CompositeList again afterwards builds nothing new.
            If _location_CompositeList Is Nothing Then _location_CompositeList = New Silos.Location_CompositeList.API(DBConnection.AppDbCredentials)
            _location_CompositeList_IsInstantiated = True
            Return _location_CompositeList
        End Get
    End Property

    Public ReadOnly Property Location_List_IsInstantiated As Boolean
        Get
            ' This getter returns the Location_List flag. Its value is independent of
            ' Location_IsInstantiated.
            Return _location_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Location_List As Silos.Location_List.API
        Get
            ' Credentials are taken at the moment of first construction. If they changed after
            ' Location was built, Location_List gets the newer value and Location keeps the older
            ' one.
            If _location_List Is Nothing Then _location_List = New Silos.Location_List.API(DBConnection.AppDbCredentials)
            _location_List_IsInstantiated = True
            Return _location_List
        End Get
    End Property

    Public ReadOnly Property Location_SimpleList_IsInstantiated As Boolean
        Get
            ' This getter returns the Location_SimpleList flag as stored.
            Return _location_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Location_SimpleList As Silos.Location_SimpleList.API
        Get
            ' A failed construction here leaves the field Nothing, so the next read of
            ' Location_SimpleList tries the constructor again.
            If _location_SimpleList Is Nothing Then _location_SimpleList = New Silos.Location_SimpleList.API(DBConnection.AppDbCredentials)
            _location_SimpleList_IsInstantiated = True
            Return _location_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' LocationType has its own field and flag, separate from the Location accessors above.
    ''' </summary>
    Public ReadOnly Property LocationType_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag. The Location flags above do not set it.
            Return _locationType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property LocationType As Silos.LocationType.API
        Get
            ' The condition tests _locationType alone, so an existing Location accessor does not
            ' stand in for this one.
            If _locationType Is Nothing Then _locationType = New Silos.LocationType.API(DBConnection.AppDbCredentials)
            _locationType_IsInstantiated = True
            Return _locationType
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag has no side effect. It changes to True only through the Login getter.
    ''' </summary>
    Public ReadOnly Property Login_IsInstantiated As Boolean
        Get
            ' This getter reads the Login flag only, and reading it does not create a Login
            ' accessor.
            Return _login_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Login As Silos.Login.API
        Get
            ' The Silos.Login.API instance is built on the first read and kept afterwards. This
            ' getter does not rebuild it after the credentials change.
            If _login Is Nothing Then _login = New Silos.Login.API(DBConnection.AppDbCredentials)
            _login_IsInstantiated = True
            Return _login
        End Get
    End Property

    ''' <summary>
    ''' Separate from Login and from LoginSession_Overnight. Each has its own field and flag.
    ''' </summary>
    Public ReadOnly Property LoginSession_IsInstantiated As Boolean
        Get
            ' This getter returns the LoginSession flag, which only the LoginSession getter
            ' writes.
            Return _loginSession_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property LoginSession As Silos.LoginSession.API
        Get
            ' The first read builds the accessor, and every following read returns it without
            ' running the constructor again.
            If _loginSession Is Nothing Then _loginSession = New Silos.LoginSession.API(DBConnection.AppDbCredentials)
            _loginSession_IsInstantiated = True
            Return _loginSession
        End Get
    End Property

    Public ReadOnly Property LoginSession_Overnight_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag for LoginSession_Overnight.
            Return _loginSession_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property LoginSession_Overnight As Silos.LoginSession_Overnight.API
        Get
            ' This accessor is created independently of LoginSession. Reading one of them makes no
            ' call to the other's constructor.
            If _loginSession_Overnight Is Nothing Then _loginSession_Overnight = New Silos.LoginSession_Overnight.API(DBConnection.AppDbCredentials)
            _loginSession_Overnight_IsInstantiated = True
            Return _loginSession_Overnight
        End Get
    End Property

    ''' <summary>
    ''' Each movement accessor from here on is created on its own. Reading Movement does not create
    ''' Movement_StockMove, Movement_CurrentStock or any other movement accessor, and the reverse
    ''' holds too.
    ''' </summary>
    Public ReadOnly Property Movement_IsInstantiated As Boolean
        Get
            ' This getter returns the Movement flag alone. Each Movement_* accessor below has a
            ' flag that must be checked on its own.
            Return _movement_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement As Silos.Movement.API
        Get
            ' Created on first read with the credentials current at that moment, then reused for
            ' every later read.
            If _movement Is Nothing Then _movement = New Silos.Movement.API(DBConnection.AppDbCredentials)
            _movement_IsInstantiated = True
            Return _movement
        End Get
    End Property

    Public ReadOnly Property Movement_BrokingStock_IsInstantiated As Boolean
        Get
            ' This getter reads the Movement_BrokingStock flag without side effects.
            Return _movement_BrokingStock_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_BrokingStock As Silos.Movement_BrokingStock.API
        Get
            ' The accessor is constructed on the first read and then reused for the life of this
            ' service instance.
            If _movement_BrokingStock Is Nothing Then _movement_BrokingStock = New Silos.Movement_BrokingStock.API(DBConnection.AppDbCredentials)
            _movement_BrokingStock_IsInstantiated = True
            Return _movement_BrokingStock
        End Get
    End Property

    Public ReadOnly Property Movement_CalcIsCurrent_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag for Movement_CalcIsCurrent.
            Return _movement_CalcIsCurrent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_CalcIsCurrent As Silos.Movement_CalcIsCurrent.API
        Get
            ' Like the others, this accessor is built only when its field is empty, using the
            ' credentials available at that moment.
            If _movement_CalcIsCurrent Is Nothing Then _movement_CalcIsCurrent = New Silos.Movement_CalcIsCurrent.API(DBConnection.AppDbCredentials)
            _movement_CalcIsCurrent_IsInstantiated = True
            Return _movement_CalcIsCurrent
        End Get
    End Property

    ''' <summary>
    ''' True only after Movement_CurrentStock has been read. Reading Movement_CurrentStock_Editor or
    ''' Movement_PopulateCurrentStock does not set it.
    ''' </summary>
    Public ReadOnly Property Movement_CurrentStock_IsInstantiated As Boolean
        Get
            Return _movement_CurrentStock_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_CurrentStock As Silos.Movement_CurrentStock.API
        Get
            ' The constructor runs once on success. After that, each read only tests the field,
            ' rewrites the flag and returns the stored object.
            If _movement_CurrentStock Is Nothing Then _movement_CurrentStock = New Silos.Movement_CurrentStock.API(DBConnection.AppDbCredentials)
            _movement_CurrentStock_IsInstantiated = True
            Return _movement_CurrentStock
        End Get
    End Property

    ''' <summary>
    ''' Separate from Movement_CurrentStock. Each one has its own instance and flag.
    ''' </summary>
    Public ReadOnly Property Movement_CurrentStock_Editor_IsInstantiated As Boolean
        Get
            Return _movement_CurrentStock_Editor_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_CurrentStock_Editor As Silos.Movement_CurrentStock_Editor.API
        Get
            ' This accessor has its own field, so an existing Movement_CurrentStock instance does
            ' not stop this one from being built on its first read.
            If _movement_CurrentStock_Editor Is Nothing Then _movement_CurrentStock_Editor = New Silos.Movement_CurrentStock_Editor.API(DBConnection.AppDbCredentials)
            _movement_CurrentStock_Editor_IsInstantiated = True
            Return _movement_CurrentStock_Editor
        End Get
    End Property

    Public ReadOnly Property Movement_DiscontinuationStock_IsInstantiated As Boolean
        Get
            ' This getter returns the Movement_DiscontinuationStock flag and does nothing else.
            Return _movement_DiscontinuationStock_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_DiscontinuationStock As Silos.Movement_DiscontinuationStock.API
        Get
            ' The accessor is created on demand. A program path that never reads this property
            ' never constructs it through this getter.
            If _movement_DiscontinuationStock Is Nothing Then _movement_DiscontinuationStock = New Silos.Movement_DiscontinuationStock.API(DBConnection.AppDbCredentials)
            _movement_DiscontinuationStock_IsInstantiated = True
            Return _movement_DiscontinuationStock
        End Get
    End Property

    Public ReadOnly Property Movement_LocationStock_DutyPaidList_IsInstantiated As Boolean
        Get
            Return _movement_LocationStock_DutyPaidList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_LocationStock_DutyPaidList As Silos.Movement_LocationStock_DutyPaidList.API
        Get
            ' The check, the construction and the assignment are all on this line. The flag is
            ' written on the next line, so it cannot turn True if this line throws.
            If _movement_LocationStock_DutyPaidList Is Nothing Then _movement_LocationStock_DutyPaidList = New Silos.Movement_LocationStock_DutyPaidList.API(DBConnection.AppDbCredentials)
            _movement_LocationStock_DutyPaidList_IsInstantiated = True
            Return _movement_LocationStock_DutyPaidList
        End Get
    End Property

    Public ReadOnly Property Movement_LocationStockList_IsInstantiated As Boolean
        Get
            ' This getter returns the Movement_LocationStockList flag. It is independent of the
            ' Movement_LocationStock_DutyPaidList flag above.
            Return _movement_LocationStockList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_LocationStockList As Silos.Movement_LocationStockList.API
        Get
            ' The first successful read stores the accessor, and later reads return that same
            ' reference.
            If _movement_LocationStockList Is Nothing Then _movement_LocationStockList = New Silos.Movement_LocationStockList.API(DBConnection.AppDbCredentials)
            _movement_LocationStockList_IsInstantiated = True
            Return _movement_LocationStockList
        End Get
    End Property

    ''' <summary>
    ''' Separate from Movement_CurrentStock. Reading this accessor does not create that one.
    ''' </summary>
    Public ReadOnly Property Movement_PopulateCurrentStock_IsInstantiated As Boolean
        Get
            Return _movement_PopulateCurrentStock_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_PopulateCurrentStock As Silos.Movement_PopulateCurrentStock.API
        Get
            ' Worked case: reading Movement_PopulateCurrentStock once sets only its own flag.
            ' Movement_CurrentStock_IsInstantiated keeps its previous value.
            If _movement_PopulateCurrentStock Is Nothing Then _movement_PopulateCurrentStock = New Silos.Movement_PopulateCurrentStock.API(DBConnection.AppDbCredentials)
            _movement_PopulateCurrentStock_IsInstantiated = True
            Return _movement_PopulateCurrentStock
        End Get
    End Property

    Public ReadOnly Property Movement_PopulateSalesOrderStock_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag for Movement_PopulateSalesOrderStock.
            Return _movement_PopulateSalesOrderStock_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_PopulateSalesOrderStock As Silos.Movement_PopulateSalesOrderStock.API
        Get
            ' This accessor is built lazily with the credentials current on its first read and is
            ' then cached.
            If _movement_PopulateSalesOrderStock Is Nothing Then _movement_PopulateSalesOrderStock = New Silos.Movement_PopulateSalesOrderStock.API(DBConnection.AppDbCredentials)
            _movement_PopulateSalesOrderStock_IsInstantiated = True
            Return _movement_PopulateSalesOrderStock
        End Get
    End Property

    Public ReadOnly Property Movement_PurchaseStockDelivery_IsInstantiated As Boolean
        Get
            ' This getter reads the Movement_PurchaseStockDelivery flag with no side effects.
            Return _movement_PurchaseStockDelivery_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_PurchaseStockDelivery As Silos.Movement_PurchaseStockDelivery.API
        Get
            ' The constructor is not called once the field is set, so repeated reads do not open
            ' new accessors.
            If _movement_PurchaseStockDelivery Is Nothing Then _movement_PurchaseStockDelivery = New Silos.Movement_PurchaseStockDelivery.API(DBConnection.AppDbCredentials)
            _movement_PurchaseStockDelivery_IsInstantiated = True
            Return _movement_PurchaseStockDelivery
        End Get
    End Property

    ''' <summary>
    ''' Separate from Movement_PurchaseStockReturn_Warning. Reading one leaves the other's flag
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property Movement_PurchaseStockReturn_IsInstantiated As Boolean
        Get
            Return _movement_PurchaseStockReturn_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_PurchaseStockReturn As Silos.Movement_PurchaseStockReturn.API
        Get
            ' This getter tests only its own field. Movement_PurchaseStockReturn_Warning being
            ' present does not satisfy this check.
            If _movement_PurchaseStockReturn Is Nothing Then _movement_PurchaseStockReturn = New Silos.Movement_PurchaseStockReturn.API(DBConnection.AppDbCredentials)
            _movement_PurchaseStockReturn_IsInstantiated = True
            Return _movement_PurchaseStockReturn
        End Get
    End Property

    ''' <summary>
    ''' True only after Movement_PurchaseStockReturn_Warning itself has been read.
    ''' </summary>
    Public ReadOnly Property Movement_PurchaseStockReturn_Warning_IsInstantiated As Boolean
        Get
            Return _movement_PurchaseStockReturn_Warning_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_PurchaseStockReturn_Warning As Silos.Movement_PurchaseStockReturn_Warning.API
        Get
            ' This accessor is constructed once, on first read. A constructor exception goes to
            ' the caller, and the flag stays unchanged.
            If _movement_PurchaseStockReturn_Warning Is Nothing Then _movement_PurchaseStockReturn_Warning = New Silos.Movement_PurchaseStockReturn_Warning.API(DBConnection.AppDbCredentials)
            _movement_PurchaseStockReturn_Warning_IsInstantiated = True
            Return _movement_PurchaseStockReturn_Warning
        End Get
    End Property

    Public ReadOnly Property Movement_RetailStock_IsInstantiated As Boolean
        Get
            ' This getter returns the Movement_RetailStock flag as stored.
            Return _movement_RetailStock_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_RetailStock As Silos.Movement_RetailStock.API
        Get
            ' The accessor is built only while the field is Nothing, and the same instance is
            ' returned afterwards.
            If _movement_RetailStock Is Nothing Then _movement_RetailStock = New Silos.Movement_RetailStock.API(DBConnection.AppDbCredentials)
            _movement_RetailStock_IsInstantiated = True
            Return _movement_RetailStock
        End Get
    End Property

    Public ReadOnly Property Movement_SaleStockDispatch_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag for Movement_SaleStockDispatch.
            Return _movement_SaleStockDispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_SaleStockDispatch As Silos.Movement_SaleStockDispatch.API
        Get
            ' Credentials are read only on the constructing read. They have no effect on a later
            ' read once the field is set.
            If _movement_SaleStockDispatch Is Nothing Then _movement_SaleStockDispatch = New Silos.Movement_SaleStockDispatch.API(DBConnection.AppDbCredentials)
            _movement_SaleStockDispatch_IsInstantiated = True
            Return _movement_SaleStockDispatch
        End Get
    End Property

    Public ReadOnly Property Movement_SaleStockReturn_IsInstantiated As Boolean
        Get
            ' This getter returns the Movement_SaleStockReturn flag. It is separate from the flag
            ' for Movement_PurchaseStockReturn.
            Return _movement_SaleStockReturn_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_SaleStockReturn As Silos.Movement_SaleStockReturn.API
        Get
            ' This accessor is created lazily, cached in its own field, and returned unchanged on
            ' every later read.
            If _movement_SaleStockReturn Is Nothing Then _movement_SaleStockReturn = New Silos.Movement_SaleStockReturn.API(DBConnection.AppDbCredentials)
            _movement_SaleStockReturn_IsInstantiated = True
            Return _movement_SaleStockReturn
        End Get
    End Property

    Public ReadOnly Property Movement_StockAdd_IsInstantiated As Boolean
        Get
            ' This getter reads the Movement_StockAdd flag only.
            Return _movement_StockAdd_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_StockAdd As Silos.Movement_StockAdd.API
        Get
            ' The first read constructs Silos.Movement_StockAdd.API, and later reads return that
            ' object with no further construction.
            If _movement_StockAdd Is Nothing Then _movement_StockAdd = New Silos.Movement_StockAdd.API(DBConnection.AppDbCredentials)
            _movement_StockAdd_IsInstantiated = True
            Return _movement_StockAdd
        End Get
    End Property

    Public ReadOnly Property Movement_StockCorrection_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag for Movement_StockCorrection.
            Return _movement_StockCorrection_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_StockCorrection As Silos.Movement_StockCorrection.API
        Get
            ' The accessor is built when its field is empty and reused after that, with the same
            ' lazy rule as the other accessors.
            If _movement_StockCorrection Is Nothing Then _movement_StockCorrection = New Silos.Movement_StockCorrection.API(DBConnection.AppDbCredentials)
            _movement_StockCorrection_IsInstantiated = True
            Return _movement_StockCorrection
        End Get
    End Property

    Public ReadOnly Property Movement_StockMove_IsInstantiated As Boolean
        Get
            ' This getter returns the Movement_StockMove flag without creating the accessor.
            Return _movement_StockMove_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_StockMove As Silos.Movement_StockMove.API
        Get
            ' Worked case: the first read throws and nothing is stored. The second read succeeds
            ' and stores instance A, then sets the flag. The third read returns A with no
            ' construction.
            If _movement_StockMove Is Nothing Then _movement_StockMove = New Silos.Movement_StockMove.API(DBConnection.AppDbCredentials)
            _movement_StockMove_IsInstantiated = True
            Return _movement_StockMove
        End Get
    End Property

    Public ReadOnly Property Movement_StockScrap_IsInstantiated As Boolean
        Get
            ' This getter reads the flag for Movement_StockScrap and has no other effect.
            Return _movement_StockScrap_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_StockScrap As Silos.Movement_StockScrap.API
        Get
            ' The accessor is constructed once, on the first successful read, and kept for later
            ' reads.
            If _movement_StockScrap Is Nothing Then _movement_StockScrap = New Silos.Movement_StockScrap.API(DBConnection.AppDbCredentials)
            _movement_StockScrap_IsInstantiated = True
            Return _movement_StockScrap
        End Get
    End Property

    Public ReadOnly Property Movement_TotalStockList_IsInstantiated As Boolean
        Get
            ' This getter returns the Movement_TotalStockList flag as stored.
            Return _movement_TotalStockList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_TotalStockList As Silos.Movement_TotalStockList.API
        Get
            ' The accessor is built lazily from the credentials current at that time, in the same
            ' way as every Movement_* accessor here.
            If _movement_TotalStockList Is Nothing Then _movement_TotalStockList = New Silos.Movement_TotalStockList.API(DBConnection.AppDbCredentials)
            _movement_TotalStockList_IsInstantiated = True
            Return _movement_TotalStockList
        End Get
    End Property

    Public ReadOnly Property Movement_WineSearcherReport_IsInstantiated As Boolean
        Get
            ' This getter returns the stored flag for Movement_WineSearcherReport.
            Return _movement_WineSearcherReport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Movement_WineSearcherReport As Silos.Movement_WineSearcherReport.API
        Get
            ' Construction happens only when the field is Nothing. Every later read returns the
            ' stored object.
            If _movement_WineSearcherReport Is Nothing Then _movement_WineSearcherReport = New Silos.Movement_WineSearcherReport.API(DBConnection.AppDbCredentials)
            _movement_WineSearcherReport_IsInstantiated = True
            Return _movement_WineSearcherReport
        End Get
    End Property

    ''' <summary>
    ''' MovementType has its own field and flag, separate from every Movement accessor above.
    ''' </summary>
    Public ReadOnly Property MovementType_IsInstantiated As Boolean
        Get
            Return _movementType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property MovementType As Silos.MovementType.API
        Get
            ' This getter tests _movementType only. Reading Movement or any Movement_* accessor
            ' has no effect on whether this one is built.
            If _movementType Is Nothing Then _movementType = New Silos.MovementType.API(DBConnection.AppDbCredentials)
            _movementType_IsInstantiated = True
            Return _movementType
        End Get
    End Property

    ''' <summary>
    ''' Separate from EventLog_Overnight and LoginSession_Overnight. Each one has its own field and
    ''' flag.
    ''' </summary>
    Public ReadOnly Property Overnight_IsInstantiated As Boolean
        Get
            Return _overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Overnight As Silos.Overnight.API
        Get
            ' The accessor is created on first read and cached. Reading EventLog_Overnight or
            ' LoginSession_Overnight does not build it.
            If _overnight Is Nothing Then _overnight = New Silos.Overnight.API(DBConnection.AppDbCredentials)
            _overnight_IsInstantiated = True
            Return _overnight
        End Get
    End Property

    Public ReadOnly Property PaymentMethod_IsInstantiated As Boolean
        Get
            ' This getter returns the PaymentMethod flag without side effects.
            Return _paymentMethod_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property PaymentMethod As Silos.PaymentMethod.API
        Get
            ' The accessor is built once, on demand, with the credentials current at that point,
            ' and reused afterwards.
            If _paymentMethod Is Nothing Then _paymentMethod = New Silos.PaymentMethod.API(DBConnection.AppDbCredentials)
            _paymentMethod_IsInstantiated = True
            Return _paymentMethod
        End Get
    End Property

    ''' <summary>
    ''' Each permission accessor from here on is created on its own. Reading Permissions does not
    ''' create Permissions_Web or PermissionType.
    ''' </summary>
    Public ReadOnly Property Permissions_IsInstantiated As Boolean
        Get
            Return _permissions_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Permissions As Silos.Permissions.API
        Get
            ' This getter tests its own field only, so Permissions_Web and PermissionType stay
            ' unbuilt until they are read.
            If _permissions Is Nothing Then _permissions = New Silos.Permissions.API(DBConnection.AppDbCredentials)
            _permissions_IsInstantiated = True
            Return _permissions
        End Get
    End Property

    Public ReadOnly Property Permissions_Web_IsInstantiated As Boolean
        Get
            Return _permissions_Web_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Permissions_Web As Silos.Permissions_Web.API
        Get
            ' The accessor is constructed on its first read and returned unchanged on later reads.
            If _permissions_Web Is Nothing Then _permissions_Web = New Silos.Permissions_Web.API(DBConnection.AppDbCredentials)
            _permissions_Web_IsInstantiated = True
            Return _permissions_Web
        End Get
    End Property

    Public ReadOnly Property PermissionType_IsInstantiated As Boolean
        Get
            Return _permissionType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property PermissionType As Silos.PermissionType.API
        Get
            ' PermissionType is created lazily and independently, and its flag is set only after a
            ' successful assignment.
            If _permissionType Is Nothing Then _permissionType = New Silos.PermissionType.API(DBConnection.AppDbCredentials)
            _permissionType_IsInstantiated = True
            Return _permissionType
        End Get
    End Property

    ''' <summary>
    ''' The pick-list accessors are independent of each other. Reading PickList_List leaves this
    ''' flag False.
    ''' </summary>
    Public ReadOnly Property PickList_Confirm_IsInstantiated As Boolean
        Get
            Return _pickList_Confirm_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property PickList_Confirm As Silos.PickList_Confirm.API
        Get
            ' The first read builds Silos.PickList_Confirm.API. Later reads return it and do not
            ' touch PickList_List.
            If _pickList_Confirm Is Nothing Then _pickList_Confirm = New Silos.PickList_Confirm.API(DBConnection.AppDbCredentials)
            _pickList_Confirm_IsInstantiated = True
            Return _pickList_Confirm
        End Get
    End Property

    Public ReadOnly Property PickList_List_IsInstantiated As Boolean
        Get
            Return _pickList_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property PickList_List As Silos.PickList_List.API
        Get
            ' Worked case: PickList_List is read twice. The result is one construction and one
            ' stored instance, and PickList_Confirm_IsInstantiated keeps its earlier value.
            If _pickList_List Is Nothing Then _pickList_List = New Silos.PickList_List.API(DBConnection.AppDbCredentials)
            _pickList_List_IsInstantiated = True
            Return _pickList_List
        End Get
    End Property

    ''' <summary>
    ''' Separate from Producer_List. Each has its own field and flag.
    ''' </summary>
    Public ReadOnly Property Producer_IsInstantiated As Boolean
        Get
            Return _producer_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Producer As Silos.Producer.API
        Get
            ' This accessor is built only when _producer is Nothing, and the result is cached for
            ' later reads.
            If _producer Is Nothing Then _producer = New Silos.Producer.API(DBConnection.AppDbCredentials)
            _producer_IsInstantiated = True
            Return _producer
        End Get
    End Property

    Public ReadOnly Property Producer_List_IsInstantiated As Boolean
        Get
            Return _producer_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Producer_List As Silos.Producer_List.API
        Get
            ' Producer_List is constructed independently of Producer. Each keeps its own stored
            ' instance.
            If _producer_List Is Nothing Then _producer_List = New Silos.Producer_List.API(DBConnection.AppDbCredentials)
            _producer_List_IsInstantiated = True
            Return _producer_List
        End Get
    End Property

    ''' <summary>
    ''' Each product accessor from here on is created on its own. Reading Product does not create
    ''' Product_Additional, Product_CalcAvgCostPrice or any other product accessor.
    ''' </summary>
    Public ReadOnly Property Product_IsInstantiated As Boolean
        Get
            Return _product_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Product As Silos.Product.API
        Get
            ' Created on first read and reused afterwards. A failed construction leaves the field
            ' Nothing and the flag unchanged, so the next read retries.
            If _product Is Nothing Then _product = New Silos.Product.API(DBConnection.AppDbCredentials)
            ' The flag is set after the If, so it is written on every successful read whether or
            ' not this read did the construction.
            _product_IsInstantiated = True
            Return _product
        End Get
    End Property

    Public ReadOnly Property Product_Additional_IsInstantiated As Boolean
        Get
            Return _product_Additional_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Product_Additional As Silos.Product_Additional.API
        Get
            ' Product_Additional is created on first read and reused. The Product accessor above
            ' does not stand in for it.
            If _product_Additional Is Nothing Then _product_Additional = New Silos.Product_Additional.API(DBConnection.AppDbCredentials)
            _product_Additional_IsInstantiated = True
            Return _product_Additional
        End Get
    End Property

    Public ReadOnly Property Product_AgedStockReport_IsInstantiated As Boolean
        Get
            Return _product_AgedStockReport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Product_AgedStockReport As Silos.Product_AgedStockReport.API
        Get
            ' The accessor is built on demand with the credentials current at that time, then
            ' cached in its own field.
            If _product_AgedStockReport Is Nothing Then _product_AgedStockReport = New Silos.Product_AgedStockReport.API(DBConnection.AppDbCredentials)
            _product_AgedStockReport_IsInstantiated = True
            Return _product_AgedStockReport
        End Get
    End Property

    Public ReadOnly Property Product_ByClientID_IsInstantiated As Boolean
        Get
            Return _product_ByClientID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Product_ByClientID As Silos.Product_ByClientID.API
        Get
            ' The constructor runs only while the field is empty. After the first success, each
            ' read returns the same object.
            If _product_ByClientID Is Nothing Then _product_ByClientID = New Silos.Product_ByClientID.API(DBConnection.AppDbCredentials)
            _product_ByClientID_IsInstantiated = True
            Return _product_ByClientID
        End Get
    End Property

    Public ReadOnly Property Product_BySalesOrder_IsInstantiated As Boolean
        Get
            Return _product_BySalesOrder_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Product_BySalesOrder As Silos.Product_BySalesOrder.API
        Get
            ' Reading Product_BySalesOrder builds only this accessor. No other product field is
            ' assigned by this getter.
            If _product_BySalesOrder Is Nothing Then _product_BySalesOrder = New Silos.Product_BySalesOrder.API(DBConnection.AppDbCredentials)
            _product_BySalesOrder_IsInstantiated = True
            Return _product_BySalesOrder
        End Get
    End Property

    ''' <summary>
    ''' True only after Product_CalcAvgCostPrice has been read. It does not show whether Product or
    ''' any other product accessor exists.
    ''' </summary>
    Public ReadOnly Property Product_CalcAvgCostPrice_IsInstantiated As Boolean
        Get
            Return _product_CalcAvgCostPrice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Product_CalcAvgCostPrice As Silos.Product_CalcAvgCostPrice.API
        Get
            ' Worked case: Product is read, then Product_CalcAvgCostPrice. That gives two
            ' constructions, two flags set to True, and two separate instances, each returned
            ' again on later reads.
            If _product_CalcAvgCostPrice Is Nothing Then _product_CalcAvgCostPrice = New Silos.Product_CalcAvgCostPrice.API(DBConnection.AppDbCredentials)
            _product_CalcAvgCostPrice_IsInstantiated = True
            Return _product_CalcAvgCostPrice
        End Get
    End Property

End Class
End Namespace
