' Defines the ProductCategory cache item: two optional filters, ProductCategoryID and
' ProductTypeID, which become stored procedure parameters. ApplyLinq derives a new item from one
' whose MasterData is already loaded. It copies the cache metadata, then filters this item's
' MasterData in memory by the new filter values, so a narrower request can be answered from a
' table already fetched. ApplyLinq only reads this item's MasterData and writes results to the new
' item.
Imports System.Data.SqlClient

Namespace DAL.Silos.ProductCategory

    Public Class CacheItem : Inherits QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProductCategoryID As Integer?
        Public Property ProductTypeID As Integer?
        ''' <summary>
        ''' Builds a new list on every read from the current property values, so changing an ID
        ''' changes the next parameter list; a Nothing ID is handed to CreateParameter as it is.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.Add(Helpers.ParameterHelper.CreateParameter( _
                    "ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter( _
                    "ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
                Return parameters
            End Get
        End Property
        ''' <summary>
        ''' Returns its own list, but it holds the same parameter objects produced by a fresh
        ''' SQLParameters read.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ProductCategoryID As Integer?, ProductTypeID As Integer?)
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductTypeID = ProductTypeID
        End Sub

        ''' <summary>
        ''' Because this is Shadows rather than an override, a call made through a variable typed as
        ''' the base CacheItem runs the base member, not this one.
        ''' </summary>
        Public Shadows Function ApplyLinq(ProductCategoryID As Integer?, ProductTypeID As Integer?) As CacheItem
            ' The constructor values are replaced by the next two assignments, so the returned
            ' item carries the requested filters, not this item's.
            Dim ci As CacheItem = New CacheItem(Me.ProductCategoryID, Me.ProductTypeID)
            ci.ProductCategoryID = ProductCategoryID
            ci.ProductTypeID = ProductTypeID
            ci.CacheItemID = CacheItemID
            ci.CacheExpiryMins = CacheExpiryMins
            ci.ExpiryDateTime = ExpiryDateTime
            ci.ProcName = ProcName
            ci.RootName = RootName
            ci.RootDisplayName = RootDisplayName
            ci.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' A Nothing filter matches every row; for example, ProductCategoryID Nothing
                    ' and ProductTypeID 3 keeps only rows whose PRODUCTTYPEID is 3. ToList forces
                    ' the query to run here, so a missing column or cast error surfaces inside the
                    ' Try and gets wrapped.
                    filteredRows = From row As DataRow In MasterData.AsEnumerable() Where (ci.ProductCategoryID Is Nothing OrElse (Not ci.ProductCategoryID Is Nothing AndAlso row.Field(Of Integer?)(ProductCategory.Fields.PRODUCTCATEGORYID) = ci.ProductCategoryID)) AndAlso (ci.ProductTypeID Is Nothing OrElse (Not ci.ProductTypeID Is Nothing AndAlso row.Field(Of Integer?)(ProductCategory.Fields.PRODUCTTYPEID) = ci.ProductTypeID)) Select row
                    filteredRows = filteredRows.ToList()
                Catch ex As Exception
                    Throw (New Exception("Linq filtering exception for ProductCategory", ex))
                End Try
                ' CopyToDataTable throws on an empty sequence, so Clone is used instead to
                ' return the column schema with zero rows.
                If Not filteredRows Is Nothing AndAlso filteredRows.Count > 0 Then
                    ci.MasterData = filteredRows.CopyToDataTable()
                Else
                    ci.MasterData = MasterData.Clone()
                End If
            Else
                ' Copy gives the new item its own table with all rows, so later edits to either
                ' table do not affect the other.
                ci.MasterData = MasterData.Copy()
            End If

            ApplyLinq = ci
        End Function

    End Class

End Namespace
