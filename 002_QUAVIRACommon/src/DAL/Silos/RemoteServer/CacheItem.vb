Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.RemoteServer

	''' <summary>
	''' One cached RemoteServer result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property RemoteServerID As Integer?
		Public Property RemoteServerTypeID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.Input, Me.RemoteServerID))
				parameters.Add(ParameterHelper.CreateParameter("RemoteServerTypeID", SqlDbType.Int, ParameterDirection.Input, Me.RemoteServerTypeID))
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

		Public Sub New(ByVal RemoteServerID As Integer?, ByVal RemoteServerTypeID As Integer?)
			MyBase.New()
			Me.RemoteServerID = RemoteServerID
			Me.RemoteServerTypeID = RemoteServerTypeID
		End Sub

	End Class

End Namespace
