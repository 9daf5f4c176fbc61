Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUserRoleSecurity_List

	''' <summary>
	''' One cached DBUserRoleSecurity_List result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property SecurityGroupID As Integer?
		Public Property UserRoleID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("SecurityGroupID", SqlDbType.Int, ParameterDirection.Input, Me.SecurityGroupID))
				parameters.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID))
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

		Public Sub New(ByVal SecurityGroupID As Integer?, ByVal UserRoleID As Integer?)
			MyBase.New()
			Me.SecurityGroupID = SecurityGroupID
			Me.UserRoleID = UserRoleID
		End Sub

	End Class

End Namespace
