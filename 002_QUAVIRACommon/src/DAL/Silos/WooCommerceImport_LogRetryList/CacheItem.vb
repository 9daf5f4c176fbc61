' Holds one cached retry-list result with the ID it was loaded for; SQLParameters builds the
' procedure's parameter, and ApplyLinq makes a per-request copy of the cached table filtered by an
' ID.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.WooCommerceImport_LogRetryList

Public Class CacheItem
    Inherits Framework.CacheItem
    Public Sub New()
    End Sub
    Public Sub New(SalesOrderWooCommerceID As Integer?)
        Me.SalesOrderWooCommerceID = SalesOrderWooCommerceID
    End Sub
    Public Property SalesOrderWooCommerceID As Integer?
    ''' <summary>
    ''' Rebuilt on every read as one parameter; a Nothing ID is passed to CreateParameter as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderWooCommerceID", SqlDbType.Int, ParameterDirection.Input, SalesOrderWooCommerceID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Holds the same single parameter as SQLParameters, so the count check in ApplyLinq passes and
    ''' the filter branch runs.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Function ApplyLinq(SalesOrderWooCommerceID As Integer?) _
        As CacheItem

        ' The With initializer overrides the constructor argument, so the new item takes the
        ' requested ID. For example, a cached item loaded with Nothing, filtered for 42, yields an
        ' item with ID 42.
        Dim linqItem As New CacheItem(Me.SalesOrderWooCommerceID) With {
            .SalesOrderWooCommerceID = SalesOrderWooCommerceID,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        If LinqParameters IsNot Nothing AndAlso
            LinqParameters.Count > 0 Then
            'need to apply LINQ filter
            Dim rows As IEnumerable(Of DataRow)

            Try
                ' A Nothing ID keeps every row; otherwise only rows whose SALESORDERWOOCOMMERCEID
                ' equals it are kept, and NULL cells compare as Nothing, which the filter treats
                ' as no match.
                rows = From row In MasterData.AsEnumerable
                    Where (
                        linqItem.SalesOrderWooCommerceID Is Nothing OrElse
                        (linqItem.SalesOrderWooCommerceID IsNot Nothing AndAlso
                        row.Field(Of Integer?)(Fields.SALESORDERWOOCOMMERCEID) = linqItem.SalesOrderWooCommerceID)
                    )
                    Select row
                ' Forces evaluation inside the Try, so a missing column or a wrong field type is
                ' wrapped in the exception below.
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for WooCommerceImport_LogRetryList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead:
            ' same columns, no rows.
            If rows IsNot Nothing AndAlso
                rows.Count > 0 Then
                linqItem.MasterData = rows.CopyToDataTable
            Else
                linqItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy gives the caller its own table holding the cached rows.
            linqItem.MasterData = MasterData.Copy
        End If

        ApplyLinq = linqItem
    End Function

End Class

End Namespace
