' Holds a cached product sub-category result set keyed by optional category and sub-category IDs,
' and builds the stored-procedure parameters from those IDs. ApplyLinq derives a narrower item
' from a wider cached one by filtering its master rows in memory, so no new query is needed.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.ProductSubCategory
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

	Public Property ProductCategoryID As Integer?
	Public Property ProductSubCategoryID As Integer?

	''' <summary>
	''' Rebuilt on each read, with category before sub-category; a Nothing ID is still added as a
	''' parameter.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
			parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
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
		MyBase.New
	End Sub

	Public Sub New(
			ByVal ProductCategoryID As Integer?,
			ByVal ProductSubCategoryID As Integer?
		)
		MyBase.New
		Me.ProductCategoryID = ProductCategoryID
		Me.ProductSubCategoryID = ProductSubCategoryID
	End Sub

	''' <summary>
	''' Returns a new item with this item's cache metadata, the given filters, and only the matching
	''' MasterData rows, leaving this item's table untouched. A Nothing argument leaves that column
	''' unfiltered: ProductCategoryID 3 with ProductSubCategoryID Nothing keeps every row whose
	''' category is 3.
	''' </summary>
	Public Function ApplyLinq(
			ByVal ProductCategoryID As Integer?,
			ByVal ProductSubCategoryID As Integer?
		) As CacheItem
		Dim item As New CacheItem(Me.ProductCategoryID,Me.ProductSubCategoryID)
		item.ProductCategoryID = ProductCategoryID
		item.ProductSubCategoryID = ProductSubCategoryID
		item.CacheItemID = CacheItemID
		item.CacheExpiryMins = CacheExpiryMins
		item.ExpiryDateTime = ExpiryDateTime
		item.ProcName = ProcName
		item.RootName = RootName
		item.RootDisplayName = RootDisplayName
		item.IsMaxRows = IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

			Dim rows As IEnumerable(Of DataRow)

			Try
				' When an ID is given, a row whose column is null compares as Nothing and is left
				' out.
				rows =
				(
					From row As DataRow In MasterData
					Where
						(item.ProductCategoryID Is Nothing OrElse (item.ProductCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = item.ProductCategoryID)) AndAlso
						(item.ProductSubCategoryID Is Nothing OrElse (item.ProductSubCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = item.ProductSubCategoryID))
					Select row
				)
				' Materialised inside the Try so field-read errors surface here and are wrapped
				' with the silo name.
				rows = rows.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for ProductSubCategory", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches the item gets
			' an empty Clone with the same columns.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				item.MasterData = rows.CopyToDataTable
			Else
				item.MasterData = MasterData.Clone
			End If
		Else
			item.MasterData = MasterData.Copy
		End If

		Return item
	End Function

End Class
End Namespace
