Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBScheduleJob

	''' <summary>
	''' One cached DBScheduleJob result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property IsActive As Boolean
		Public Property JobDefID As Integer?
		Public Property JobID As Integer?
		Public Property SchedulerID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
				parameters.Add(ParameterHelper.CreateParameter("JobDefID", SqlDbType.Int, ParameterDirection.Input, Me.JobDefID))
				parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, Me.JobID))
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

		Public Sub New(ByVal IsActive As Boolean, ByVal JobDefID As Integer?, ByVal JobID As Integer?, ByVal SchedulerID As Integer?)
			MyBase.New()
			Me.IsActive = IsActive
			Me.JobDefID = JobDefID
			Me.JobID = JobID
			Me.SchedulerID = SchedulerID
		End Sub

	End Class

End Namespace
