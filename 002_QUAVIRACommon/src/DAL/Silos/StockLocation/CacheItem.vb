Namespace DAL.Silos.StockLocation

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Property DispatchLocationID As Integer?

        Property LocationID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLocationID))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Sub New()
            ' Create a private instance of search parameters
        End Sub

        Public Sub New(ByVal DispatchLocationID As Integer?, ByVal LocationID As Integer?)
            ' Create a private instance of search parameters
            Me.DispatchLocationID = DispatchLocationID
            Me.LocationID = LocationID
        End Sub

        ''' <summary>
        ''' Builds a new item narrowed to the given values, and a Nothing value leaves that column
        ''' unfiltered. This item and its MasterData are left as they were.
        ''' </summary>
        Public Function ApplyLinq(ByVal DispatchLocationID As Integer?, ByVal LocationID As Integer?) As CacheItem
            ' Currently every Linq query creates a new CacheItem whether the query gets a hit or not. 
            Dim iKitem As New CacheItem(Me.DispatchLocationID, Me.LocationID)
            ' Linq to the search parameters of this item to see
            ' if this item holds the requested data
            iKitem.DispatchLocationID = DispatchLocationID
            iKitem.LocationID = LocationID
            ' Copy parent properties
            iKitem.CacheItemID = CacheItemID
            iKitem.CacheExpiryMins = CacheExpiryMins
            iKitem.ExpiryDateTime = ExpiryDateTime
            ' Copy from procresult
            iKitem.ProcName = ProcName
            iKitem.RootName = RootName
            iKitem.RootDisplayName = RootDisplayName
            ' A filter over a truncated master table can also be missing rows, so the flag carries
            ' over.
            iKitem.IsMaxRows = IsMaxRows
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim colRows As IEnumerable(Of DataRow)
                ' Master table may include more data than that requested by the specific column par search... do Linq if required
                Try
                    colRows = From row In MasterData.AsEnumerable
                              Where (iKitem.DispatchLocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.DISPATCHLOCATIONID) = iKitem.DispatchLocationID) _
                                    AndAlso (iKitem.LocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.LOCATIONID) = iKitem.LocationID)
                              Select row
                    colRows = colRows.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for StockLocation", ex)
                End Try
                ' CopyToDataTable throws when the sequence is empty, so a filter that matches
                ' nothing falls back to Clone. Clone keeps the columns but holds no rows.
                If colRows IsNot Nothing AndAlso colRows.Count > 0 Then
                    iKitem.MasterData = colRows.CopyToDataTable
                Else
                    iKitem.MasterData = MasterData.Clone
                End If
            Else
                iKitem.MasterData = MasterData.Copy
            End If
            Return iKitem
        End Function


    End Class

    ''' <summary>
    ''' Column names read through row.Field; they must match the column names in the procedure's
    ''' result set.
    ''' </summary>
    Public Module Fields

        Public DISPATCHLOCATIONID As String = "DISPATCHLOCATIONID"
        Public LOCATIONID As String = "LOCATIONID"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"

    End Module

End Namespace
