' Holds the keys and results of one bonded pick list item list query and produces narrowed copies
' of it. The API reads its key properties to match cached entries, passes SQLParameters to the
' stored procedure on a miss, and calls ApplyLinq on the chosen entry so each caller gets rows
' filtered to its own request. Filtering leaves the cached entry unchanged, because ApplyLinq
' builds a new item and new tables.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickListItem_List
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"

    ' ----------------------------------------------------------------
    ' KEYS
    ' ----------------------------------------------------------------

    Public Property DBSearchText As String
    ''' <summary>
    ''' Keys other than DBSearchText and BondedPickListID can be left False or without a value to
    ''' query more broadly; the API then treats such cached keys as wildcards.
    ''' </summary>
    Public Property BondedPickListID As Integer? ' <><><>
    Public Property HasStock As Boolean ' <><><>
    Public Property IsNotZero As Boolean ' <><><>
    Public Property ProducerID As Integer? ' <><><>
    Public Property ProductID As Integer? ' <><><>
    Public Property PurchaseOrderNo As Integer? ' <><><>
    Public Property SupplierID As Integer? ' <><><>

    ' ----------------------------------------------------------------
    ' SQL PARAMETERS
    ' ----------------------------------------------------------------

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            ' Built anew on each read, with one Input parameter per key, eight in all.
            Dim parameters As New List(Of SqlParameter)

            parameters.Add(CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            parameters.Add(CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID)) ' <><><>
            parameters.Add(CreateParameter("HasStock", SqlDbType.Bit, ParameterDirection.Input, HasStock)) ' <><><>
            parameters.Add(CreateParameter("IsNotZero", SqlDbType.Bit, ParameterDirection.Input, IsNotZero)) ' <><><>
            parameters.Add(CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID)) ' <><><>
            parameters.Add(CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID)) ' <><><>
            parameters.Add(CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo)) ' <><><>
            parameters.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID)) ' <><><>

            Return parameters

        End Get
    End Property

    ' ----------------------------------------------------------------
    ' LINQ PARAMETERS
    ' ----------------------------------------------------------------

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim parameters As New List(Of SqlParameter)

            ' Copies all eight SQL parameters, so the list is never empty and ApplyLinq always
            ' takes its filtering branch.
            parameters.AddRange(SQLParameters)

            Return parameters

        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(DBSearchText As String, BondedPickListID As Integer?, HasStock As Boolean, IsNotZero As Boolean, ProducerID As Integer?, ProductID As Integer?, PurchaseOrderNo As Integer?, SupplierID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.BondedPickListID = BondedPickListID ' <><><>
        Me.HasStock = HasStock ' <><><>
        Me.IsNotZero = IsNotZero ' <><><>
        Me.ProducerID = ProducerID ' <><><>
        Me.ProductID = ProductID ' <><><>
        Me.PurchaseOrderNo = PurchaseOrderNo ' <><><>
        Me.SupplierID = SupplierID ' <><><>
    End Sub

#End Region

#Region "ApplyLinq"

    Public Function ApplyLinq(HasStock As Boolean, IsNotZero As Boolean, ProducerID As Integer?, ProductID As Integer?, PurchaseOrderNo As Integer?, SupplierID As Integer?) As CacheItem ' <><><>

        ' Starts from this item's keys and metadata, then overwrites the six filter keys with the
        ' requested values, so the returned item describes the caller's request while DBSearchText
        ' and BondedPickListID stay those of the cached query.
        Dim linqCacheItem As New CacheItem(DBSearchText, BondedPickListID, Me.HasStock, Me.IsNotZero, Me.ProducerID, Me.ProductID, Me.PurchaseOrderNo, Me.SupplierID) With {
            .HasStock = HasStock,
            .IsNotZero = IsNotZero,
            .ProducerID = ProducerID,
            .ProductID = ProductID,
            .PurchaseOrderNo = PurchaseOrderNo,
            .SupplierID = SupplierID,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim result As IEnumerable(Of DataRow)
            Try
                ' Each Boolean clause reduces to: when the requested flag is True the row's column
                ' must be True, and when it is False every row passes. Each ID clause keeps a row
                ' only when no ID was requested or the row's column equals it. Example: HasStock
                ' True with ProductID 5 keeps rows whose HASSTOCK is True and PRODUCTID is 5.
                ' Field(Of Boolean) throws on a null column value.
                result = From row In MasterData
                         Where If(linqCacheItem.HasStock AndAlso (Not linqCacheItem.HasStock OrElse row.Field(Of Boolean)(Fields.HASSTOCK) = False), False, True) _
                         AndAlso If(linqCacheItem.IsNotZero AndAlso (Not linqCacheItem.IsNotZero OrElse row.Field(Of Boolean)(Fields.ISNOTZERO) = False), False, True) _
                         AndAlso If(linqCacheItem.ProducerID IsNot Nothing, If(linqCacheItem.ProducerID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCERID) = linqCacheItem.ProducerID), True) _
                         AndAlso If(linqCacheItem.ProductID IsNot Nothing, If(linqCacheItem.ProductID Is Nothing, False, row.Field(Of Integer?)(Fields.PRODUCTID) = linqCacheItem.ProductID), True) _
                         AndAlso If(linqCacheItem.PurchaseOrderNo IsNot Nothing, If(linqCacheItem.PurchaseOrderNo Is Nothing, False, row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = linqCacheItem.PurchaseOrderNo), True) _
                         AndAlso If(linqCacheItem.SupplierID IsNot Nothing, If(linqCacheItem.SupplierID Is Nothing, False, row.Field(Of Integer?)(Fields.SUPPLIERID) = linqCacheItem.SupplierID), True)
                         Select row
                ' ToList forces the query to run inside the Try, so a missing column or bad cast
                ' surfaces as the wrapped exception here rather than later when rows are read.
                result = result.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for BondedPickListItem_List", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no matches give an empty Clone that
            ' keeps the column structure.
            If result IsNot Nothing AndAlso result.Count > 0 Then
                linqCacheItem.MasterData = result.CopyToDataTable
            Else
                linqCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy gives the caller its own table, so changes to it do not reach the cached
            ' MasterData.
            linqCacheItem.MasterData = MasterData.Copy
        End If
        Return linqCacheItem

    End Function

#End Region

End Class
End Namespace
