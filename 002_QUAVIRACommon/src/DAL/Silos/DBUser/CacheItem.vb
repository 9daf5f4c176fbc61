' Holds a cached DBUser result set and makes filtered copies of it. SQLParameters supplies the
' DBUserID query parameter, and LinqParameters puts IsAccountManager in front of it. ApplyLinq
' builds a new item that keeps the base cache metadata and gets its own DataTable made from
' MasterData, so filtering never changes the source item's rows.
Namespace DAL.Silos.DBUser

	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem


		Public Property DBUserID As Integer? = Nothing
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of SqlClient.SqlParameter)
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
				Return parameters
			End Get
		End Property

		''' <summary>
		''' Assigning Nothing to a Boolean gives False, so a new item starts with no account-manager
		''' filter.
		''' </summary>
		Public Property IsAccountManager As Boolean = Nothing
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of SqlClient.SqlParameter)
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsAccountManager", SqlDbType.Bit, ParameterDirection.Input, IsAccountManager))
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

		Public Sub New()
			MyBase.New
		End Sub

		Public Sub New(DBUserID As Integer?)
			MyBase.New
			Me.DBUserID = DBUserID
		End Sub

		''' <summary>
		''' With IsAccountManager False every row passes. With True, only rows whose
		''' ISACCOUNTMANAGER column is True are kept, so three rows with one manager give a one-row
		''' table.
		''' </summary>
		Public Function ApplyLinq(IsAccountManager As Boolean) As CacheItem
			' Set base properties from this cache item
			Dim newCacheItem As New CacheItem(DBUserID) With { _
				.IsAccountManager = IsAccountManager, _
				.CacheItemID = MyBase.CacheItemID, _
				.CacheExpiryMins = MyBase.CacheExpiryMins, _
				.ExpiryDateTime = MyBase.ExpiryDateTime, _
				.ProcName = MyBase.ProcName, _
				.RootName = MyBase.RootName, _
				.RootDisplayName = MyBase.RootDisplayName, _
				.IsMaxRows = MyBase.IsMaxRows _
			}
			' Filter SQL data
			If (Not (Me.LinqParameters) Is Nothing) AndAlso Me.LinqParameters.Count > 0 Then
				Dim qResults As IEnumerable(Of DataRow)
				Try
					qResults = From row As DataRow In MyBase.MasterData _
						Where Not newCacheItem.IsAccountManager OrElse (newCacheItem.IsAccountManager AndAlso row.Field(Of Boolean)(Fields.ISACCOUNTMANAGER)) _
						Select row
					' ToList makes the deferred query run inside the Try. A DBNull in
					' ISACCOUNTMANAGER, which Field(Of Boolean) cannot convert, is therefore
					' wrapped here.
					qResults = qResults.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for " & "DBUser", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so zero matches fall back to Clone,
				' which keeps the columns but no rows.
				If (Not (qResults) Is Nothing) AndAlso qResults.Count > 0 Then
					' Load datatable with filtered rows
					newCacheItem.MasterData = qResults.CopyToDataTable
				Else
					' Load datatable with structure only
					newCacheItem.MasterData = MyBase.MasterData.Clone
				End If
			Else
				' Return all rows
				newCacheItem.MasterData = MyBase.MasterData.Copy
			End If
			Return newCacheItem
		End Function

	End Class

End Namespace
