' Holds one cached set of purchase order line search rows, together with the search text and three
' optional ids they were loaded for. SQLParameters turns those four values into stored procedure
' input parameters. ApplyLinq narrows an already loaded MasterData table by the three ids and
' returns a new item, leaving the source table unchanged. The filter reads its columns through the
' names in the Fields module, so a column renamed in the result set must be renamed there too.
Imports System.Data.SqlClient

Namespace DAL.Silos.PurchaseOrderLine_Search

    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property DBSearchText As String
        Public Property PurchaseOrderID As Integer?
        Public Property PurchaseOrderLineID As Integer?
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Builds a new list on each read, with one input parameter per property in the order
        ''' DBSearchText, PurchaseOrderID, PurchaseOrderLineID, SupplierID; each property is added
        ''' whether or not it holds a value.
        ''' </summary>
        Public ReadOnly Property SQLParameters() _
          As List(Of SqlParameter)

            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Return parameters

            End Get

        End Property

    ''' <summary>
    ''' Copies SQLParameters into a list of its own, so it always holds the same four entries.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)

      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get

    End Property

    Public Sub New()

    End Sub

    Public Sub New(DBSearchText As String,
                   PurchaseOrderID As Integer?,
                   PurchaseOrderLineID As Integer?,
                   SupplierID As Integer?)


      Me.DBSearchText = DBSearchText
      Me.PurchaseOrderID = PurchaseOrderID
      Me.PurchaseOrderLineID = PurchaseOrderLineID
      Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Returns a new item whose MasterData holds only the rows matching the given ids; DBSearchText
    ''' is carried over from this item and is not used as a filter.
    ''' </summary>
    Public Function ApplyLinq(PurchaseOrderID As Integer?,
                              PurchaseOrderLineID As Integer?,
                              SupplierID As Integer?) As CacheItem

      Dim newCacheItem = New CacheItem(Me.DBSearchText,
                                       Me.PurchaseOrderID,
                                       Me.PurchaseOrderLineID,
                                       Me.SupplierID)

      ' The ids passed in replace the ones the constructor copied, so the new item records the
      ' filter it was cut with rather than the values the data was loaded with.
      newCacheItem.PurchaseOrderID = PurchaseOrderID
      newCacheItem.PurchaseOrderLineID = PurchaseOrderLineID
      newCacheItem.SupplierID = SupplierID

      ' Cache bookkeeping is carried over, so the filtered item reports the same ID, expiry,
      ' procedure and row-limit flag as its source.
      newCacheItem.CacheItemID = Me.CacheItemID
      newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      newCacheItem.ProcName = Me.ProcName
      newCacheItem.RootName = Me.RootName
      newCacheItem.RootDisplayName = Me.RootDisplayName
      newCacheItem.IsMaxRows = Me.IsMaxRows

      If LinqParameters IsNot Nothing AndAlso
       LinqParameters.Count > 0 Then

        Dim lCollection As IEnumerable(Of DataRow)

        Try
          With newCacheItem
            ' ToList runs the query inside the Try, so errors in reading rows, such as a missing
            ' column, are wrapped there. An id left as Nothing passes every row. A row whose
            ' column is DBNull never matches a set id.
            lCollection = From row As DataRow In Me.MasterData
                          Where If(.PurchaseOrderID.HasValue, .PurchaseOrderID.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERID) = .PurchaseOrderID, True) _
                            AndAlso If(.PurchaseOrderLineID.HasValue, .PurchaseOrderLineID.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERLINEID) = .PurchaseOrderLineID, True) _
                            AndAlso If(.SupplierID.HasValue, .SupplierID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = .SupplierID, True)
                          Select row

          End With
            lCollection = lCollection.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for PurchaseOrderLine_Search", ex)
        End Try

        ' Example: MasterData rows with PURCHASEORDERID 5, 5 and 7, filtered by PurchaseOrderID 5
        ' with the other ids Nothing, give two rows here; filtering by 9 gives none and takes the
        ' Else branch.
        If lCollection IsNot Nothing AndAlso
          lCollection.Count > 0 Then

          newCacheItem.MasterData = lCollection.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty match gets a Clone instead:
          ' the same columns with no rows.
          newCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates both schema and rows, so later changes to the returned table do not
        ' reach the cached one.
        newCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return newCacheItem
    End Function

    End Class

    ''' <summary>
    ''' Column names as they appear in the loaded result table; ApplyLinq reads the three id columns
    ''' through these.
    ''' </summary>
    Public Module Fields

        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public ORDERLINESUMMARY As String = "ORDERLINESUMMARY"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public STOCKTYPENAME As String = "STOCKTYPENAME"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public PRODUCERNAME As String = "PRODUCERNAME"
        Public PRODUCTCODE As String = "PRODUCTCODE"

    End Module

End Namespace
