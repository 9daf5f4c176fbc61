Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_ForcedLogOut

	''' <summary>
	''' One cached DBUser_ForcedLogOut result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property DBUserID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, Me.DBUserID))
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

		Public Sub New(ByVal DBUserID As Integer?)
			MyBase.New()
			Me.DBUserID = DBUserID
		End Sub

	End Class

End Namespace
