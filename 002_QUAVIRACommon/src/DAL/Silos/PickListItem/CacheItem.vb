' Holds one pick-list-item query's filter values and uses them in two ways: as named SQL
' parameters, and as an in-memory filter over rows already loaded into MasterData. SQLParameters
' reads the current values each time it is asked, and LinqParameters copies that list. ApplyLinq
' builds a new item that carries the new filter values plus this item's search text and cache
' settings. It fills that item's MasterData from this item's rows that pass the filters and leaves
' this item unchanged.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PickListItem

    Public Class CacheItem : Inherits Framework.CacheItem

#Region " Properties "

        ' Filter Parameters
        Public Property DBSearchText As String
        ''' <summary>
        ''' Each Boolean flag below works one way in ApplyLinq: True keeps only rows whose column of
        ''' the same name is true. False sets no condition, so it never asks for rows where the
        ''' column is false.
        ''' </summary>
        Public Property HasStock As Boolean
        Public Property IsBiodynamic As Boolean
        Public Property IsFineWine As Boolean
        Public Property IsNotZero As Boolean
        Public Property IsOrganic As Boolean
        Public Property IsSparkling As Boolean
        ''' <summary>
        ''' Each nullable ID below is no condition when Nothing; with a value, ApplyLinq keeps only
        ''' rows whose column of the same name equals it, e.g. ProductTypeID 5 keeps rows whose
        ''' PRODUCTTYPEID is 5.
        ''' </summary>
        Public Property PickListID As Integer?
        Public Property ProductCategoryID As Integer?
        Public Property ProductID As Integer?
        Public Property ProductSubCategoryID As Integer?
        Public Property ProductTypeID As Integer?
        Public Property IsVegan As Boolean
        Public Property IsVegetarian As Boolean

        ''' <summary>
        ''' Builds a fresh list on every read, fourteen input parameters in all, one per filter
        ''' property and named as the properties are; flags go as Bit, IDs as Int and the search
        ''' text as VarChar, each with the property's current value.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
                parameters.Add(ParameterHelper.CreateParameter("HasStock", SqlDbType.Bit, ParameterDirection.Input, Me.HasStock))
                parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))
                parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))
                parameters.Add(ParameterHelper.CreateParameter("IsNotZero", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotZero))
                parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))
                parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))
                parameters.Add(ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, Me.PickListID))
                parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
                parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductSubCategoryID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
                parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
                parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list holding the parameter objects of a fresh SQLParameters read;
        ''' ApplyLinq checks only that it is non-empty before filtering.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Leaves every flag False and every ID and the search text Nothing, which under the filter
        ''' rules means no condition at all.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets all fourteen filters in one call; ApplyLinq uses it to copy this item's values into
        ''' the new item before overriding them.
        ''' </summary>
        Public Sub New(ByVal DBSearchText As String, ByVal HasStock As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsNotZero As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal PickListID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean)
            MyBase.new()
            Me.DBSearchText = DBSearchText
            Me.HasStock = HasStock
            Me.IsBiodynamic = IsBiodynamic
            Me.IsFineWine = IsFineWine
            Me.IsNotZero = IsNotZero
            Me.IsOrganic = IsOrganic
            Me.IsSparkling = IsSparkling
            Me.PickListID = PickListID
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductID = ProductID
            Me.ProductSubCategoryID = ProductSubCategoryID
            Me.ProductTypeID = ProductTypeID
            Me.IsVegan = IsVegan
            Me.IsVegetarian = IsVegetarian
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Takes thirteen filter values, all but DBSearchText, which the new item keeps from this
        ''' one. The With initializer runs after the constructor, so the arguments replace the
        ''' copied filter values, and the inherited cache settings are copied across too. Rows come
        ''' from this item's MasterData, not from the database.
        ''' </summary>
        Public Function ApplyLinq(ByVal HasStock As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsNotZero As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal PickListID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean) As CacheItem
            Dim ci As New CacheItem(Me.DBSearchText, Me.HasStock, Me.IsBiodynamic, Me.IsFineWine, Me.IsNotZero, Me.IsOrganic, Me.IsSparkling, Me.PickListID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.IsVegan, Me.IsVegetarian) With
                 {
                     .HasStock = HasStock,
                     .IsBiodynamic = IsBiodynamic,
                     .IsFineWine = IsFineWine,
                     .IsNotZero = IsNotZero,
                     .IsOrganic = IsOrganic,
                     .IsSparkling = IsSparkling,
                     .PickListID = PickListID,
                     .ProductCategoryID = ProductCategoryID,
                     .ProductID = ProductID,
                     .ProductSubCategoryID = ProductSubCategoryID,
                     .ProductTypeID = ProductTypeID,
                     .IsVegan = IsVegan,
                     .IsVegetarian = IsVegetarian,
                     .CacheItemID = Me.CacheItemID,
                     .CacheExpiryMins = Me.CacheExpiryMins,
                     .ExpiryDateTime = Me.ExpiryDateTime,
                     .ProcName = Me.ProcName,
                     .RootName = Me.RootName,
                     .RootDisplayName = Me.RootDisplayName,
                     .IsMaxRows = Me.IsMaxRows
                 }

            ' The filter below reads ci's values, so the arguments to ApplyLinq decide which rows
            ' survive, not this item's own filters.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim query As IEnumerable(Of DataRow)

                Try
                    ' ToList reads the row values inside this Try. A Boolean column holding
                    ' DBNull makes Field(Of Boolean) throw. With an ID filter set, a row whose
                    ' ID is DBNull compares as Nothing and is dropped.
                    query = From row In Me.MasterData.AsEnumerable()
                            Where (Not ci.HasStock OrElse (ci.HasStock AndAlso row.Field(Of Boolean)(Fields.HASSTOCK))) AndAlso
                                  (Not ci.IsBiodynamic OrElse (ci.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC))) AndAlso
                                  (Not ci.IsFineWine OrElse (ci.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE))) AndAlso
                                  (Not ci.IsNotZero OrElse (ci.IsNotZero AndAlso row.Field(Of Boolean)(Fields.ISNOTZERO))) AndAlso
                                  (Not ci.IsOrganic OrElse (ci.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC))) AndAlso
                                  (Not ci.IsSparkling OrElse (ci.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING))) AndAlso
                                  (Not ci.PickListID.HasValue OrElse (ci.PickListID.HasValue AndAlso row.Field(Of Integer?)(Fields.PICKLISTID) = ci.PickListID)) AndAlso
                                  (Not ci.ProductCategoryID.HasValue OrElse (ci.ProductCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = ci.ProductCategoryID)) AndAlso
                                  (Not ci.ProductID.HasValue OrElse (ci.ProductID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = ci.ProductID)) AndAlso
                                  (Not ci.ProductSubCategoryID.HasValue OrElse (ci.ProductSubCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = ci.ProductSubCategoryID)) AndAlso
                                  (Not ci.ProductTypeID.HasValue OrElse (ci.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = ci.ProductTypeID)) AndAlso
                                  (Not ci.IsVegan OrElse (ci.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN))) AndAlso
                                  (Not ci.IsVegetarian OrElse (ci.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN)))
                            Select row
                    query = query.ToList()
                Catch ex As Exception
                    ' Wraps any failure while reading the rows, keeping the original as the inner
                    ' exception so its type and stack stay available to the caller.
                    Throw New Exception("Linq filtering exception for PickListItem", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so this check picks between copying
                ' the surviving rows into a new table and, when none survive, Clone, which gives
                ' the same columns with no rows. Example: three loaded rows, IsVegan True and one
                ' row with ISVEGAN true gives a one-row table.
                If query IsNot Nothing AndAlso query.Count > 0 Then
                    ci.MasterData = query.CopyToDataTable()
                Else
                    ci.MasterData = Me.MasterData.Clone()
                End If
            Else
                ' Copy brings both columns and rows into a new table, so the new item does not
                ' share a DataTable with this one.
                ci.MasterData = Me.MasterData.Copy()
            End If

            ' The caller receives an independent item; this item's filters and MasterData stay as
            ' they were.
            Return ci
        End Function

#End Region

    End Class

End Namespace
