' Holds one cached result for the bonded stock sale details query: three optional filter values,
' the SQL parameters built from them, and the fetched rows. The API compares the filter properties
' to decide cache hits and passes SQLParameters to the stored procedure. ApplyLinq then returns a
' narrowed copy of the rows to the caller.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockSaleDetails

Public Class CacheItem : Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property LocationID As Integer?
Public Property SalesOrderLineID As Integer?
    
#Region "Parameters"
    ''' <summary>
    ''' Rebuilt on each read, so every caller gets new SqlParameter objects. All three parameters
    ''' are added in fixed order, even when their property is Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
#End Region


    Sub New()
        MyBase.New()
    End Sub

    Sub New(
        ClientID As Integer?, LocationID As Integer?, SalesOrderLineID As Integer?)

        Me.ClientID = ClientID
        Me.LocationID = LocationID
        Me.SalesOrderLineID = SalesOrderLineID

    End Sub

    ''' <summary>
    ''' The copy takes ClientID and LocationID from the arguments, not from this item, and carries
    ''' over only the properties listed. Example: a cached item with ClientID Nothing holds every
    ''' client, and ApplyLinq(7, Nothing) keeps rows whose CLIENTID column is 7 and leaves
    ''' LocationID unfiltered.
    ''' </summary>
    Function ApplyLinq(
                      ClientID As Integer?,
                      LocationID As Integer?
                      ) As CacheItem
        Dim result As New CacheItem(Me.ClientID, Me.LocationID, SalesOrderLineID) _
                            With {.ClientID = ClientID, _
                            .LocationID = LocationID, _
                            .CacheItemID = CacheItemID, _
                            .CacheExpiryMins = CacheExpiryMins, _
                            .ExpiryDateTime = ExpiryDateTime, _
                            .ProcName = ProcName, _
                            .RootName = RootName, _
                            .RootDisplayName = RootDisplayName, _
                            .IsMaxRows = IsMaxRows}

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                rows = From row In MasterData.AsEnumerable
                       Where
                       (
    If(Not result.ClientID Is Nothing, row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID, True) AndAlso
    If(Not result.LocationID Is Nothing, row.Field(Of Integer?)(Fields.LOCATIONID) = result.LocationID, True)
                       )
    Select row
                ' ToList runs the query here, inside the Try, so a missing column or bad cast is
                ' caught and wrapped with the silo name.
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for BondedStockSaleDetails", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone gives the
            ' same columns with no rows.
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both the schema and the rows, so changes by the caller do not reach
            ' the cached table.
            result.MasterData = MasterData.Copy
        End If

        Return result
    End Function

End Class

End Namespace
