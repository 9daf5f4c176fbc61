' Holds the filter values and fetched rows for one cached stocktake item list, and narrows a
' cached result to new filters without another database call. SQLParameters turns the seven filter
' properties into stored procedure inputs. ApplyLinq builds a fresh CacheItem whose MasterData
' keeps only the rows of this item's MasterData that match the new filters. StocktakeID and
' DBSearchText are carried over and are never used to narrow rows here. The Fields module supplies
' the column names the filter reads.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.StocktakeItem_List

  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Properties"

    Property DBSearchText As String
    Property CountByUID As Integer?
    Property IsNotAsPlanned As Boolean
    Property IsNotEmptyLocation As Boolean
    Property ProductID As Integer?
    Property StockLocationID As Integer?
    Property StocktakeID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, with one Input parameter per filter property in a fixed
    ''' order.
    ''' </summary>
    ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        parameters.Add(ParameterHelper.CreateParameter("CountByUID", SqlDbType.Int, ParameterDirection.Input, CountByUID))
        parameters.Add(ParameterHelper.CreateParameter("IsNotAsPlanned", SqlDbType.Bit, ParameterDirection.Input, IsNotAsPlanned))
        parameters.Add(ParameterHelper.CreateParameter("IsNotEmptyLocation", SqlDbType.Bit, ParameterDirection.Input, IsNotEmptyLocation))
        parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
        parameters.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Copies the SQLParameters list into a new list; ApplyLinq only checks that it is not empty
    ''' before filtering.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Sets every filter at once. The parameterless constructor leaves the nullable IDs as Nothing
    ''' and the flags as False, which ApplyLinq treats as no filter.
    ''' </summary>
    Sub New(DBSearchText As String, CountByUID As Integer?, IsNotAsPlanned As Boolean, IsNotEmptyLocation As Boolean, ProductID As Integer?, StockLocationID As Integer?, StocktakeID As Integer?)

      Me.DBSearchText = DBSearchText
      Me.CountByUID = CountByUID
      Me.IsNotAsPlanned = IsNotAsPlanned
      Me.IsNotEmptyLocation = IsNotEmptyLocation
      Me.ProductID = ProductID
      Me.StockLocationID = StockLocationID
      Me.StocktakeID = StocktakeID

    End Sub

    Sub New()

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Example: ApplyLinq(Nothing, True, False, 5, Nothing) keeps only rows with ISNOTASPLANNED
    ''' True and PRODUCTID 5, and the other three arguments restrict nothing. The result takes this
    ''' item's ID, expiry, proc and root names and IsMaxRows, so callers see the same cache state.
    ''' </summary>
    Function ApplyLinq(CountByUID As Integer?, IsNotAsPlanned As Boolean, IsNotEmptyLocation As Boolean, ProductID As Integer?, StockLocationID As Integer?) As CacheItem

      Dim p As New CacheItem(DBSearchText, Me.CountByUID, Me.IsNotAsPlanned, Me.IsNotEmptyLocation, Me.ProductID, Me.StockLocationID, StocktakeID)
      p.CountByUID = CountByUID
      p.IsNotAsPlanned = IsNotAsPlanned
      p.IsNotEmptyLocation = IsNotEmptyLocation
      p.ProductID = ProductID
      p.StockLocationID = StockLocationID
      p.CacheItemID = CacheItemID
      p.CacheExpiryMins = CacheExpiryMins
      p.ExpiryDateTime = ExpiryDateTime
      p.ProcName = ProcName
      p.RootName = RootName
      p.RootDisplayName = RootDisplayName
      p.IsMaxRows = IsMaxRows
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim dr As IEnumerable(Of DataRow) = Nothing

        Try

          ' Nothing or False means no filter on that column, so rows with a flag False cannot be
          ' selected on their own. A row whose column is NULL fails a set integer filter, because
          ' the nullable comparison yields Nothing. ToList runs the query inside this Try.
          dr = From row In MasterData
               Where (p.CountByUID Is Nothing OrElse row.Field(Of Integer?)(Fields.COUNTBYUID) = p.CountByUID) _
                 AndAlso (p.IsNotAsPlanned = False OrElse row.Field(Of Boolean)(Fields.ISNOTASPLANNED) = p.IsNotAsPlanned) _
                 AndAlso (p.IsNotEmptyLocation = False OrElse row.Field(Of Boolean)(Fields.ISNOTEMPTYLOCATION) = p.IsNotEmptyLocation) _
                 AndAlso (p.ProductID Is Nothing OrElse row.Field(Of Integer?)(Fields.PRODUCTID) = p.ProductID) _
                 AndAlso (p.StockLocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.STOCKLOCATIONID) = p.StockLocationID)
               Select row
          dr = dr.ToList()

        Catch ex As Exception

          ' Any failure while filtering is rethrown with the list's name, and the cause is kept as
          ' InnerException.
          Throw New Exception("Linq filtering exception for StocktakeItem_List", ex)

        End Try

        ' CopyToDataTable throws on an empty sequence. When nothing matches, the schema-only Clone
        ' is used instead, so the caller still gets the columns with zero rows.
        If dr IsNot Nothing AndAlso dr.Count > 0 Then
          p.MasterData = dr.CopyToDataTable()
        Else
          p.MasterData = MasterData.Clone
        End If
      Else
        ' Copy, unlike Clone, brings the rows as well, so the returned item holds all of this
        ' item's data in its own table.
        p.MasterData = MasterData.Copy
      End If

      Return p
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Column names of the result set. ApplyLinq reads COUNTBYUID, ISNOTASPLANNED,
  ''' ISNOTEMPTYLOCATION, PRODUCTID and STOCKLOCATIONID by these names, so they must match the
  ''' columns the stored procedure returns.
  ''' </summary>
  Public Module Fields
    Public ACTUALITEMQTY As String = "ACTUALITEMQTY"
    Public COSTPRICEDIFFERENCE As String = "COSTPRICEDIFFERENCE"
    Public COUNTBYINITIALS As String = "COUNTBYINITIALS"
    Public COUNTBYUID As String = "COUNTBYUID"
    Public COUNTDATETIME As String = "COUNTDATETIME"
    Public EXPECTEDITEMQTY As String = "EXPECTEDITEMQTY"
    Public ISNOTASPLANNED As String = "ISNOTASPLANNED"
    Public ISNOTEMPTYLOCATION As String = "ISNOTEMPTYLOCATION"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public ITEMQTYDIFFERENCE As String = "ITEMQTYDIFFERENCE"
    Public LINECOSTPRICE As String = "LINECOSTPRICE"
    Public LOCATIONID As String = "LOCATIONID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTID As String = "PRODUCTID"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKTAKEID As String = "STOCKTAKEID"
    Public STOCKTAKEITEMID As String = "STOCKTAKEITEMID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  End Module

End Namespace
