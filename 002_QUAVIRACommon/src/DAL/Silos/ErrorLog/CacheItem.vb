Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ErrorLog

	''' <summary>
	''' One cached ErrorLog result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property DateFrom As Date?
		Public Property DateTo As Date?
		Public Property DBSearchText As String
		Public Property ErrorLogID As Integer?
		Public Property ErrorNo As Integer?
		Public Property ErrorTypeID As Integer?
		Public Property IsError As Boolean
		Public Property MajorVersion As Integer?
		Public Property MinorVersion As Integer?
		Public Property UserName As String
		Public Property WebUserName As String

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom))
				parameters.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo))
				parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
				parameters.Add(ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.Input, Me.ErrorLogID))
				parameters.Add(ParameterHelper.CreateParameter("ErrorNo", SqlDbType.Int, ParameterDirection.Input, Me.ErrorNo))
				parameters.Add(ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ErrorTypeID))
				parameters.Add(ParameterHelper.CreateParameter("IsError", SqlDbType.Bit, ParameterDirection.Input, Me.IsError))
				parameters.Add(ParameterHelper.CreateParameter("MajorVersion", SqlDbType.Int, ParameterDirection.Input, Me.MajorVersion))
				parameters.Add(ParameterHelper.CreateParameter("MinorVersion", SqlDbType.Int, ParameterDirection.Input, Me.MinorVersion))
				parameters.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, Me.UserName))
				parameters.Add(ParameterHelper.CreateParameter("WebUserName", SqlDbType.VarChar, ParameterDirection.Input, Me.WebUserName))
				Return parameters
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal DBSearchText As String, ByVal ErrorLogID As Integer?, ByVal ErrorNo As Integer?, ByVal ErrorTypeID As Integer?, ByVal IsError As Boolean, ByVal MajorVersion As Integer?, ByVal MinorVersion As Integer?, ByVal UserName As String, ByVal WebUserName As String)
			MyBase.New()
			Me.DateFrom = DateFrom
			Me.DateTo = DateTo
			Me.DBSearchText = DBSearchText
			Me.ErrorLogID = ErrorLogID
			Me.ErrorNo = ErrorNo
			Me.ErrorTypeID = ErrorTypeID
			Me.IsError = IsError
			Me.MajorVersion = MajorVersion
			Me.MinorVersion = MinorVersion
			Me.UserName = UserName
			Me.WebUserName = WebUserName
		End Sub

		''' <summary>
		''' A copy of this item narrowed to the rows that match the given filters; Nothing (or False
		''' for a flag) leaves a filter off.
		''' </summary>
		Public Function ApplyLinq(ByVal ErrorLogID As Integer?, ByVal ErrorNo As Integer?, ByVal ErrorTypeID As Integer?, ByVal IsError As Boolean, ByVal MajorVersion As Integer?, ByVal MinorVersion As Integer?, ByVal UserName As String, ByVal WebUserName As String) As CacheItem
			Dim item As New CacheItem(Me.DateFrom, Me.DateTo, Me.DBSearchText, Me.ErrorLogID, Me.ErrorNo, Me.ErrorTypeID, Me.IsError, Me.MajorVersion, Me.MinorVersion, Me.UserName, Me.WebUserName)
			item.ErrorLogID = ErrorLogID
			item.ErrorNo = ErrorNo
			item.ErrorTypeID = ErrorTypeID
			item.IsError = IsError
			item.MajorVersion = MajorVersion
			item.MinorVersion = MinorVersion
			item.UserName = UserName
			item.WebUserName = WebUserName
			item.CacheItemID = Me.CacheItemID
			item.CacheExpiryMins = Me.CacheExpiryMins
			item.ExpiryDateTime = Me.ExpiryDateTime
			item.ProcName = Me.ProcName
			item.RootName = Me.RootName
			item.RootDisplayName = Me.RootDisplayName
			item.IsMaxRows = Me.IsMaxRows
			Dim rows = Me.MasterData.AsEnumerable.Where(Function(row) (item.ErrorLogID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.ERRORLOGID), item.ErrorLogID)) AndAlso
						(item.ErrorNo Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.ERRORNO), item.ErrorNo)) AndAlso
						(item.ErrorTypeID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.ERRORTYPEID), item.ErrorTypeID)) AndAlso
						(item.IsError = False OrElse row.Field(Of Boolean)(Fields.ISERROR) = True) AndAlso
						(item.MajorVersion Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.MAJORVERSION), item.MajorVersion)) AndAlso
						(item.MinorVersion Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.MINORVERSION), item.MinorVersion)) AndAlso
						(item.UserName Is Nothing OrElse ExactMatch(row.Field(Of String)(Fields.USERNAME), item.UserName)) AndAlso
						(item.WebUserName Is Nothing OrElse ExactMatch(row.Field(Of String)(Fields.WEBUSERNAME), item.WebUserName))).ToList
			item.MasterData = If(rows.Count > 0, rows.CopyToDataTable, Me.MasterData.Clone)
			Return item
		End Function

	End Class

End Namespace
