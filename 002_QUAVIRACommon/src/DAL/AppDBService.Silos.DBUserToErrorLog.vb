' Exposes one lazily created data-access object per silo through pairs of read-only properties on
' the partial AppDBService class. Each accessor builds its silo's API object on the first read,
' passing DBConnection.AppDbCredentials, keeps it in a private field, and returns that same
' instance on every later read. Each companion _IsInstantiated property returns a flag that only
' its accessor sets, so callers can learn whether an accessor has ever been read without causing
' construction. The silos share nothing with one another except the credentials source and the
' owning service instance, so they can be read in any order.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Configuration
Namespace DAL
Partial Public Class AppDBService

#Region "Silo Instances - DBUser"
    ''' <summary>
    ''' Reports whether the DBUser accessor below has been read at least once. Reading this property
    ''' only returns the backing flag and never constructs the silo, so it is the way to test for an
    ''' existing instance without creating one.
    ''' </summary>
    Public ReadOnly Property DBUser_IsInstantiated As Boolean
        Get
            Return _dBUser_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the cached DBUser silo and creates it on first use. For example, the first read
    ''' finds the field Nothing, builds DBUser.API with the current credentials, sets the flag and
    ''' returns the object. A second read skips construction and returns the identical object, so
    ''' any state the silo holds carries over between calls on this service.
    ''' </summary>
    Public ReadOnly Property DBUser() As DBUser.API
        Get
            ' If the constructor throws, the field stays Nothing and the flag assignment is never
            ' reached. The next read therefore tries construction again rather than leaving the
            ' flag True with no object behind it.
            If (_dBUser Is Nothing) Then _dBUser = New DBUser.API(DBConnection.AppDbCredentials)
            ' The flag is written on every read, not only when the object is created. In this
            ' getter it can only go from False to True, so repeated reads leave it unchanged.
            ' Evaluating the property in a debugger watch also sets it.
            _dBUser_IsInstantiated = True
            Return _dBUser
        End Get
    End Property

    ''' <summary>
    ''' Is False until the DBUser_ByUserName getter has run once. It has no link to the plain DBUser
    ''' flag, so reading one silo never marks another.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName_IsInstantiated As Boolean
        Get
            Return _dBUser_ByUserName_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Has the same lazy pattern as DBUser, but with its own field. Reading this property does not
    ''' create or flag the DBUser silo, and reading DBUser does not create this one.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName() As DBUser_ByUserName.API
        Get
            If (_dBUser_ByUserName Is Nothing) Then _dBUser_ByUserName = New DBUser_ByUserName.API(DBConnection.AppDbCredentials)
            _dBUser_ByUserName_IsInstantiated = True
            Return _dBUser_ByUserName
        End Get
    End Property

    ''' <summary>
    ''' Reads only the backing flag, so checking it costs nothing and opens nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_CheckPassword_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The credentials are read once, when this silo is first constructed. Later reads return the
    ''' cached object without rereading DBConnection.AppDbCredentials.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword() As DBUser_CheckPassword.API
        Get
            If (_dBUser_CheckPassword Is Nothing) Then _dBUser_CheckPassword = New DBUser_CheckPassword.API(DBConnection.AppDbCredentials)
            _dBUser_CheckPassword_IsInstantiated = True
            Return _dBUser_CheckPassword
        End Get
    End Property

    ''' <summary>
    ''' True only means the accessor below has been read. It does not mean that any call on the silo
    ''' has been made or has succeeded.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset_IsInstantiated As Boolean
        Get
            Return _dBUser_ClearPasswordReset_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Because the null check tests the field and not the flag, whether construction happens
    ''' depends only on whether an object is already stored.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset() As DBUser_ClearPasswordReset.API
        Get
            If (_dBUser_ClearPasswordReset Is Nothing) Then _dBUser_ClearPasswordReset = New DBUser_ClearPasswordReset.API(DBConnection.AppDbCredentials)
            _dBUser_ClearPasswordReset_IsInstantiated = True
            Return _dBUser_ClearPasswordReset
        End Get
    End Property

    ''' <summary>
    ''' Becomes True on the first read of the matching accessor, and this file has no path that
    ''' resets it.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified_IsInstantiated As Boolean
        Get
            Return _dBUser_DeleteIsNotVerified_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The getter never returns Nothing. It either returns the stored object or a newly constructed
    ''' one, or the constructor's exception propagates to the caller.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified() As DBUser_DeleteIsNotVerified.API
        Get
            If (_dBUser_DeleteIsNotVerified Is Nothing) Then _dBUser_DeleteIsNotVerified = New DBUser_DeleteIsNotVerified.API(DBConnection.AppDbCredentials)
            _dBUser_DeleteIsNotVerified_IsInstantiated = True
            Return _dBUser_DeleteIsNotVerified
        End Get
    End Property

    ''' <summary>
    ''' Reports whether DBUser_ForcedLogOut has been read. It is independent of the similarly named
    ''' ForcedLogOutDateTime flag below.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOut_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily builds the ForcedLogOut silo. Its instance is separate from the
    ''' DBUser_ForcedLogOutDateTime silo, so each keeps its own object and flag.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut() As DBUser_ForcedLogOut.API
        Get
            If (_dBUser_ForcedLogOut Is Nothing) Then _dBUser_ForcedLogOut = New DBUser_ForcedLogOut.API(DBConnection.AppDbCredentials)
            _dBUser_ForcedLogOut_IsInstantiated = True
            Return _dBUser_ForcedLogOut
        End Get
    End Property

    ''' <summary>
    ''' Reads the ForcedLogOutDateTime flag without touching the silo itself.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOutDateTime_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' After the first read, each read costs one null comparison and one flag write, because
    ''' construction is skipped once the field holds an object.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime() As DBUser_ForcedLogOutDateTime.API
        Get
            If (_dBUser_ForcedLogOutDateTime Is Nothing) Then _dBUser_ForcedLogOutDateTime = New DBUser_ForcedLogOutDateTime.API(DBConnection.AppDbCredentials)
            _dBUser_ForcedLogOutDateTime_IsInstantiated = True
            Return _dBUser_ForcedLogOutDateTime
        End Get
    End Property

    ''' <summary>
    ''' False until the accessor below has run, so it can be used to skip work tied to a silo that
    ''' was never used.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsAllPasswordResetEmailPending_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the silo on demand with the application credentials. If construction fails, the
    ''' field stays Nothing and the next read retries.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending() As DBUser_IsAllPasswordResetEmailPending.API
        Get
            If (_dBUser_IsAllPasswordResetEmailPending Is Nothing) Then _dBUser_IsAllPasswordResetEmailPending = New DBUser_IsAllPasswordResetEmailPending.API(DBConnection.AppDbCredentials)
            _dBUser_IsAllPasswordResetEmailPending_IsInstantiated = True
            Return _dBUser_IsAllPasswordResetEmailPending
        End Get
    End Property

    ''' <summary>
    ''' Reports whether the two-factor authenticator email pending accessor has been read. Reading
    ''' the flag never builds the silo.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Follows the shared pattern: check the field, construct if it is Nothing, mark the flag, then
    ''' return the cached object.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending() As DBUser_IsTwoFactorAuthenticatorEmailPending.API
        Get
            If (_dBUser_IsTwoFactorAuthenticatorEmailPending Is Nothing) Then _dBUser_IsTwoFactorAuthenticatorEmailPending = New DBUser_IsTwoFactorAuthenticatorEmailPending.API(DBConnection.AppDbCredentials)
            _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated = True
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending
        End Get
    End Property

    ''' <summary>
    ''' A True value here says nothing about the other email-related silos, because each has its own
    ''' flag.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsVerifyEmailPending_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Every caller reading this property through the same service gets the same object, so callers
    ''' share one instance and do not each get a fresh one.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending() As DBUser_IsVerifyEmailPending.API
        Get
            If (_dBUser_IsVerifyEmailPending Is Nothing) Then _dBUser_IsVerifyEmailPending = New DBUser_IsVerifyEmailPending.API(DBConnection.AppDbCredentials)
            _dBUser_IsVerifyEmailPending_IsInstantiated = True
            Return _dBUser_IsVerifyEmailPending
        End Get
    End Property

    ''' <summary>
    ''' Holds only whether DBUser_List has been requested. It is not the list's contents or size.
    ''' </summary>
    Public ReadOnly Property DBUser_List_IsInstantiated As Boolean
        Get
            Return _dBUser_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds the list silo on first read. The object is constructed before the flag is set, so a
    ''' True flag always follows a successful construction.
    ''' </summary>
    Public ReadOnly Property DBUser_List() As DBUser_List.API
        Get
            If (_dBUser_List Is Nothing) Then _dBUser_List = New DBUser_List.API(DBConnection.AppDbCredentials)
            _dBUser_List_IsInstantiated = True
            Return _dBUser_List
        End Get
    End Property

    ''' <summary>
    ''' Reads the Options flag. No construction happens here.
    ''' </summary>
    Public ReadOnly Property DBUser_Options_IsInstantiated As Boolean
        Get
            Return _dBUser_Options_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the Options silo with the application credentials and returns the cached
    ''' object on all later reads.
    ''' </summary>
    Public ReadOnly Property DBUser_Options() As DBUser_Options.API
        Get
            If (_dBUser_Options Is Nothing) Then _dBUser_Options = New DBUser_Options.API(DBConnection.AppDbCredentials)
            _dBUser_Options_IsInstantiated = True
            Return _dBUser_Options
        End Get
    End Property

    ''' <summary>
    ''' False until the accessor below has been read once, and it stays True from then on.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetEmailSent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Constructs the silo only when the field is Nothing. An existing instance is never replaced
    ''' by this getter.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent() As DBUser_PasswordResetEmailSent.API
        Get
            If (_dBUser_PasswordResetEmailSent Is Nothing) Then _dBUser_PasswordResetEmailSent = New DBUser_PasswordResetEmailSent.API(DBConnection.AppDbCredentials)
            _dBUser_PasswordResetEmailSent_IsInstantiated = True
            Return _dBUser_PasswordResetEmailSent
        End Get
    End Property

    ''' <summary>
    ''' Independent of the PasswordResetRequestAll flag below, even though the names overlap.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequest_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Has its own backing field, separate from the ...RequestAll silo. Reading one does not create
    ''' the other.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest() As DBUser_PasswordResetRequest.API
        Get
            If (_dBUser_PasswordResetRequest Is Nothing) Then _dBUser_PasswordResetRequest = New DBUser_PasswordResetRequest.API(DBConnection.AppDbCredentials)
            _dBUser_PasswordResetRequest_IsInstantiated = True
            Return _dBUser_PasswordResetRequest
        End Get
    End Property

    ''' <summary>
    ''' Reports whether the ...RequestAll accessor has run.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequestAll_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read. If the constructor throws, nothing is cached and the flag keeps its
    ''' previous value.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll() As DBUser_PasswordResetRequestAll.API
        Get
            If (_dBUser_PasswordResetRequestAll Is Nothing) Then _dBUser_PasswordResetRequestAll = New DBUser_PasswordResetRequestAll.API(DBConnection.AppDbCredentials)
            _dBUser_PasswordResetRequestAll_IsInstantiated = True
            Return _dBUser_PasswordResetRequestAll
        End Get
    End Property

    ''' <summary>
    ''' Reads the SimpleList flag without creating the silo.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList_IsInstantiated As Boolean
        Get
            Return _dBUser_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The credentials passed here are those current at first construction. The cached object is
    ''' reused afterward without being rebuilt.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList() As DBUser_SimpleList.API
        Get
            If (_dBUser_SimpleList Is Nothing) Then _dBUser_SimpleList = New DBUser_SimpleList.API(DBConnection.AppDbCredentials)
            _dBUser_SimpleList_IsInstantiated = True
            Return _dBUser_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Becomes True the first time the accessor below is read.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_SqlLoginAgentPassword_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Follows the same check, construct, flag and return order as every other accessor in this
    ''' file. Moving the flag assignment above the construction would let it read True even when
    ''' construction had failed.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword() As DBUser_SqlLoginAgentPassword.API
        Get
            If (_dBUser_SqlLoginAgentPassword Is Nothing) Then _dBUser_SqlLoginAgentPassword = New DBUser_SqlLoginAgentPassword.API(DBConnection.AppDbCredentials)
            _dBUser_SqlLoginAgentPassword_IsInstantiated = True
            Return _dBUser_SqlLoginAgentPassword
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag for the SQLServerList silo only.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList_IsInstantiated As Boolean
        Get
            Return _dBUser_SQLServerList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily instantiates the silo and hands back the same object on later reads from this
    ''' service.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList() As DBUser_SQLServerList.API
        Get
            If (_dBUser_SQLServerList Is Nothing) Then _dBUser_SQLServerList = New DBUser_SQLServerList.API(DBConnection.AppDbCredentials)
            _dBUser_SQLServerList_IsInstantiated = True
            Return _dBUser_SQLServerList
        End Get
    End Property

    ''' <summary>
    ''' Independent of the TwoFactorAccessCodeRequest flag that follows.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCode_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAccessCode_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Keeps its own instance, separate from the ...Request silo, so each is constructed only when
    ''' it is read.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCode() As DBUser_TwoFactorAccessCode.API
        Get
            If (_dBUser_TwoFactorAccessCode Is Nothing) Then _dBUser_TwoFactorAccessCode = New DBUser_TwoFactorAccessCode.API(DBConnection.AppDbCredentials)
            _dBUser_TwoFactorAccessCode_IsInstantiated = True
            Return _dBUser_TwoFactorAccessCode
        End Get
    End Property

    ''' <summary>
    ''' Reports whether the access-code request accessor has been read.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAccessCodeRequest_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Constructed once per field lifetime. This file has no setter or reset that would clear the
    ''' field and force a rebuild.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest() As DBUser_TwoFactorAccessCodeRequest.API
        Get
            If (_dBUser_TwoFactorAccessCodeRequest Is Nothing) Then _dBUser_TwoFactorAccessCodeRequest = New DBUser_TwoFactorAccessCodeRequest.API(DBConnection.AppDbCredentials)
            _dBUser_TwoFactorAccessCodeRequest_IsInstantiated = True
            Return _dBUser_TwoFactorAccessCodeRequest
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag without side effects.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the cached silo, or builds it with the application credentials when the field is
    ''' still Nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent() As DBUser_TwoFactorAuthenticatorEmailSent.API
        Get
            If (_dBUser_TwoFactorAuthenticatorEmailSent Is Nothing) Then _dBUser_TwoFactorAuthenticatorEmailSent = New DBUser_TwoFactorAuthenticatorEmailSent.API(DBConnection.AppDbCredentials)
            _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated = True
            Return _dBUser_TwoFactorAuthenticatorEmailSent
        End Get
    End Property

    ''' <summary>
    ''' Is False until the authenticator request accessor runs, and it is separate from the
    ''' ...EmailSent flag above.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Has the same lazy creation as its neighbours, with its own field and flag.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest() As DBUser_TwoFactorAuthenticatorRequest.API
        Get
            If (_dBUser_TwoFactorAuthenticatorRequest Is Nothing) Then _dBUser_TwoFactorAuthenticatorRequest = New DBUser_TwoFactorAuthenticatorRequest.API(DBConnection.AppDbCredentials)
            _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated = True
            Return _dBUser_TwoFactorAuthenticatorRequest
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag for the Unauthorised silo.
    ''' </summary>
    Public ReadOnly Property DBUser_Unauthorised_IsInstantiated As Boolean
        Get
            Return _dBUser_Unauthorised_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the silo on first read. Later reads skip the constructor and only re-mark the flag.
    ''' </summary>
    Public ReadOnly Property DBUser_Unauthorised() As DBUser_Unauthorised.API
        Get
            If (_dBUser_Unauthorised Is Nothing) Then _dBUser_Unauthorised = New DBUser_Unauthorised.API(DBConnection.AppDbCredentials)
            _dBUser_Unauthorised_IsInstantiated = True
            Return _dBUser_Unauthorised
        End Get
    End Property

    ''' <summary>
    ''' Reports whether UpdateCurrentLocation has been requested, and never constructs it.
    ''' </summary>
    Public ReadOnly Property DBUser_UpdateCurrentLocation_IsInstantiated As Boolean
        Get
            Return _dBUser_UpdateCurrentLocation_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built. Because a failed construction leaves the field Nothing, callers that catch the
    ''' exception can simply read the property again to retry.
    ''' </summary>
    Public ReadOnly Property DBUser_UpdateCurrentLocation() As DBUser_UpdateCurrentLocation.API
        Get
            If (_dBUser_UpdateCurrentLocation Is Nothing) Then _dBUser_UpdateCurrentLocation = New DBUser_UpdateCurrentLocation.API(DBConnection.AppDbCredentials)
            _dBUser_UpdateCurrentLocation_IsInstantiated = True
            Return _dBUser_UpdateCurrentLocation
        End Get
    End Property

    ''' <summary>
    ''' Reads the ValidateCode flag.
    ''' </summary>
    Public ReadOnly Property DBUser_ValidateCode_IsInstantiated As Boolean
        Get
            Return _dBUser_ValidateCode_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns one shared ValidateCode silo per service, created on first access with the
    ''' application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_ValidateCode() As DBUser_ValidateCode.API
        Get
            If (_dBUser_ValidateCode Is Nothing) Then _dBUser_ValidateCode = New DBUser_ValidateCode.API(DBConnection.AppDbCredentials)
            _dBUser_ValidateCode_IsInstantiated = True
            Return _dBUser_ValidateCode
        End Get
    End Property

    ''' <summary>
    ''' Becomes True after the first read of the accessor below.
    ''' </summary>
    Public ReadOnly Property DBUser_Verified_IsInstantiated As Boolean
        Get
            Return _dBUser_Verified_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The field, not the flag, decides whether to construct, so the flag can never cause a second
    ''' construction.
    ''' </summary>
    Public ReadOnly Property DBUser_Verified() As DBUser_Verified.API
        Get
            If (_dBUser_Verified Is Nothing) Then _dBUser_Verified = New DBUser_Verified.API(DBConnection.AppDbCredentials)
            _dBUser_Verified_IsInstantiated = True
            Return _dBUser_Verified
        End Get
    End Property

    ''' <summary>
    ''' Is independent of the IsVerifyEmailPending and VerifyRequest flags.
    ''' </summary>
    Public ReadOnly Property DBUser_VerifyEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_VerifyEmailSent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the VerifyEmailSent silo and caches it for later reads.
    ''' </summary>
    Public ReadOnly Property DBUser_VerifyEmailSent() As DBUser_VerifyEmailSent.API
        Get
            If (_dBUser_VerifyEmailSent Is Nothing) Then _dBUser_VerifyEmailSent = New DBUser_VerifyEmailSent.API(DBConnection.AppDbCredentials)
            _dBUser_VerifyEmailSent_IsInstantiated = True
            Return _dBUser_VerifyEmailSent
        End Get
    End Property

    ''' <summary>
    ''' Reads the VerifyRequest flag without constructing anything.
    ''' </summary>
    Public ReadOnly Property DBUser_VerifyRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_VerifyRequest_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Has the same pattern: construct when the field is Nothing, set the flag, then return the
    ''' stored instance.
    ''' </summary>
    Public ReadOnly Property DBUser_VerifyRequest() As DBUser_VerifyRequest.API
        Get
            If (_dBUser_VerifyRequest Is Nothing) Then _dBUser_VerifyRequest = New DBUser_VerifyRequest.API(DBConnection.AppDbCredentials)
            _dBUser_VerifyRequest_IsInstantiated = True
            Return _dBUser_VerifyRequest
        End Get
    End Property

#End Region

#Region "Silo Instances - DBUserPassword"
    ''' <summary>
    ''' Reports whether the DBUserPassword accessor has run. It is separate from the IsCurrent flag
    ''' below.
    ''' </summary>
    Public ReadOnly Property DBUserPassword_IsInstantiated As Boolean
        Get
            Return _dBUserPassword_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds the password silo on demand. Its instance is distinct from the
    ''' DBUserPassword_IsCurrent silo.
    ''' </summary>
    Public ReadOnly Property DBUserPassword() As DBUserPassword.API
        Get
            If (_dBUserPassword Is Nothing) Then _dBUserPassword = New DBUserPassword.API(DBConnection.AppDbCredentials)
            _dBUserPassword_IsInstantiated = True
            Return _dBUserPassword
        End Get
    End Property

    ''' <summary>
    ''' Reads the IsCurrent flag.
    ''' </summary>
    Public ReadOnly Property DBUserPassword_IsCurrent_IsInstantiated As Boolean
        Get
            Return _dBUserPassword_IsCurrent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on first read with the application credentials. Later reads return the same object.
    ''' </summary>
    Public ReadOnly Property DBUserPassword_IsCurrent() As DBUserPassword_IsCurrent.API
        Get
            If (_dBUserPassword_IsCurrent Is Nothing) Then _dBUserPassword_IsCurrent = New DBUserPassword_IsCurrent.API(DBConnection.AppDbCredentials)
            _dBUserPassword_IsCurrent_IsInstantiated = True
            Return _dBUserPassword_IsCurrent
        End Get
    End Property

#End Region

#Region "Silo Instances - DBUserPermission"
    ''' <summary>
    ''' False until DBUserPermission has been read once.
    ''' </summary>
    Public ReadOnly Property DBUserPermission_IsInstantiated As Boolean
        Get
            Return _dBUserPermission_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily constructs the permission silo and caches it in its own field.
    ''' </summary>
    Public ReadOnly Property DBUserPermission() As DBUserPermission.API
        Get
            If (_dBUserPermission Is Nothing) Then _dBUserPermission = New DBUserPermission.API(DBConnection.AppDbCredentials)
            _dBUserPermission_IsInstantiated = True
            Return _dBUserPermission
        End Get
    End Property

#End Region

#Region "Silo Instances - DBUserProduct"
    ''' <summary>
    ''' Reports whether the Add accessor has been read. The Clear silo has its own flag.
    ''' </summary>
    Public ReadOnly Property DBUserProduct_Add_IsInstantiated As Boolean
        Get
            Return _dBUserProduct_Add_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first access. Reading Add does not create the Clear silo.
    ''' </summary>
    Public ReadOnly Property DBUserProduct_Add() As DBUserProduct_Add.API
        Get
            If (_dBUserProduct_Add Is Nothing) Then _dBUserProduct_Add = New DBUserProduct_Add.API(DBConnection.AppDbCredentials)
            _dBUserProduct_Add_IsInstantiated = True
            Return _dBUserProduct_Add
        End Get
    End Property

    ''' <summary>
    ''' Reads the Clear flag only.
    ''' </summary>
    Public ReadOnly Property DBUserProduct_Clear_IsInstantiated As Boolean
        Get
            Return _dBUserProduct_Clear_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Constructs the Clear silo when the field is Nothing and returns the cached one otherwise.
    ''' </summary>
    Public ReadOnly Property DBUserProduct_Clear() As DBUserProduct_Clear.API
        Get
            If (_dBUserProduct_Clear Is Nothing) Then _dBUserProduct_Clear = New DBUserProduct_Clear.API(DBConnection.AppDbCredentials)
            _dBUserProduct_Clear_IsInstantiated = True
            Return _dBUserProduct_Clear
        End Get
    End Property

#End Region

#Region "Silo Instances - DBUserRole"
    ''' <summary>
    ''' Reads the DBUserRole flag. The two SQL-role silos below each keep their own flag.
    ''' </summary>
    Public ReadOnly Property DBUserRole_IsInstantiated As Boolean
        Get
            Return _dBUserRole_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the role silo with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUserRole() As DBUserRole.API
        Get
            If (_dBUserRole Is Nothing) Then _dBUserRole = New DBUserRole.API(DBConnection.AppDbCredentials)
            _dBUserRole_IsInstantiated = True
            Return _dBUserRole
        End Get
    End Property

    ''' <summary>
    ''' Becomes True on the first read of InvalidSQLRole.
    ''' </summary>
    Public ReadOnly Property DBUserRole_InvalidSQLRole_IsInstantiated As Boolean
        Get
            Return _dBUserRole_InvalidSQLRole_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Has the same lazy pattern. If the constructor throws, the field remains Nothing and a later
    ''' read retries.
    ''' </summary>
    Public ReadOnly Property DBUserRole_InvalidSQLRole() As DBUserRole_InvalidSQLRole.API
        Get
            If (_dBUserRole_InvalidSQLRole Is Nothing) Then _dBUserRole_InvalidSQLRole = New DBUserRole_InvalidSQLRole.API(DBConnection.AppDbCredentials)
            _dBUserRole_InvalidSQLRole_IsInstantiated = True
            Return _dBUserRole_InvalidSQLRole
        End Get
    End Property

    ''' <summary>
    ''' Reads the MissingSQLRole flag without constructing the silo.
    ''' </summary>
    Public ReadOnly Property DBUserRole_MissingSQLRole_IsInstantiated As Boolean
        Get
            Return _dBUserRole_MissingSQLRole_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the silo on first use and returns the same instance afterward.
    ''' </summary>
    Public ReadOnly Property DBUserRole_MissingSQLRole() As DBUserRole_MissingSQLRole.API
        Get
            If (_dBUserRole_MissingSQLRole Is Nothing) Then _dBUserRole_MissingSQLRole = New DBUserRole_MissingSQLRole.API(DBConnection.AppDbCredentials)
            _dBUserRole_MissingSQLRole_IsInstantiated = True
            Return _dBUserRole_MissingSQLRole
        End Get
    End Property

#End Region

#Region "Silo Instances - DBUserRoleSecurity"
    ''' <summary>
    ''' Reports whether the base DBUserRoleSecurity accessor has been read. The IsFullAccess, List
    ''' and Refresh silos are tracked separately.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily constructs the role security silo and caches it per field.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity() As DBUserRoleSecurity.API
        Get
            If (_dBUserRoleSecurity Is Nothing) Then _dBUserRoleSecurity = New DBUserRoleSecurity.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_IsInstantiated = True
            Return _dBUserRoleSecurity
        End Get
    End Property

    ''' <summary>
    ''' Reads the IsFullAccess flag only.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_IsFullAccess_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read with the application credentials. Later reads reuse it.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_IsFullAccess() As DBUserRoleSecurity_IsFullAccess.API
        Get
            If (_dBUserRoleSecurity_IsFullAccess Is Nothing) Then _dBUserRoleSecurity_IsFullAccess = New DBUserRoleSecurity_IsFullAccess.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_IsFullAccess_IsInstantiated = True
            Return _dBUserRoleSecurity_IsFullAccess
        End Get
    End Property

    ''' <summary>
    ''' False until the List accessor below has been read.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_List_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The flag is set after construction, so a True value means a List object exists in the field.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_List() As DBUserRoleSecurity_List.API
        Get
            If (_dBUserRoleSecurity_List Is Nothing) Then _dBUserRoleSecurity_List = New DBUserRoleSecurity_List.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_List_IsInstantiated = True
            Return _dBUserRoleSecurity_List
        End Get
    End Property

    ''' <summary>
    ''' Reads the Refresh flag without side effects.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_Refresh_IsInstantiated As Boolean
        Get
            Return _dBUserRoleSecurity_Refresh_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Constructs the Refresh silo on demand. The name of the silo does not change the caching: the
    ''' same object is returned on every later read.
    ''' </summary>
    Public ReadOnly Property DBUserRoleSecurity_Refresh() As DBUserRoleSecurity_Refresh.API
        Get
            If (_dBUserRoleSecurity_Refresh Is Nothing) Then _dBUserRoleSecurity_Refresh = New DBUserRoleSecurity_Refresh.API(DBConnection.AppDbCredentials)
            _dBUserRoleSecurity_Refresh_IsInstantiated = True
            Return _dBUserRoleSecurity_Refresh
        End Get
    End Property

