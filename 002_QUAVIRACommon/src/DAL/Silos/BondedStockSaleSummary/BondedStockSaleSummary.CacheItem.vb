' Holds one set of bonded stock sale summary criteria together with its result table, and turns
' those criteria into stored-procedure parameters and into an in-memory row filter. SQLParameters
' feeds the database call, while ApplyLinq narrows a cached item's full MasterData to a caller's
' criteria and returns a new item, leaving the cached one unchanged.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedStockSaleSummary
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property LocationID As Integer?
    Public Property SalesOrderLineID As Integer?
    ''' <summary>
    ''' A plain Boolean cannot tell False from not given, so in filtering False places no
    ''' restriction on HASSTOCK.
    ''' </summary>
    Public Property HasStock As Boolean

    ''' <summary>
    ''' A new list is built on each read, with null IDs passed to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get

            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
            parameters.Add(ParameterHelper.CreateParameter("HasStock", SqlDbType.Bit, ParameterDirection.Input, HasStock))

            Return parameters

        End Get
    End Property

    ''' <summary>
    ''' Always holds the same three parameters as SQLParameters, so ApplyLinq always takes its
    ''' filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(LocationID As Integer?, SalesOrderLineID As Integer?, HasStock As Boolean)
        Me.LocationID = LocationID
        Me.SalesOrderLineID = SalesOrderLineID
        Me.HasStock = HasStock
    End Sub

    Overloads Function ApplyLinq(LocationID As Integer?, SalesOrderLineID As Integer?, HasStock As Boolean) As CacheItem

        ' The constructor values are overwritten at once, so the returned item carries the
        ' caller's criteria, not the cached ones.
        Dim clone As New CacheItem(Me.LocationID, Me.SalesOrderLineID, Me.HasStock)
        clone.LocationID = LocationID
        clone.SalesOrderLineID = SalesOrderLineID
        clone.HasStock = HasStock

        clone.CacheItemID = Me.CacheItemID
        clone.CacheExpiryMins = Me.CacheExpiryMins
        clone.ExpiryDateTime = Me.ExpiryDateTime
        clone.ProcName = Me.ProcName
        clone.RootName = Me.RootName
        clone.RootDisplayName = Me.RootDisplayName
        clone.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            'Filtering is required
            Dim linqFiltered As System.Collections.Generic.IEnumerable(Of DataRow)

            ' Example: with rows for locations 1 and 2, a request for LocationID 2, no
            ' SalesOrderLineID and HasStock False keeps only the location 2 rows, whatever their
            ' HASSTOCK value. Only when HasStock is True is HASSTOCK read, and a DBNull there
            ' fails and is rewrapped below.
            Try

                ' Rows with a null LOCATIONID or SALESORDERLINEID never match a requested value.
                ' ToList runs the query inside the Try.
                linqFiltered = From row As DataRow In Me.MasterData
                               Where _
               (clone.LocationID Is Nothing OrElse (Not clone.LocationID Is Nothing AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = clone.LocationID)) AndAlso _
               (clone.SalesOrderLineID Is Nothing OrElse (Not clone.SalesOrderLineID Is Nothing AndAlso row.Field(Of Integer?)(Fields.SALESORDERLINEID) = clone.SalesOrderLineID)) AndAlso _
               (Not clone.HasStock OrElse clone.HasStock = row.Field(Of Boolean)(Fields.HASSTOCK))
                               Select row
                linqFiltered = linqFiltered.ToList()

            Catch ex As Exception

                'Simplify the error message by excluding expected LINQ syntax details
                Throw New Exception("Linq filtering exception for BondedStockSaleSummary", ex)

            End Try

            ' CopyToDataTable throws on an empty sequence, so zero matches take Clone, which keeps
            ' the columns but no rows.
            If Not linqFiltered Is Nothing AndAlso linqFiltered.Count > 0 Then
                clone.MasterData = linqFiltered.CopyToDataTable
            Else
                'Zero rows
                clone.MasterData = Me.MasterData.Clone
            End If
        Else
            'Filtering is not required, so copy entire incoming data set and leave unchanged
            clone.MasterData = Me.MasterData.Copy
        End If

        Return clone

    End Function

End Class
End Namespace
