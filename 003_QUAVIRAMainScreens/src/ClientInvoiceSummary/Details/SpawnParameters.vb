' Holds optional values for an ISpawnParameters consumer and records, through two flags, whether
' any were supplied. Each setter stores its value and may raise HasSpawnCallValue and
' HasVisibleFilterSpawnCallValue. The flags are only ever set to True here, so assigning Nothing
' or False later leaves them raised. Nullable integers and dates raise flags when they are not
' Nothing, while nullable Booleans raise them only when True.
Imports CloudStreet.WinForms.Interfaces

Namespace ClientInvoiceSummary.Details
Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	''' <summary>
	''' Unlike HasSpawnCallValue, this flag is never raised by
	''' ClientInvoiceSummaryReport_ClientInvoiceSummaryID, HasInvoiceSummary or
	''' IsClientInvoiceSummaryReportTab.
	''' </summary>
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _ClientID As Integer? = Nothing
	Public Property ClientID As Integer?
		Get
			Return _ClientID
		End Get
		Set(value As Integer?)
			_ClientID = value
			' Any non-Nothing ID, including 0, raises both flags.
			If value IsNot Nothing Then HasSpawnCallValue = True
			If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _ClientInvoiceSummaryReport_ClientInvoiceSummaryID As Integer? = Nothing
	Public Property ClientInvoiceSummaryReport_ClientInvoiceSummaryID As Integer?
		Get
			Return _ClientInvoiceSummaryReport_ClientInvoiceSummaryID
		End Get
		Set(value As Integer?)
			_ClientInvoiceSummaryReport_ClientInvoiceSummaryID = value
			' This sets only HasSpawnCallValue, so passing just this ID leaves
			' HasVisibleFilterSpawnCallValue False.
			If value IsNot Nothing Then HasSpawnCallValue = True
		End Set
	End Property

	''' <summary>
	''' This starts as False, not Nothing, so the getter returns False until the property is
	''' assigned.
	''' </summary>
	Private _HasInvoiceSummary As Boolean? = False
	Public Property HasInvoiceSummary As Boolean?
		Get
			Return _HasInvoiceSummary
		End Get
		Set(value As Boolean?)
			_HasInvoiceSummary = value
			' CBool is reached only after the Nothing check, so Nothing and False both leave the
			' flags unchanged. For example, setting True raises HasSpawnCallValue alone.
			If value IsNot Nothing AndAlso CBool(value) Then HasSpawnCallValue = True
		End Set
	End Property

	Private _IsClientInvoiceSummaryReportTab As Boolean? = False
	Public Property IsClientInvoiceSummaryReportTab As Boolean?
		Get
			Return _IsClientInvoiceSummaryReportTab
		End Get
		Set(value As Boolean?)
			_IsClientInvoiceSummaryReportTab = value
			If value IsNot Nothing AndAlso CBool(value) Then HasSpawnCallValue = True
		End Set
	End Property

	Private _IsNotSent As Boolean? = False
	Public Property IsNotSent As Boolean?
		Get
			Return _IsNotSent
		End Get
		Set(value As Boolean?)
			_IsNotSent = value
			If value IsNot Nothing AndAlso CBool(value) Then HasSpawnCallValue = True
			If value IsNot Nothing AndAlso CBool(value) Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _IsNotWWAgency As Boolean? = False
	Public Property IsNotWWAgency As Boolean?
		Get
			Return _IsNotWWAgency
		End Get
		Set(value As Boolean?)
			_IsNotWWAgency = value
			If value IsNot Nothing AndAlso CBool(value) Then HasSpawnCallValue = True
			If value IsNot Nothing AndAlso CBool(value) Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _IsWWAgency As Boolean? = False
	''' <summary>
	''' Nothing here stops IsWWAgency and IsNotWWAgency from both being True.
	''' </summary>
	Public Property IsWWAgency As Boolean?
		Get
			Return _IsWWAgency
		End Get
		Set(value As Boolean?)
			_IsWWAgency = value
			If value IsNot Nothing AndAlso CBool(value) Then HasSpawnCallValue = True
			If value IsNot Nothing AndAlso CBool(value) Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _SaleByUID As Integer? = Nothing
	Public Property SaleByUID As Integer?
		Get
			Return _SaleByUID
		End Get
		Set(value As Integer?)
			_SaleByUID = value
			If value IsNot Nothing Then HasSpawnCallValue = True
			If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _SalesOrderNo As Integer? = Nothing
	Public Property SalesOrderNo As Integer?
		Get
			Return _SalesOrderNo
		End Get
		Set(value As Integer?)
			_SalesOrderNo = value
			If value IsNot Nothing Then HasSpawnCallValue = True
			If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _StatementDateFrom As Date? = Nothing
	Public Property StatementDateFrom As Date?
		Get
			Return _StatementDateFrom
		End Get
		Set(value As Date?)
			' No ordering between StatementDateFrom and StatementDateTo is enforced here, and
			' either may be set alone.
			_StatementDateFrom = value
			If value IsNot Nothing Then HasSpawnCallValue = True
			If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

	Private _StatementDateTo As Date? = Nothing
	Public Property StatementDateTo As Date?
		Get
			Return _StatementDateTo
		End Get
		Set(value As Date?)
			_StatementDateTo = value
			If value IsNot Nothing Then HasSpawnCallValue = True
			If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
		End Set
	End Property

End Class
End Namespace
