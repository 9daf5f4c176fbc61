Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_List

	''' <summary>
	''' One cached DBUser_List result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property DBSearchText As String
		Public Property IsNotSystem As Boolean
		Public Property UserRoleID As Integer?
		Public Property IsCompositeActive As Boolean

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
				parameters.Add(ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotSystem))
				parameters.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID))
				parameters.Add(ParameterHelper.CreateParameter("IsCompositeActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsCompositeActive))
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

		Public Sub New(ByVal DBSearchText As String, ByVal IsNotSystem As Boolean, ByVal UserRoleID As Integer?, ByVal IsCompositeActive As Boolean)
			MyBase.New()
			Me.DBSearchText = DBSearchText
			Me.IsNotSystem = IsNotSystem
			Me.UserRoleID = UserRoleID
			Me.IsCompositeActive = IsCompositeActive
		End Sub

	End Class

End Namespace
