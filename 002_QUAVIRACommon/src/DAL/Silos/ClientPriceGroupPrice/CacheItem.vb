' Holds the filters and loaded rows for a client price group price query. SQLParameters turns the
' six filters into stored procedure parameters. ApplyLinq builds a new item whose table keeps only
' the rows that match its three ID arguments. ApplyLinq only reads this item's own table, so a
' cached entry stays whole and can serve several narrower requests.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientPriceGroupPrice
Public Class CacheItem
    Inherits Framework.CacheItem

    Property ClientPriceGroupID As Integer?
    Property ProductID As Integer?
    Property ProductTypeID As Integer?
    Property DBSearchText As String
    Property MaxProductStrength As Decimal?
    Property MinProductStrength As Decimal?

    ''' <summary>
    ''' Builds a new list on every read, in a fixed order, and passes null filters to
    ''' CreateParameter unchanged.
    ''' </summary>
    ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
            parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            parameters.Add(ParameterHelper.CreateParameter("MaxProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MaxProductStrength))
            parameters.Add(ParameterHelper.CreateParameter("MinProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MinProductStrength))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same six parameters that SQLParameters builds.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientPriceGroupID As Integer?, ProductID As Integer?, ProductTypeID As Integer?, DBSearchText As String, MaxProductStrength As Decimal?, MinProductStrength As Decimal?)
        Me.ClientPriceGroupID = ClientPriceGroupID
        Me.ProductID = ProductID
        Me.ProductTypeID = ProductTypeID
        Me.DBSearchText = DBSearchText
        Me.MaxProductStrength = MaxProductStrength
        Me.MinProductStrength = MinProductStrength
    End Sub

    ''' <summary>
    ''' The new item starts from this item's filters and then takes the three ID arguments, while
    ''' the search text and strength range stay as loaded. The ID, expiry, names and max-rows flag
    ''' are copied so the result still describes its cache entry.
    ''' </summary>
    Public Function ApplyLinq(ClientPriceGroupID As Integer?, ProductID As Integer?, ProductTypeID As Integer?) As CacheItem
        Dim CacheItem As New CacheItem(Me.ClientPriceGroupID, Me.ProductID, Me.ProductTypeID, DBSearchText, MaxProductStrength, MinProductStrength)

        CacheItem.ClientPriceGroupID = ClientPriceGroupID
        CacheItem.ProductID = ProductID
        CacheItem.ProductTypeID = ProductTypeID
        CacheItem.CacheItemID = CacheItemID
        CacheItem.CacheExpiryMins = CacheExpiryMins
        CacheItem.ExpiryDateTime = ExpiryDateTime
        CacheItem.ProcName = ProcName
        CacheItem.RootName = RootName
        CacheItem.RootDisplayName = RootDisplayName
        CacheItem.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim dr As IEnumerable(Of DataRow)
            Try
                ' A Nothing argument skips the test for that column. For example, with
                ' ClientPriceGroupID 3 and the other two Nothing, only rows whose
                ' CLIENTPRICEGROUPID is 3 are kept.
                dr = From row In MasterData
                    Where
                    (CacheItem.ClientPriceGroupID Is Nothing OrElse CacheItem.ClientPriceGroupID = row.Field(Of Integer?)(Fields.CLIENTPRICEGROUPID)) AndAlso
                    (CacheItem.ProductID Is Nothing OrElse CacheItem.ProductID = row.Field(Of Integer?)(Fields.PRODUCTID)) AndAlso
                    (CacheItem.ProductTypeID Is Nothing OrElse CacheItem.ProductTypeID = row.Field(Of Integer?)(Fields.PRODUCTTYPEID))
                    Select row
                dr = dr.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ClientPriceGroupPrice", ex)
            End Try

            ' ToList ran the query inside the Try above, so errors in row evaluation, such
            ' as a missing column, are wrapped there. CopyToDataTable throws on an empty
            ' sequence, hence the Clone branch.
            If dr IsNot Nothing AndAlso dr.Count > 0 Then
                CacheItem.MasterData = dr.CopyToDataTable
            Else
                CacheItem.MasterData = MasterData.Clone 'Even if there are no rows return a datatable with columns.
            End If

        Else
            ' Copy gives the result its own table, rows included, separate from the cached table.
            CacheItem.MasterData = MasterData.Copy
        End If

        Return CacheItem
    End Function
End Class

End Namespace
