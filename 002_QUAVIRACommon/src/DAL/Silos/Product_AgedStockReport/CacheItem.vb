' Holds the filter settings for the aged stock product report and narrows an already loaded result
' table in memory. The eleven properties serve both as stored procedure inputs, through
' SQLParameters, and as filter criteria in ApplyLinq. ApplyLinq builds a new CacheItem, copies the
' base cache metadata across, and fills its MasterData with the rows of the current MasterData
' that pass every active filter. The source item's MasterData is read but not altered, so repeated
' calls can filter the same source.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers


Namespace DAL.Silos.Product_AgedStockReport


    Public Class CacheItem


        Inherits QUAVIRA.Common.DAL.Framework.CacheItem


#Region " Public Properties "


        ''' <summary>
        ''' A False flag means ApplyLinq does not filter on that attribute, while True keeps only
        ''' rows whose matching column is True. The other Boolean flags below follow the same rule.
        ''' </summary>
        Public Property IsBiodynamic As Boolean


        Public Property IsFineWine As Boolean


        Public Property IsOrganic As Boolean


        Public Property IsSparkling As Boolean


        ''' <summary>
        ''' A Nothing ID turns that filter off in ApplyLinq, while a value keeps only rows whose
        ''' column equals it. For example, ProducerID = 7 keeps the rows with PRODUCERID 7. The
        ''' other nullable IDs behave the same way.
        ''' </summary>
        Public Property ProducerID As Integer?


        Public Property ProductCategoryID As Integer?


        Public Property ProductID As Integer?


        Public Property ProductSubCategoryID As Integer?


        Public Property ProductTypeID As Integer?


        Public Property IsVegan As Boolean


        Public Property IsVegetarian As Boolean


        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Builds a new list on every read, so a caller may add to or reorder the result
                ' without affecting later reads. Parameter names carry no prefix, and the Nullable
                ' IDs are passed as they are.
                Dim parameters As New List(Of SqlParameter)


                parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))


                parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))


                parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))


                parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))


                parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, Me.ProducerID))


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
        ''' Overloads hides the base class member of the same name. Here it returns a new list
        ''' filled from one call to SQLParameters, so it holds eleven entries.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)


                parameters.AddRange(Me.SQLParameters)


                Return parameters
            End Get
        End Property


#End Region

#Region " Constructors "


        ''' <summary>
        ''' Leaves every flag False and every ID Nothing, which makes ApplyLinq keep all rows.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Assigns each argument to the property of the same name. ApplyLinq uses it to clone the
        ''' current filter values.
        ''' </summary>
        Public Sub New(ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean)
            Me.IsBiodynamic = IsBiodynamic
            Me.IsFineWine = IsFineWine
            Me.IsOrganic = IsOrganic
            Me.IsSparkling = IsSparkling
            Me.ProducerID = ProducerID
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductID = ProductID
            Me.ProductSubCategoryID = ProductSubCategoryID
            Me.ProductTypeID = ProductTypeID
            Me.IsVegan = IsVegan
            Me.IsVegetarian = IsVegetarian
        End Sub


#Region " Linq Members "


        ''' <summary>
        ''' Returns a new CacheItem whose filters are the arguments and whose MasterData holds the
        ''' matching rows of this item's MasterData. Example: with IsOrganic True, ProductTypeID 3
        ''' and every other filter off, a row is kept only if ISORGANIC is True and PRODUCTTYPEID is
        ''' 3.
        ''' </summary>
        Public Overloads Function ApplyLinq(ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean) As CacheItem


            Dim cacheItemToReturn As New CacheItem(Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProducerID, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTypeID, Me.IsVegan, Me.IsVegetarian)


            ' Each argument replaces the value copied by the constructor, so the new item's
            ' filters are exactly the arguments, and the query below reads them from
            ' cacheItemToReturn.
            cacheItemToReturn.IsBiodynamic = IsBiodynamic


            cacheItemToReturn.IsFineWine = IsFineWine


            cacheItemToReturn.IsOrganic = IsOrganic


            cacheItemToReturn.IsSparkling = IsSparkling


            cacheItemToReturn.ProducerID = ProducerID


            cacheItemToReturn.ProductCategoryID = ProductCategoryID


            cacheItemToReturn.ProductID = ProductID


            cacheItemToReturn.ProductSubCategoryID = ProductSubCategoryID


            cacheItemToReturn.ProductTypeID = ProductTypeID


            cacheItemToReturn.IsVegan = IsVegan


            cacheItemToReturn.IsVegetarian = IsVegetarian

            ' Carries the base class bookkeeping across, so the filtered item shares the source's
            ' ID, expiry, procedure name, root names and max-rows flag.
            cacheItemToReturn.CacheItemID = Me.CacheItemID
            cacheItemToReturn.CacheExpiryMins = Me.CacheExpiryMins
            cacheItemToReturn.ExpiryDateTime = Me.ExpiryDateTime
            cacheItemToReturn.ProcName = Me.ProcName
            cacheItemToReturn.RootName = Me.RootName
            cacheItemToReturn.RootDisplayName = Me.RootDisplayName
            cacheItemToReturn.IsMaxRows = Me.IsMaxRows
            ' Filters only when parameters exist; otherwise the whole table is copied.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)


                Try
                    ' Each clause is true when its filter is off or when the row matches it, and
                    ' all the clauses are joined with AndAlso. Field(Of Boolean) throws on a
                    ' DBNull flag column, and the Catch below wraps that error.
                    rows = From row In Me.MasterData
                           Where ((Not cacheItemToReturn.IsBiodynamic OrElse (cacheItemToReturn.IsBiodynamic AndAlso row.Field(Of Boolean)(Fields.ISBIODYNAMIC) = True)) AndAlso
                                  (Not cacheItemToReturn.IsFineWine OrElse (cacheItemToReturn.IsFineWine AndAlso row.Field(Of Boolean)(Fields.ISFINEWINE) = True)) AndAlso
                                  (Not cacheItemToReturn.IsOrganic OrElse (cacheItemToReturn.IsOrganic AndAlso row.Field(Of Boolean)(Fields.ISORGANIC) = True)) AndAlso
                                  (Not cacheItemToReturn.IsSparkling OrElse (cacheItemToReturn.IsSparkling AndAlso row.Field(Of Boolean)(Fields.ISSPARKLING) = True)) AndAlso
                                  (cacheItemToReturn.ProducerID Is Nothing OrElse (cacheItemToReturn.ProducerID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCERID) = cacheItemToReturn.ProducerID)) AndAlso
                                  (cacheItemToReturn.ProductCategoryID Is Nothing OrElse (cacheItemToReturn.ProductCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = cacheItemToReturn.ProductCategoryID)) AndAlso
                                  (cacheItemToReturn.ProductID Is Nothing OrElse (cacheItemToReturn.ProductID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTID) = cacheItemToReturn.ProductID)) AndAlso
                                  (cacheItemToReturn.ProductSubCategoryID Is Nothing OrElse (cacheItemToReturn.ProductSubCategoryID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = cacheItemToReturn.ProductSubCategoryID)) AndAlso
                                  (cacheItemToReturn.ProductTypeID Is Nothing OrElse (cacheItemToReturn.ProductTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = cacheItemToReturn.ProductTypeID)) AndAlso
                                  (Not cacheItemToReturn.IsVegan OrElse (cacheItemToReturn.IsVegan AndAlso row.Field(Of Boolean)(Fields.ISVEGAN) = True)) AndAlso
                                  (Not cacheItemToReturn.IsVegetarian OrElse (cacheItemToReturn.IsVegetarian AndAlso row.Field(Of Boolean)(Fields.ISVEGETARIAN) = True)))
                           Select row
                    ' LINQ queries run lazily, so ToList forces evaluation here, inside the Try.
                    ' Without it, a bad row would throw later in CopyToDataTable, outside the
                    ' wrapper.
                    rows = rows.ToList()


                Catch ex As Exception
                    ' Keeps the original error as the inner exception.
                    Throw New Exception("Linq filtering exception for Product_AgedStockReport", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the code
                ' falls through to Clone, which gives an empty table with the source schema.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    cacheItemToReturn.MasterData = rows.CopyToDataTable
                Else
                    cacheItemToReturn.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the new item does not share a DataTable
                ' with this one.
                cacheItemToReturn.MasterData = Me.MasterData.Copy
            End If
            Return cacheItemToReturn
        End Function


#End Region

#End Region

    End Class


End Namespace
