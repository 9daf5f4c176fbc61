Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Currency

	''' <summary>
	''' One cached Currency result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property CurrencyID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, Me.CurrencyID))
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

		Public Sub New(ByVal CurrencyID As Integer?)
			MyBase.New()
			Me.CurrencyID = CurrencyID
		End Sub

		''' <summary>
		''' A copy of this item narrowed to the rows that match the given filters; Nothing (or False
		''' for a flag) leaves a filter off.
		''' </summary>
		Public Function ApplyLinq(ByVal CurrencyID As Integer?) As CacheItem
			Dim item As New CacheItem(Me.CurrencyID)
			item.CurrencyID = CurrencyID
			item.CacheItemID = Me.CacheItemID
			item.CacheExpiryMins = Me.CacheExpiryMins
			item.ExpiryDateTime = Me.ExpiryDateTime
			item.ProcName = Me.ProcName
			item.RootName = Me.RootName
			item.RootDisplayName = Me.RootDisplayName
			item.IsMaxRows = Me.IsMaxRows
			Dim rows = Me.MasterData.AsEnumerable.Where(Function(row) (item.CurrencyID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.CURRENCYID), item.CurrencyID))).ToList
			item.MasterData = If(rows.Count > 0, rows.CopyToDataTable, Me.MasterData.Clone)
			Return item
		End Function

	End Class

End Namespace
