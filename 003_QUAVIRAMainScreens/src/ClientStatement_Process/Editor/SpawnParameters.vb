' Carries the values handed to the editor when it is opened, which DataBinder.RefreshControls
' copies into the fields on its first pass. Each setter stores its value and raises
' HasSpawnCallValue once a value is supplied. No setter ever lowers the flag, so it records
' whether any value was ever given.
Namespace ClientStatement_Process.Editor
Public Class SpawnParameters
	Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region "Start..."
Sub New()
	MyBase.New
	'...defaults
	_AccountManagerUID = Nothing
	_ClientID = Nothing
	_ClientTypeID = Nothing
	_DBSearchText = Nothing
	_DirectDebitScheduleTypeID = Nothing
	_FromDate = Nothing
	_HasPositiveStatementBalance = False
	_IsNotWWAgency = False
	_IsWWAgency = False
	_LastSaleLocationID = Nothing
	_ToDate = Nothing
End Sub

''' <summary>
''' Nothing converts to False for a Boolean, so both flags start False.
''' </summary>
Public Property HasSpawnCallValue As Boolean = Nothing Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
Public Property HasVisibleFilterSpawnCallValue As Boolean = Nothing Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

#Region "Main..."
Private _AccountManagerUID As Integer?
Public Property AccountManagerUID As Integer?
	Get
		Return _AccountManagerUID
	End Get
	Set(value As Integer?)
		_AccountManagerUID = value
		' Any value counts: AccountManagerUID = 0 raises the flag, and a later assignment of
		' Nothing stores Nothing but leaves the flag True.
		If value.HasValue Then HasSpawnCallValue = True
	End Set
End Property

Private _ClientID As Integer?
Public Property ClientID As Integer?
	Get
		Return _ClientID
	End Get
	Set(value As Integer?)
		_ClientID = value
		If value.HasValue Then HasSpawnCallValue = True
	End Set
End Property

Private _ClientTypeID As Integer?
Public Property ClientTypeID As Integer?
	Get
		Return _ClientTypeID
	End Get
	Set(value As Integer?)
		_ClientTypeID = value
		If value.HasValue Then HasSpawnCallValue = True
	End Set
End Property

Private _DBSearchText As String
Public Property DBSearchText As String
	Get
		Return _DBSearchText
	End Get
	Set(value As String)
		_DBSearchText = value
		' Any string other than Nothing raises the flag.
		If Not value Is Nothing Then HasSpawnCallValue = True
	End Set
End Property

Private _DirectDebitScheduleTypeID As Integer?
Public Property DirectDebitScheduleTypeID As Integer?
	Get
		Return _DirectDebitScheduleTypeID
	End Get
	Set(value As Integer?)
		_DirectDebitScheduleTypeID = value
		If value.HasValue Then HasSpawnCallValue = True
	End Set
End Property

Private _FromDate As Date?
Public Property FromDate As Date?
	Get
		Return _FromDate
	End Get
	Set(value As Date?)
		_FromDate = value
		If value.HasValue Then HasSpawnCallValue = True
	End Set
End Property

Private _HasPositiveStatementBalance As Boolean?
Public Property HasPositiveStatementBalance As Boolean?
	Get
		Return _HasPositiveStatementBalance
	End Get
	Set(value As Boolean?)
		_HasPositiveStatementBalance = value
		' Booleans raise the flag only when True: IsWWAgency = False stores False and leaves the
		' flag as it was, while IsWWAgency = True raises it.
		If value.HasValue AndAlso value Then HasSpawnCallValue = True
	End Set
End Property

Private _IsNotWWAgency As Boolean?
Public Property IsNotWWAgency As Boolean?
	Get
		Return _IsNotWWAgency
	End Get
	Set(value As Boolean?)
		_IsNotWWAgency = value
		If value.HasValue AndAlso value Then HasSpawnCallValue = True
	End Set
End Property

Private _IsWWAgency As Boolean?
Public Property IsWWAgency As Boolean?
	Get
		Return _IsWWAgency
	End Get
	Set(value As Boolean?)
		_IsWWAgency = value
		If value.HasValue AndAlso value Then HasSpawnCallValue = True
	End Set
End Property

Private _LastSaleLocationID As Integer?
Public Property LastSaleLocationID As Integer?
	Get
		Return _LastSaleLocationID
	End Get
	Set(value As Integer?)
		_LastSaleLocationID = value
		If value.HasValue Then HasSpawnCallValue = True
	End Set
End Property

Private _ToDate As Date?
Public Property ToDate As Date?
	Get
		Return _ToDate
	End Get
	Set(value As Date?)
		_ToDate = value
		If value.HasValue Then HasSpawnCallValue = True
	End Set
End Property
#End Region

End Class
End Namespace
