' Holds the cache entry for one stock take lookup: the StocktakeID that API.Get matches on, and
' the single input parameter passed to usp_GetStockTake.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.StockTake
	Public Class CacheItem
		Inherits Framework.CacheItem

#Region "Properties"
		Public Property StocktakeID As Int32?
#End Region

#Region "SQLParameters"
		''' <summary>
		''' Each read builds a new list and a new SqlParameter, so API.Get's two reads give separate
		''' parameter objects. A null StocktakeID is passed to CreateParameter unchanged.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
				Return parameters
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property
#End Region

#Region "New"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(StocktakeID As Int32?)
			Me.StocktakeID = StocktakeID
		End Sub
#End Region

	End Class
End Namespace
