Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Location_List

	''' <summary>
	''' One cached Location_List result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property DBSearchText As String
		Public Property IsActive As Boolean
		Public Property LocationTypeID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
				parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
				parameters.Add(ParameterHelper.CreateParameter("LocationTypeID", SqlDbType.Int, ParameterDirection.Input, Me.LocationTypeID))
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

		Public Sub New(ByVal DBSearchText As String, ByVal IsActive As Boolean, ByVal LocationTypeID As Integer?)
			MyBase.New()
			Me.DBSearchText = DBSearchText
			Me.IsActive = IsActive
			Me.LocationTypeID = LocationTypeID
		End Sub

		''' <summary>
		''' A copy of this item narrowed to the rows that match the given filters; Nothing (or False
		''' for a flag) leaves a filter off.
		''' </summary>
		Public Function ApplyLinq(ByVal IsActive As Boolean, ByVal LocationTypeID As Integer?) As CacheItem
			Dim item As New CacheItem(Me.DBSearchText, Me.IsActive, Me.LocationTypeID)
			item.IsActive = IsActive
			item.LocationTypeID = LocationTypeID
			item.CacheItemID = Me.CacheItemID
			item.CacheExpiryMins = Me.CacheExpiryMins
			item.ExpiryDateTime = Me.ExpiryDateTime
			item.ProcName = Me.ProcName
			item.RootName = Me.RootName
			item.RootDisplayName = Me.RootDisplayName
			item.IsMaxRows = Me.IsMaxRows
			Dim rows = Me.MasterData.AsEnumerable.Where(Function(row) (item.IsActive = False OrElse row.Field(Of Boolean)(Fields.ISACTIVE) = True) AndAlso
						(item.LocationTypeID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.LOCATIONTYPEID), item.LocationTypeID))).ToList
			item.MasterData = If(rows.Count > 0, rows.CopyToDataTable, Me.MasterData.Clone)
			Return item
		End Function

	End Class

End Namespace
