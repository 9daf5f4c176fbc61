' Holds the filter criteria for a cached stock movement query and turns them into SQL parameters
' or an in-memory row filter. SQLParameters supplies the criteria to the database call, and
' LinqParameters returns that same list. ApplyLinq builds a new item from this one, keeping its
' dates and cache settings but using new criteria. It then filters this item's MasterData rows in
' memory, so a narrower query can be answered from already-loaded rows. This item is only read
' during that step, and all results go to the returned copy.
Imports System.Data
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Movement

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' ApplyLinq carries DateFrom and DateTo over unchanged and never filters rows on them, so
        ''' only the other criteria can be narrowed in memory.
        ''' </summary>
        Public Property DateFrom As System.Nullable(Of DateTime)

            Public Property DateTo As System.Nullable(Of DateTime)

            Public Property AddedByUID As System.Nullable(Of Integer)

            Public Property ClientID As System.Nullable(Of Integer)

            ''' <summary>
            ''' Because IsCurrent and IsOurStock are plain Booleans, False can't mean "only
            ''' non-current"; in ApplyLinq, False means the flag is not filtered at all.
            ''' </summary>
            Public Property IsCurrent As Boolean

            Public Property IsOurStock As Boolean

            Public Property LocationID As System.Nullable(Of Integer)

            Public Property MovementTypeID As System.Nullable(Of Integer)

            Public Property ProductID As System.Nullable(Of Integer)

            Public Property StockLocationID As System.Nullable(Of Integer)

            Public Property StockTypeID As System.Nullable(Of Integer)

            Public Property PurchaseOrderNo As System.Nullable(Of Integer)

            Public Property ProductTypeID As System.Nullable(Of Integer)

        ''' <summary>
        ''' A new list is built on every Get, so a caller that changes it leaves later reads
        ''' unaffected. It always holds 13 parameters in this fixed order, including criteria that
        ''' are Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom))
                parameters.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo))
                parameters.Add(ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, Me.AddedByUID))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
                parameters.Add(ParameterHelper.CreateParameter("IsCurrent", SqlDbType.Bit, ParameterDirection.Input, Me.IsCurrent))
                parameters.Add(ParameterHelper.CreateParameter("IsOurStock", SqlDbType.Bit, ParameterDirection.Input, Me.IsOurStock))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID))
                parameters.Add(ParameterHelper.CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, Me.MovementTypeID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
                parameters.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.StockLocationID))
                parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, Me.StockTypeID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderNo))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Overloads hides the base class member of this name. The result holds the same 13
        ''' parameters as SQLParameters.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Arguments are assigned in the same order as SQLParameters. ApplyLinq calls this by
        ''' position, so swapping two Nullable(Of Integer) parameters would still compile but would
        ''' silently mix up criteria.
        ''' </summary>
        Public Sub New(ByVal DateFrom As Nullable(Of DateTime), ByVal DateTo As Nullable(Of DateTime), ByVal AddedByUID As Nullable(Of Integer), ByVal ClientID As Nullable(Of Integer), ByVal IsCurrent As Boolean, ByVal IsOurStock As Boolean, ByVal LocationID As Nullable(Of Integer), ByVal MovementTypeID As Nullable(Of Integer), ByVal ProductID As Nullable(Of Integer), ByVal StockLocationID As Nullable(Of Integer), ByVal StockTypeID As Nullable(Of Integer), ByVal PurchaseOrderNo As Nullable(Of Integer), ByVal ProductTypeID As Nullable(Of Integer))
            Me.New()
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.AddedByUID = AddedByUID
            Me.ClientID = ClientID
            Me.IsCurrent = IsCurrent
            Me.IsOurStock = IsOurStock
            Me.LocationID = LocationID
            Me.MovementTypeID = MovementTypeID
            Me.ProductID = ProductID
            Me.StockLocationID = StockLocationID
            Me.StockTypeID = StockTypeID
            Me.PurchaseOrderNo = PurchaseOrderNo
            Me.ProductTypeID = ProductTypeID
        End Sub

        ''' <summary>
        ''' Takes every criterion except the two dates and returns a new CacheItem. Example: if this
        ''' item holds all movements and is called with ClientID 7 and the rest Nothing/False, the
        ''' result holds only client 7's rows.
        ''' </summary>
        Public Overloads Function ApplyLinq(ByVal AddedByUID As Nullable(Of Integer), ByVal ClientID As Nullable(Of Integer), ByVal IsCurrent As Boolean, ByVal IsOurStock As Boolean, ByVal LocationID As Nullable(Of Integer), ByVal MovementTypeID As Nullable(Of Integer), ByVal ProductID As Nullable(Of Integer), ByVal StockLocationID As Nullable(Of Integer), ByVal StockTypeID As Nullable(Of Integer), ByVal PurchaseOrderNo As Nullable(Of Integer), ByVal ProductTypeID As Nullable(Of Integer)) As CacheItem
            ' The copy starts with all of this item's values, and then all eleven criteria are
            ' overwritten below. Passing Nothing therefore clears a criterion instead of keeping
            ' this item's value. Example: Me.ClientID = 7 with ClientID Nothing gives a copy with
            ' no client filter.
            Dim copiedCacheItem As New CacheItem(Me.DateFrom, Me.DateTo, Me.AddedByUID, Me.ClientID, Me.IsCurrent, Me.IsOurStock, Me.LocationID, Me.MovementTypeID, Me.ProductID, Me.StockLocationID, Me.StockTypeID, Me.PurchaseOrderNo, Me.ProductTypeID)
            copiedCacheItem.AddedByUID = AddedByUID
            copiedCacheItem.ClientID = ClientID
            copiedCacheItem.IsCurrent = IsCurrent
            copiedCacheItem.IsOurStock = IsOurStock
            copiedCacheItem.LocationID = LocationID
            copiedCacheItem.MovementTypeID = MovementTypeID
            copiedCacheItem.ProductID = ProductID
            copiedCacheItem.StockLocationID = StockLocationID
            copiedCacheItem.StockTypeID = StockTypeID
            copiedCacheItem.PurchaseOrderNo = PurchaseOrderNo
            copiedCacheItem.ProductTypeID = ProductTypeID

            ' The constructor doesn't set these base cache fields, so they are copied by hand.
            ' Without them the filtered item would lose its ID, procedure name and expiry.
            copiedCacheItem.CacheItemID = Me.CacheItemID
            copiedCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            copiedCacheItem.ExpiryDateTime = Me.ExpiryDateTime
            copiedCacheItem.ProcName = Me.ProcName
            copiedCacheItem.RootName = Me.RootName
            copiedCacheItem.RootDisplayName = Me.RootDisplayName
            copiedCacheItem.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)

                ' The query reads the criteria from copiedCacheItem, which were just set from the
                ' arguments, not from this item. Criteria that are Nothing or False pass every
                ' row, and the rest are joined with AndAlso.
                Try
                    ' ToList runs the query here, so a filter error is wrapped by the Catch below.
                    ' Each ID column is compared as Integer?, so a row holding
                    ' DBNull there gives Nothing and is dropped once that criterion is set.
                    ' Example: ClientID = 7 keeps CLIENTID 7 and drops both 8 and null. Field(Of
                    ' Boolean) throws on DBNull, but only when the matching flag is True.
                    rows = From row In Me.MasterData
                            Where _
                        (If(copiedCacheItem.AddedByUID Is Nothing, True, If(copiedCacheItem.AddedByUID Is Nothing, False, row.Field(Of Integer?)(Fields.ADDEDBYUID) = copiedCacheItem.AddedByUID))) _
                    AndAlso (If(copiedCacheItem.ClientID Is Nothing, True, If(copiedCacheItem.ClientID Is Nothing, False, row.Field(Of Integer?)(Fields.CLIENTID) = copiedCacheItem.ClientID))) _
                    AndAlso (If(copiedCacheItem.IsCurrent = False, True, If(copiedCacheItem.IsCurrent = True AndAlso (copiedCacheItem.IsCurrent = True AndAlso row.Field(Of Boolean)(Fields.ISCURRENT) = True), True, False))) _
                    AndAlso (If(copiedCacheItem.IsOurStock = False, True, If(copiedCacheItem.IsOurStock = True AndAlso (copiedCacheItem.IsOurStock = True AndAlso row.Field(Of Boolean)(Fields.ISOURSTOCK) = True), True, False))) _
                    AndAlso (If(copiedCacheItem.LocationID Is Nothing, True, If(copiedCacheItem.LocationID Is Nothing, False, row.Field(Of Integer?)(Fields.LOCATIONID) = copiedCacheItem.LocationID))) _
                    AndAlso (If(copiedCacheItem.MovementTypeID Is Nothing, True, If(copiedCacheItem.MovementTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.MOVEMENTTYPEID) = copiedCacheItem.MovementTypeID))) _
                    AndAlso (If(copiedCacheItem.ProductID Is Nothing, True, If(copiedCacheItem.ProductID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCTID) = copiedCacheItem.ProductID))) _
                    AndAlso (If(copiedCacheItem.StockLocationID Is Nothing, True, If(copiedCacheItem.StockLocationID Is Nothing, False, row.Field(Of Integer?)(Fields.STOCKLOCATIONID) = copiedCacheItem.StockLocationID))) _
                    AndAlso (If(copiedCacheItem.StockTypeID Is Nothing, True, If(copiedCacheItem.StockTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.STOCKTYPEID) = copiedCacheItem.StockTypeID))) _
                    AndAlso (If(copiedCacheItem.PurchaseOrderNo Is Nothing, True, If(copiedCacheItem.PurchaseOrderNo Is Nothing, False, row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = copiedCacheItem.PurchaseOrderNo))) _
                    AndAlso (If(copiedCacheItem.ProductTypeID Is Nothing, True, If(copiedCacheItem.ProductTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = copiedCacheItem.ProductTypeID))) _
                Select row
                    rows = rows.ToList()
                Catch ex As Exception
                    ' Any failure in the query is rethrown with the original exception as
                    ' InnerException.
                    Throw New Exception("Linq filtering exception for Movement", ex)
                End Try


                ' CopyToDataTable throws when its source has no rows, so an empty result must take
                ' the other branch.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    copiedCacheItem.MasterData = rows.CopyToDataTable()
                Else
                    ' Clone copies only the column structure, so callers get an empty table with
                    ' the same columns rather than Nothing.
                    copiedCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both structure and rows, so changes to the returned table don't
                ' reach this item's MasterData.
                copiedCacheItem.MasterData = Me.MasterData.Copy
            End If

            Return copiedCacheItem
        End Function

    End Class

End Namespace
