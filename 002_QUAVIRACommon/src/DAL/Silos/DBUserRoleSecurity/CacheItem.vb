Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUserRoleSecurity

	''' <summary>
	''' One cached DBUserRoleSecurity result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property UserRoleSecurityID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("UserRoleSecurityID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleSecurityID))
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

		Public Sub New(ByVal UserRoleSecurityID As Integer?)
			MyBase.New()
			Me.UserRoleSecurityID = UserRoleSecurityID
		End Sub

	End Class

End Namespace
