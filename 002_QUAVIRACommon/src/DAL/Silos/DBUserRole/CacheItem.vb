Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUserRole

	''' <summary>
	''' One cached DBUserRole result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property IsNotSystem As Boolean
		Public Property UserRoleID As Integer?
		Public Property IsWebServiceUser As Boolean

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotSystem))
				parameters.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID))
				parameters.Add(ParameterHelper.CreateParameter("IsWebServiceUser", SqlDbType.Bit, ParameterDirection.Input, Me.IsWebServiceUser))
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

		Public Sub New(ByVal IsNotSystem As Boolean, ByVal UserRoleID As Integer?, ByVal IsWebServiceUser As Boolean)
			MyBase.New()
			Me.IsNotSystem = IsNotSystem
			Me.UserRoleID = UserRoleID
			Me.IsWebServiceUser = IsWebServiceUser
		End Sub

	End Class

End Namespace
