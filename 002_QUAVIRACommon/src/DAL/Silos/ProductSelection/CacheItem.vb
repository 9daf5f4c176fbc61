Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ProductSelection
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem

		Public Property DBSearchText As String
		Public Property IsActive As Boolean
		Public Property ProductID As Integer?
		Public Property ChildProductID As Integer?

#Region "Parameters"
		''' <summary>
		''' Each read builds a new list of four input parameters from the current property values;
		''' ProductID and ChildProductID are handed to ParameterHelper even when they are Nothing.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
				parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
				parameters.Add(ParameterHelper.CreateParameter("ChildProductID", SqlDbType.Int, ParameterDirection.Input, ChildProductID))
				Return parameters
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				' Holds the same four parameters as SQLParameters, so the filtering branch in
				' ApplyLinq runs whenever this list is non-empty.
				parameters.AddRange(Me.SQLParameters)

				Return parameters
			End Get
		End Property

		Public Sub New()

		End Sub

		Public Sub New(DBSearchText As String, IsActive As Boolean, ProductID As Integer?, ChildProductID As Integer?)
			Me.DBSearchText = DBSearchText
			Me.IsActive = IsActive
			Me.ProductID = ProductID
			Me.ChildProductID = ChildProductID
		End Sub

		''' <summary>
		''' Returns a new item whose IsActive and ProductID come from the arguments, while
		''' DBSearchText, ChildProductID and the cache settings are copied, and whose MasterData is
		''' this item's rows filtered to match.
		''' </summary>
		Public Function ApplyLinq(IsActive As Boolean, ProductID As Integer?) As CacheItem
			Dim newcacheitem As New CacheItem(DBSearchText, Me.IsActive, Me.ProductID, Me.ChildProductID)

			newcacheitem.IsActive = IsActive
			newcacheitem.ProductID = ProductID
			newcacheitem.CacheItemID = CacheItemID
			newcacheitem.CacheExpiryMins = CacheExpiryMins
			newcacheitem.ExpiryDateTime = ExpiryDateTime

			newcacheitem.ProcName = ProcName
			newcacheitem.RootName = RootName
			newcacheitem.RootDisplayName = RootDisplayName
			newcacheitem.IsMaxRows = IsMaxRows


			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim qry As IEnumerable(Of DataRow)
				Try
					' IsActive True keeps only rows whose ISACTIVE is True, and False skips that
					' test; a ProductID of Nothing skips the ID test. For example, IsActive False
					' with ProductID 5 keeps every row whose PRODUCTID is 5, and a row with a null
					' PRODUCTID compares as Nothing and is dropped.
					qry = From row In MasterData.AsEnumerable()
								Where
								   If(newcacheitem.IsActive, newcacheitem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE), True) AndAlso
								   If(newcacheitem.ProductID IsNot Nothing, If(newcacheitem.ProductID IsNot Nothing, row.Field(Of Integer?)(Fields.PRODUCTID) = newcacheitem.ProductID, False), True)
							Select row
					' The query is only built until this line runs it, so running it here keeps
					' any error raised while reading fields inside the Try.
					qry = qry.ToList()

				Catch ex As Exception
					Throw New Exception("Linq filtering exception for ProductSelection", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
				' instead gives a table with the same columns and no rows.
				If qry IsNot Nothing AndAlso qry.Count > 0 Then
					newcacheitem.MasterData = qry.CopyToDataTable()
				Else
					newcacheitem.MasterData = MasterData.Clone()
				End If
			Else
				newcacheitem.MasterData = MasterData.Copy()
			End If

			Return newcacheitem
		End Function

#End Region

	End Class

	''' <summary>
	''' These are the column names ApplyLinq reads from MasterData.
	''' </summary>
	Public Module Fields
		Public ISACTIVE As String = "ISACTIVE"
		Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
		Public LONGTASTINGNOTE As String = "LONGTASTINGNOTE"
		Public PRODUCTID As String = "PRODUCTID"
		Public PRODUCTNAME As String = "PRODUCTNAME"
		Public SHORTTASTINGNOTE As String = "SHORTTASTINGNOTE"
		Public CHILDPRODUCTID As String = "CHILDPRODUCTID"
	End Module
End Namespace
