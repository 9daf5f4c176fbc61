' Filters a cached DataTable down to one config's rows, returning a new CacheItem and leaving the
' source item unchanged. ApplyLinq copies the cache settings onto the new item and fills its
' MasterData with the rows whose CONFIGID matches the given ID.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Config


Public Class CacheItem
	Inherits DAL.Framework.CacheItem

#Region "Parameters"

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			Return parameters
		End Get
	End Property

	Public Property ConfigID As Nullable(Of Integer)

	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			' ConfigID goes in ahead of SQLParameters, which is empty, so this list holds just
			' this one entry.
			parameters.Add(ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.Input, ConfigID))
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

#End Region

#Region "SQLBind"

#End Region

#Region "Cache"

	''' <summary>
	''' The argument, not the property, drives the filter: Nothing keeps every row, while 5 keeps
	''' only rows whose CONFIGID is 5.
	''' </summary>
	Public Function ApplyLinq(ConfigID As Nullable(Of Integer)) As CacheItem

		Dim bll As New CacheItem

		bll.ConfigID = ConfigID

		bll.CacheItemID = CacheItemID
		bll.CacheExpiryMins = CacheExpiryMins
		bll.ExpiryDateTime = ExpiryDateTime
		bll.ProcName = ProcName
		bll.RootName = RootName
		bll.RootDisplayName = RootDisplayName
		bll.IsMaxRows = IsMaxRows

		If Not (LinqParameters Is Nothing OrElse LinqParameters.Count = 0) Then
			Dim rows As IEnumerable(Of DataRow)
			Try
				' ToList runs the query inside this Try, so a filter error is wrapped.
				rows = From row In MasterData
				  Where (bll.ConfigID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.CONFIGID) = bll.ConfigID)
				  Select row
				rows = rows.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for Config", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so no matches fall back to Clone, which
			' keeps the columns but has no rows.
			If Not (rows Is Nothing OrElse rows.Count = 0) Then
				bll.MasterData = rows.CopyToDataTable
			Else
				bll.MasterData = MasterData.Clone
			End If
		Else
			bll.MasterData = MasterData.Copy
		End If

		Return bll

	End Function

#End Region

End Class

End Namespace
