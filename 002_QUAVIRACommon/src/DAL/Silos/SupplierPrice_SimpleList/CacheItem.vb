' Holds one cached SupplierPrice_SimpleList result set with the four filter values it was loaded
' with, and derives narrower cached items from it in memory. SQLParameters turns the filter values
' into stored-procedure input parameters, and LinqParameters returns the same four in a separate
' list. ApplyLinq builds a new item that keeps this item's cache settings but takes the filter
' values it is given. It fills the new item's MasterData with the matching rows of this item's
' MasterData, so later filters run without another database call.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SupplierPrice_SimpleList
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Properties"

        ''' <summary>
        ''' In ApplyLinq a Nothing ID puts no filter on that column, and IsActive False lets active
        ''' and inactive rows both pass.
        ''' </summary>
        Public Property IsActive As Boolean
        Public Property ProductID As Integer?
        Public Property StockTypeID As Integer?
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Built anew on each read, so callers may change the returned list without touching the
        ''' item.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
                parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, Me.StockTypeID))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))

                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

#End Region

        ' =======================================
        ' ======== CONSTRUCTOR SUBROUTINES ========
        ' =======================================

        ''' <summary>
        '''   Default constructor
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        '''   Non-default constructor
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub New(ByVal IsActive As Boolean, ByVal ProductID As Integer?, ByVal StockTypeID As Integer?, ByVal SupplierID As Integer?)
            Me.IsActive = IsActive
            Me.ProductID = ProductID
            Me.StockTypeID = StockTypeID
            Me.SupplierID = SupplierID
        End Sub

        Public Function ApplyLinq(ByVal IsActive As Boolean, ByVal ProductID As Integer?, ByVal StockTypeID As Integer?, ByVal SupplierID As Integer?) As CacheItem
            Dim newItem = New CacheItem(Me.IsActive, Me.ProductID, Me.StockTypeID, Me.SupplierID)
            newItem.IsActive = IsActive
            newItem.ProductID = ProductID
            newItem.StockTypeID = StockTypeID
            newItem.SupplierID = SupplierID
            ' The copy carries this item's cache identity, expiry and procedure details, so the
            ' filtered item expires and reports like its source.
            newItem.CacheItemID = Me.CacheItemID
            newItem.CacheExpiryMins = Me.CacheExpiryMins
            newItem.ExpiryDateTime = Me.ExpiryDateTime
            newItem.ProcName = Me.ProcName
            newItem.RootName = Me.RootName
            newItem.RootDisplayName = Me.RootDisplayName
            newItem.IsMaxRows = Me.IsMaxRows

            ' Apply the linq
            If (Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0) Then
                ' Get all the rows from the proc that match the parameters
                Dim filterRows As IEnumerable(Of DataRow)

                ' Example: with IsActive True, ProductID 5 and the other IDs Nothing, a row passes
                ' only when its ISACTIVE is True and its PRODUCTID is 5. With IsActive False and
                ' all IDs Nothing, every row passes. When IsActive is True, Field(Of Boolean)
                ' throws on a DBNull ISACTIVE, and the Catch below wraps that error.
                Try
                    ' ToList reads the rows inside this Try.
                    filterRows = From row In Me.MasterData
                                 Where If(newItem.IsActive, If(newItem.IsActive, row.Field(Of Boolean)(Fields.ISACTIVE), False), True) _
                                   AndAlso If(newItem.ProductID Is Nothing, True, If(newItem.ProductID Is Nothing,
                                               False, row.Field(Of Int32?)(Fields.PRODUCTID) = newItem.ProductID)) _
                                   AndAlso If(newItem.StockTypeID Is Nothing, True, If(newItem.StockTypeID Is Nothing,
                                               False, row.Field(Of Int32?)(Fields.STOCKTYPEID) = newItem.StockTypeID)) _
                                   AndAlso If(newItem.SupplierID Is Nothing, True, If(newItem.SupplierID Is Nothing,
                                               False, row.Field(Of Int32?)(Fields.SUPPLIERID) = newItem.SupplierID))
                                 Select row
                    filterRows = filterRows.ToList()
                Catch ex As Exception
                    ' The first error is kept as InnerException, so the failing column or cast can
                    ' still be traced.
                    Throw New Exception("Linq filtering exception for SupplierPrice_SimpleList", ex)
                End Try

                ' CopyToDataTable throws when it is given no rows, so an empty match is handled
                ' separately with a schema-only clone.
                If (filterRows IsNot Nothing AndAlso filterRows.Count > 0) Then
                    newItem.MasterData = filterRows.CopyToDataTable()
                Else
                    ' Create empty table
                    newItem.MasterData = Me.MasterData.Clone()
                End If
            Else
                ' Copy brings both schema and rows, so the new item does not share a DataTable
                ' with this one.
                newItem.MasterData = Me.MasterData.Copy()
            End If

            Return newItem
        End Function

    End Class
End Namespace