#End Region

#Region "Silo Instances - DBWebCacheExpiry"
    ''' <summary>
    ''' Reports whether DBWebCacheExpiry has been read.
    ''' </summary>
    Public ReadOnly Property DBWebCacheExpiry_IsInstantiated As Boolean
        Get
            Return _dBWebCacheExpiry_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the cache-expiry silo with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBWebCacheExpiry() As DBWebCacheExpiry.API
        Get
            If (_dBWebCacheExpiry Is Nothing) Then _dBWebCacheExpiry = New DBWebCacheExpiry.API(DBConnection.AppDbCredentials)
            _dBWebCacheExpiry_IsInstantiated = True
            Return _dBWebCacheExpiry
        End Get
    End Property

#End Region

#Region "Silo Instances - DeliveryBandCost"
    ''' <summary>
    ''' Reads the DeliveryBandCost flag.
    ''' </summary>
    Public ReadOnly Property DeliveryBandCost_IsInstantiated As Boolean
        Get
            Return _deliveryBandCost_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Has the same lazy creation as the other silos. The field is filled once and then reused.
    ''' </summary>
    Public ReadOnly Property DeliveryBandCost() As DeliveryBandCost.API
        Get
            If (_deliveryBandCost Is Nothing) Then _deliveryBandCost = New DeliveryBandCost.API(DBConnection.AppDbCredentials)
            _deliveryBandCost_IsInstantiated = True
            Return _deliveryBandCost
        End Get
    End Property

#End Region

#Region "Silo Instances - DeliveryCostType"
    ''' <summary>
    ''' False until DeliveryCostType is first read.
    ''' </summary>
    Public ReadOnly Property DeliveryCostType_IsInstantiated As Boolean
        Get
            Return _deliveryCostType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds the silo on first access and returns the cached object afterward.
    ''' </summary>
    Public ReadOnly Property DeliveryCostType() As DeliveryCostType.API
        Get
            If (_deliveryCostType Is Nothing) Then _deliveryCostType = New DeliveryCostType.API(DBConnection.AppDbCredentials)
            _deliveryCostType_IsInstantiated = True
            Return _deliveryCostType
        End Get
    End Property

#End Region

#Region "Silo Instances - DeliveryItemCost"
    ''' <summary>
    ''' Reads the DeliveryItemCost flag only.
    ''' </summary>
    Public ReadOnly Property DeliveryItemCost_IsInstantiated As Boolean
        Get
            Return _deliveryItemCost_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Constructed when the field is Nothing. A failed construction leaves it Nothing for a retry.
    ''' </summary>
    Public ReadOnly Property DeliveryItemCost() As DeliveryItemCost.API
        Get
            If (_deliveryItemCost Is Nothing) Then _deliveryItemCost = New DeliveryItemCost.API(DBConnection.AppDbCredentials)
            _deliveryItemCost_IsInstantiated = True
            Return _deliveryItemCost
        End Get
    End Property

#End Region

#Region "Silo Instances - DeliveryMethod"
    ''' <summary>
    ''' Separate from the DeliveryMethod_List flag that follows.
    ''' </summary>
    Public ReadOnly Property DeliveryMethod_IsInstantiated As Boolean
        Get
            Return _deliveryMethod_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Caches the DeliveryMethod silo. Reading it does not create the list silo.
    ''' </summary>
    Public ReadOnly Property DeliveryMethod() As DeliveryMethod.API
        Get
            If (_deliveryMethod Is Nothing) Then _deliveryMethod = New DeliveryMethod.API(DBConnection.AppDbCredentials)
            _deliveryMethod_IsInstantiated = True
            Return _deliveryMethod
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag for the delivery method list silo.
    ''' </summary>
    Public ReadOnly Property DeliveryMethod_List_IsInstantiated As Boolean
        Get
            Return _deliveryMethod_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily constructs the list silo with its own field and flag.
    ''' </summary>
    Public ReadOnly Property DeliveryMethod_List() As DeliveryMethod_List.API
        Get
            If (_deliveryMethod_List Is Nothing) Then _deliveryMethod_List = New DeliveryMethod_List.API(DBConnection.AppDbCredentials)
            _deliveryMethod_List_IsInstantiated = True
            Return _deliveryMethod_List
        End Get
    End Property

#End Region

#Region "Silo Instances - DeliveryOrderLine"
    ''' <summary>
    ''' Reports whether DeliveryOrderLine has been read. It is independent of the list variant.
    ''' </summary>
    Public ReadOnly Property DeliveryOrderLine_IsInstantiated As Boolean
        Get
            Return _deliveryOrderLine_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the order line silo on first read and reuses it afterward.
    ''' </summary>
    Public ReadOnly Property DeliveryOrderLine() As DeliveryOrderLine.API
        Get
            If (_deliveryOrderLine Is Nothing) Then _deliveryOrderLine = New DeliveryOrderLine.API(DBConnection.AppDbCredentials)
            _deliveryOrderLine_IsInstantiated = True
            Return _deliveryOrderLine
        End Get
    End Property

    ''' <summary>
    ''' Reads the DeliveryOrderLine_List flag.
    ''' </summary>
    Public ReadOnly Property DeliveryOrderLine_List_IsInstantiated As Boolean
        Get
            Return _deliveryOrderLine_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on demand. Reading it leaves the DeliveryOrderLine silo untouched.
    ''' </summary>
    Public ReadOnly Property DeliveryOrderLine_List() As DeliveryOrderLine_List.API
        Get
            If (_deliveryOrderLine_List Is Nothing) Then _deliveryOrderLine_List = New DeliveryOrderLine_List.API(DBConnection.AppDbCredentials)
            _deliveryOrderLine_List_IsInstantiated = True
            Return _deliveryOrderLine_List
        End Get
    End Property

#End Region

#Region "Silo Instances - DeliveryServiceLevel"
    ''' <summary>
    ''' False until DeliveryServiceLevel is first read.
    ''' </summary>
    Public ReadOnly Property DeliveryServiceLevel_IsInstantiated As Boolean
        Get
            Return _deliveryServiceLevel_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Has the same lazy pattern with the application credentials.
    ''' </summary>
    Public ReadOnly Property DeliveryServiceLevel() As DeliveryServiceLevel.API
        Get
            If (_deliveryServiceLevel Is Nothing) Then _deliveryServiceLevel = New DeliveryServiceLevel.API(DBConnection.AppDbCredentials)
            _deliveryServiceLevel_IsInstantiated = True
            Return _deliveryServiceLevel
        End Get
    End Property

#End Region

#Region "Silo Instances - DeliveryStatus"
    ''' <summary>
    ''' Reads the DeliveryStatus flag.
    ''' </summary>
    Public ReadOnly Property DeliveryStatus_IsInstantiated As Boolean
        Get
            Return _deliveryStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Constructs the status silo once and then returns the cached instance.
    ''' </summary>
    Public ReadOnly Property DeliveryStatus() As DeliveryStatus.API
        Get
            If (_deliveryStatus Is Nothing) Then _deliveryStatus = New DeliveryStatus.API(DBConnection.AppDbCredentials)
            _deliveryStatus_IsInstantiated = True
            Return _deliveryStatus
        End Get
    End Property

#End Region

#Region "Silo Instances - DirectDebitScheduleType"
    ''' <summary>
    ''' Reports whether DirectDebitScheduleType has been read.
    ''' </summary>
    Public ReadOnly Property DirectDebitScheduleType_IsInstantiated As Boolean
        Get
            Return _directDebitScheduleType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily builds the schedule type silo on first access.
    ''' </summary>
    Public ReadOnly Property DirectDebitScheduleType() As DirectDebitScheduleType.API
        Get
            If (_directDebitScheduleType Is Nothing) Then _directDebitScheduleType = New DirectDebitScheduleType.API(DBConnection.AppDbCredentials)
            _directDebitScheduleType_IsInstantiated = True
            Return _directDebitScheduleType
        End Get
    End Property

#End Region

#Region "Silo Instances - DropAllFunctions"
    ''' <summary>
    ''' Reads the DropAllFunctions flag. Checking it never creates the silo.
    ''' </summary>
    Public ReadOnly Property DropAllFunctions_IsInstantiated As Boolean
        Get
            Return _dropAllFunctions_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Only constructs the silo object. This getter makes no call on it, so nothing beyond
    ''' construction runs until a caller uses the returned object.
    ''' </summary>
    Public ReadOnly Property DropAllFunctions() As DropAllFunctions.API
        Get
            If (_dropAllFunctions Is Nothing) Then _dropAllFunctions = New DropAllFunctions.API(DBConnection.AppDbCredentials)
            _dropAllFunctions_IsInstantiated = True
            Return _dropAllFunctions
        End Get
    End Property

