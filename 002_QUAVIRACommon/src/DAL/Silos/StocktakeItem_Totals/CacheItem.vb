' Holds one cached result of a stocktake item totals query along with the five filter values that
' produced it, and turns those values into SQL parameters. ApplyLinq builds a narrower cache entry
' from an existing one. It copies the cache metadata, swaps in three new filter values and filters
' the already loaded MasterData in memory instead of querying again. DBSearchText and StockTakeID
' are carried over unchanged and are not part of the in-memory filter.
Namespace DAL.Silos.StocktakeItem_Totals
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "properties"

	Public Property DBSearchText As String
	Public Property IsNotAsPlanned As Boolean
	Public Property IsNotEmptyLocation As Boolean
	Public Property ProductID As System.Nullable(Of Integer)
	Public Property StockTakeID As System.Nullable(Of Integer)

	''' <summary>
	''' Builds a new list on every read from the current property values, so a list already handed
	''' out does not follow later property changes; a Nothing ProductID or StockTakeID is passed to
	''' CreateParameter as it is.
	''' </summary>
	Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
		Get
			Dim list As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
			list.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, Me.DBSearchText))
			list.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsNotAsPlanned", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, Me.IsNotAsPlanned))
			list.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsNotEmptyLocation", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, Me.IsNotEmptyLocation))
			list.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.ProductID))
			list.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockTakeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.StockTakeID))
			Return list
		End Get
	End Property
	''' <summary>
	''' Holds the same five parameters as SQLParameters in a separate list; ApplyLinq only checks
	''' its count to decide whether to filter.
	''' </summary>
	Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
		Get
			Dim list As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
			list.AddRange(Me.SQLParameters)
			Return list
		End Get
	End Property

#End Region

#Region "constructors"

	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(ByVal DBSearchText As String, ByVal IsNotAsPlanned As Boolean, ByVal IsNotEmptyLocation As Boolean, ByVal ProductID As System.Nullable(Of Integer), ByVal StockTakeID As System.Nullable(Of Integer))
		MyBase.New()
		Me.DBSearchText = DBSearchText
		Me.IsNotAsPlanned = IsNotAsPlanned
		Me.IsNotEmptyLocation = IsNotEmptyLocation
		Me.ProductID = ProductID
		Me.StockTakeID = StockTakeID
	End Sub

#End Region

#Region "methods"

	''' <summary>
	''' Returns a new CacheItem rather than changing this one, so the source entry's MasterData
	''' stays intact for other filters. A False flag leaves that column unchecked, a True flag keeps
	''' only rows whose column is True, and a Nothing ProductID keeps every product. Example: (True,
	''' False, 7) keeps rows with ISNOTASPLANNED True and PRODUCTID 7, and a row with a null
	''' PRODUCTID does not match.
	''' </summary>
	Public Function ApplyLinq(ByVal IsNotAsPlanned As Boolean, ByVal IsNotEmptyLocation As Boolean, ByVal ProductID As System.Nullable(Of Integer)) As CacheItem
		Dim newCacheItem As New CacheItem(Me.DBSearchText, Me.IsNotAsPlanned, Me.IsNotEmptyLocation, Me.ProductID, Me.StockTakeID)
		With newCacheItem
			.IsNotAsPlanned = IsNotAsPlanned
			.IsNotEmptyLocation = IsNotEmptyLocation
			.ProductID = ProductID
			' The ID and expiry are copied, so the derived item shares the source's identity and
			' expires at the same moment.
			.CacheItemID = Me.CacheItemID
			.CacheExpiryMins = Me.CacheExpiryMins
			.ExpiryDateTime = Me.ExpiryDateTime
			.ProcName = Me.ProcName
			.RootName = Me.RootName
			.RootDisplayName = Me.RootDisplayName
			.IsMaxRows = Me.IsMaxRows

			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim rowsTable As System.Collections.Generic.IEnumerable(Of System.Data.DataRow)
				Try
					rowsTable = (From row In Me.MasterData Where (((((Not .IsNotAsPlanned = True) OrElse ((.IsNotAsPlanned = True) AndAlso (row.Field(Of Boolean)(Fields.ISNOTASPLANNED) = True))) AndAlso ((Not .IsNotEmptyLocation = True) OrElse ((.IsNotEmptyLocation = True) AndAlso (row.Field(Of Boolean)(Fields.ISNOTEMPTYLOCATION) = True)))) AndAlso ((Not .ProductID.HasValue) OrElse ((.ProductID.HasValue) AndAlso (row.Field(Of System.Nullable(Of Integer))(Fields.PRODUCTID) = .ProductID))))) Select row)
					' ToList runs the query inside the Try, so a missing column or a DBNull in a
					' Boolean column fails here and is wrapped, not later when the rows are read.
					rowsTable = rowsTable.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for StocktakeItem_Totals", ex)
				End Try

				If rowsTable IsNot Nothing AndAlso rowsTable.Count > 0 Then
					.MasterData = rowsTable.CopyToDataTable
				Else
					' CopyToDataTable throws on an empty sequence, so when nothing matches the
					' result is an empty table with the source's columns.
					.MasterData = Me.MasterData.Clone
				End If
			Else
				' Copy takes both schema and rows, so edits to the derived table do not reach the
				' source.
				.MasterData = Me.MasterData.Copy
			End If
		End With

		Return newCacheItem
	End Function

#End Region

End Class
End Namespace
