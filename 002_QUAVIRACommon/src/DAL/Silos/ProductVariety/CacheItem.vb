Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ProductVariety

	''' <summary>
	''' One cached ProductVariety result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property ProductID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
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

		Public Sub New(ByVal ProductID As Integer?)
			MyBase.New()
			Me.ProductID = ProductID
		End Sub

	End Class

End Namespace