#End Region

#Region "Silo Instances - ErrorLog"
    ''' <summary>
    ''' Reports whether the base ErrorLog accessor has been read. The Overnight and Retry silos have
    ''' their own flags.
    ''' </summary>
    Public ReadOnly Property ErrorLog_IsInstantiated As Boolean
        Get
            Return _errorLog_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the error log silo with the application credentials. If this constructor
    ''' throws, the field stays Nothing and the next read tries again.
    ''' </summary>
    Public ReadOnly Property ErrorLog() As ErrorLog.API
        Get
            If (_errorLog Is Nothing) Then _errorLog = New ErrorLog.API(DBConnection.AppDbCredentials)
            _errorLog_IsInstantiated = True
            Return _errorLog
        End Get
    End Property

    ''' <summary>
    ''' Reads the Overnight flag.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Overnight_IsInstantiated As Boolean
        Get
            Return _errorLog_Overnight_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read, separately from the base ErrorLog silo.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Overnight() As ErrorLog_Overnight.API
        Get
            If (_errorLog_Overnight Is Nothing) Then _errorLog_Overnight = New ErrorLog_Overnight.API(DBConnection.AppDbCredentials)
            _errorLog_Overnight_IsInstantiated = True
            Return _errorLog_Overnight
        End Get
    End Property

    ''' <summary>
    ''' Reads the Retry flag without constructing the silo.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Retry_IsInstantiated As Boolean
        Get
            Return _errorLog_Retry_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Caches the Retry silo in its own field. Reading it does not create or flag the base ErrorLog
    ''' silo.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Retry() As ErrorLog_Retry.API
        Get
            If (_errorLog_Retry Is Nothing) Then _errorLog_Retry = New ErrorLog_Retry.API(DBConnection.AppDbCredentials)
            _errorLog_Retry_IsInstantiated = True
            Return _errorLog_Retry
        End Get
    End Property

    ''' <summary>
    ''' Returns the flag for the SQL timeout alert text silo in the same form as the other
    ''' _IsInstantiated properties. Reading it constructs nothing.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText_IsInstantiated As Boolean
        Get
            Return _errorLog_SQLTimeoutAlertText_IsInstantiated
        End Get
    End Property

#End Region

End Class
End Namespace
