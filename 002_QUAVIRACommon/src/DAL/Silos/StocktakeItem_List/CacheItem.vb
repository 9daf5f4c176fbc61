' Carries one request's seven criteria for the stocktake item list plus its cached result table.
' API.Get turns the criteria into stored-procedure parameters through SQLParameters and caches the
' item. It then calls ApplyLinq on the reused item to return a copy cut down by the five criteria
' that can be filtered in memory. DBSearchText and StocktakeID go only to the database and are
' never filtered here.
Imports System.CodeDom
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.StocktakeItem_List
    Public Class CacheItem
        Inherits Framework.CacheItem


        ''' <summary>
        ''' Sent only to the database, so a cached item is reused only for the same text.
        ''' </summary>
        Public Property DBSearchText As String
        ''' <summary>
        ''' Nothing means no restriction, both in the cached data and in ApplyLinq; the same holds
        ''' for ProductID and StockLocationID.
        ''' </summary>
        Public Property CountByUID As Integer?
        ''' <summary>
        ''' False means no restriction; True limits rows to those whose matching column is true. The
        ''' same holds for IsNotEmptyLocation.
        ''' </summary>
        Public Property IsNotAsPlanned As Boolean
        Public Property IsNotEmptyLocation As Boolean
        Public Property ProductID As Integer?
        Public Property StockLocationID As Integer?
        ''' <summary>
        ''' Sent only to the database and never filtered in memory.
        ''' </summary>
        Public Property StocktakeID As Integer?


        ''' <summary>
        ''' Builds a new list on every read, with seven parameters in constructor order. The two
        ''' flags are always sent as bits, never Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.Add(CreateParameter(ParameterNames.DBSEARCHTEXT, SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                result.Add(CreateParameter(ParameterNames.COUNTBYUID, SqlDbType.Int, ParameterDirection.Input, CountByUID))
                result.Add(CreateParameter(ParameterNames.ISNOTASPLANNED, SqlDbType.Bit, ParameterDirection.Input, IsNotAsPlanned))
                result.Add(CreateParameter(ParameterNames.ISNOTEMPTYLOCATION, SqlDbType.Bit, ParameterDirection.Input, IsNotEmptyLocation))
                result.Add(CreateParameter(ParameterNames.PRODUCTID, SqlDbType.Int, ParameterDirection.Input, ProductID))
                result.Add(CreateParameter(ParameterNames.STOCKLOCATIONID, SqlDbType.Int, ParameterDirection.Input, StockLocationID))
                result.Add(CreateParameter(ParameterNames.STOCKTAKEID, SqlDbType.Int, ParameterDirection.Input, StocktakeID))
                Return result
            End Get
        End Property

        ''' <summary>
        ''' A copy of SQLParameters, so it always holds seven entries.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get
        End Property


        ''' <summary>
        ''' Leaves the text and nullable criteria Nothing and both flags False.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(DBSearchText As String, CountByUID As Integer?, IsNotAsPlanned As Boolean, IsNotEmptyLocation As Boolean,
                       ProductID As Integer?, StockLocationID As Integer?, StocktakeID As Integer?)
            Me.DBSearchText = DBSearchText
            Me.CountByUID = CountByUID
            Me.IsNotAsPlanned = IsNotAsPlanned
            Me.IsNotEmptyLocation = IsNotEmptyLocation
            Me.ProductID = ProductID
            Me.StockLocationID = StockLocationID
            Me.StocktakeID = StocktakeID
        End Sub


        ''' <summary>
        ''' Called on the reused or newly queried entry with the request's own criteria, which may
        ''' be narrower than the entry's.
        ''' </summary>
        Public Function ApplyLinq(CountByUID As Integer?, IsNotAsPlanned As Boolean, IsNotEmptyLocation As Boolean,
                                  ProductID As Integer?, StockLocationID As Integer?) As CacheItem
            ' ==================================================================
            ' apply Linq to filter MasterData, based on Parameters 
            ' (return a new CacheItem)
            ' ==================================================================

            ' ----------------------------------------------------------------
            ' set up a result CacheItem that is cloned as much as required
            ' ----------------------------------------------------------------
            Dim result As New CacheItem(DBSearchText, Me.CountByUID, Me.IsNotAsPlanned, Me.IsNotEmptyLocation, Me.ProductID, Me.StockLocationID, StocktakeID)
            ' The five requested criteria overwrite those copied from the entry, while
            ' DBSearchText and StocktakeID stay as cached because reuse required them equal.
            ' CacheItemID and ExpiryDateTime carry over, so the copy still identifies its cache
            ' entry.
            With result
                .CountByUID = CountByUID
                .IsNotAsPlanned = IsNotAsPlanned
                .IsNotEmptyLocation = IsNotEmptyLocation
                .ProductID = ProductID
                .StockLocationID = StockLocationID
                .CacheItemID = CacheItemID
                .CacheExpiryMins = CacheExpiryMins
                .ExpiryDateTime = ExpiryDateTime
                .ProcName = ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = IsMaxRows
            End With

            If LinqParameters IsNot Nothing AndAlso
                    LinqParameters.Count > 0 Then

                ' ----------------------------------------------------------------
                ' apply Linq filters for the required overload
                ' ----------------------------------------------------------------
                Dim rowCollection As IEnumerable(Of DataRow)
                Try
                    ' Example: a request for ProductID 12 and IsNotAsPlanned True, with the rest
                    ' Nothing or False, keeps rows whose PRODUCTID is 12 and whose ISNOTASPLANNED
                    ' is true. OrElse skips reading a flag column unless that flag is requested,
                    ' so Field(Of Boolean) meets a DBNull there only in that case, where it
                    ' throws.
                    rowCollection = MasterData.AsEnumerable _
                        .Where(Function(row)
                                   ' Rows are filtered by the requested criteria, and Nothing or False keeps
                                   ' every row for that criterion.
                                   Return (ProductID Is Nothing OrElse ExactMatch((row.Field(Of Integer?)(Fields.PRODUCTID)), ProductID)) AndAlso
                                          (StockLocationID Is Nothing OrElse ExactMatch((row.Field(Of Integer?)(Fields.STOCKLOCATIONID)), StockLocationID)) AndAlso
                                          (CountByUID Is Nothing OrElse ExactMatch((row.Field(Of Integer?)(Fields.COUNTBYUID)), CountByUID)) AndAlso
                                          (IsNotAsPlanned = False OrElse row.Field(Of Boolean)(Fields.ISNOTASPLANNED)) AndAlso
                                          (IsNotEmptyLocation = False OrElse row.Field(Of Boolean)(Fields.ISNOTEMPTYLOCATION))
                               End Function) _
                        .Select(Function(row) row)
                    ' Running the query here, inside the Try, makes filter errors carry the
                    ' wrapping message; left deferred they would surface at Count or
                    ' CopyToDataTable, outside it.
                    rowCollection = rowCollection.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for StocktakeItem_List", ex)
                End Try

                ' ----------------------------------------------------------------
                ' apply filtered resultset to result MasterData
                ' ----------------------------------------------------------------
                If rowCollection IsNot Nothing AndAlso
                        rowCollection.Count > 0 Then
                    ' At least one row exists here, as CopyToDataTable throws on an empty
                    ' sequence.
                    result.MasterData = rowCollection.CopyToDataTable
                Else
                    ' No matching rows gives an empty table with the original columns.
                    result.MasterData = MasterData.Clone
                End If
            Else
                ' Copy keeps the caller's table apart from the cached one.
                result.MasterData = MasterData.Copy
            End If

            Return result
        End Function

    End Class
End Namespace
