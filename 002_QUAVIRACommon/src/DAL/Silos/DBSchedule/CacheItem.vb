Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBSchedule

	''' <summary>
	''' One cached DBSchedule result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property ScheduleID As Integer?
		Public Property SchedulerID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, Me.ScheduleID))
				parameters.Add(ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, Me.SchedulerID))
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

		Public Sub New(ByVal ScheduleID As Integer?, ByVal SchedulerID As Integer?)
			MyBase.New()
			Me.ScheduleID = ScheduleID
			Me.SchedulerID = SchedulerID
		End Sub

		''' <summary>
		''' A copy of this item narrowed to the rows that match the given filters; Nothing (or False
		''' for a flag) leaves a filter off.
		''' </summary>
		Public Function ApplyLinq(ByVal ScheduleID As Integer?, ByVal SchedulerID As Integer?) As CacheItem
			Dim item As New CacheItem(Me.ScheduleID, Me.SchedulerID)
			item.ScheduleID = ScheduleID
			item.SchedulerID = SchedulerID
			item.CacheItemID = Me.CacheItemID
			item.CacheExpiryMins = Me.CacheExpiryMins
			item.ExpiryDateTime = Me.ExpiryDateTime
			item.ProcName = Me.ProcName
			item.RootName = Me.RootName
			item.RootDisplayName = Me.RootDisplayName
			item.IsMaxRows = Me.IsMaxRows
			Dim rows = Me.MasterData.AsEnumerable.Where(Function(row) (item.ScheduleID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.SCHEDULEID), item.ScheduleID)) AndAlso
						(item.SchedulerID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.SCHEDULERID), item.SchedulerID))).ToList
			item.MasterData = If(rows.Count > 0, rows.CopyToDataTable, Me.MasterData.Clone)
			Return item
		End Function

	End Class

End Namespace
