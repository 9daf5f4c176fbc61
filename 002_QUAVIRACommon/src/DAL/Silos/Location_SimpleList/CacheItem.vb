Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Location_SimpleList

	''' <summary>
	''' One cached Location_SimpleList result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property IsActive As Boolean
		Public Property IsBonded As Boolean
		Public Property IsNotBonded As Boolean
		Public Property IsNotWWAgency As Boolean
		Public Property IsWWAgency As Boolean
		Public Property IsStockLocation As Boolean
		Public Property IsSaleLocation As Boolean
		Public Property IsShop As Boolean

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
				parameters.Add(ParameterHelper.CreateParameter("IsBonded", SqlDbType.Bit, ParameterDirection.Input, Me.IsBonded))
				parameters.Add(ParameterHelper.CreateParameter("IsNotBonded", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotBonded))
				parameters.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotWWAgency))
				parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsWWAgency))
				parameters.Add(ParameterHelper.CreateParameter("IsStockLocation", SqlDbType.Bit, ParameterDirection.Input, Me.IsStockLocation))
				parameters.Add(ParameterHelper.CreateParameter("IsSaleLocation", SqlDbType.Bit, ParameterDirection.Input, Me.IsSaleLocation))
				parameters.Add(ParameterHelper.CreateParameter("IsShop", SqlDbType.Bit, ParameterDirection.Input, Me.IsShop))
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

		Public Sub New(ByVal IsActive As Boolean, ByVal IsBonded As Boolean, ByVal IsNotBonded As Boolean, ByVal IsNotWWAgency As Boolean, ByVal IsWWAgency As Boolean, ByVal IsStockLocation As Boolean, ByVal IsSaleLocation As Boolean, ByVal IsShop As Boolean)
			MyBase.New()
			Me.IsActive = IsActive
			Me.IsBonded = IsBonded
			Me.IsNotBonded = IsNotBonded
			Me.IsNotWWAgency = IsNotWWAgency
			Me.IsWWAgency = IsWWAgency
			Me.IsStockLocation = IsStockLocation
			Me.IsSaleLocation = IsSaleLocation
			Me.IsShop = IsShop
		End Sub

	End Class

End Namespace
