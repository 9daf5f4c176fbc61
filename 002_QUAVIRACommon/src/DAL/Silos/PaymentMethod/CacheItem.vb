' Holds the three payment-method flags and the cached rows used by API.Get. SQLParameters turns
' the flags into bit parameters for the stored procedure. ApplyLinq builds a new item carrying a
' request's flags, this entry's metadata and only the rows that fit those flags, leaving this
' item's MasterData unchanged.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.PaymentMethod
''' <summary>
''' PaymentMethod cached data request/response object.
''' </summary>
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Each flag is sent to the procedure as a bit; when True, it also limits ApplyLinq to rows
    ''' whose matching column is true.
    ''' </summary>
    Public Property IsInsertable As Boolean
    Public Property IsNonVoucher As Boolean
    Public Property IsProcess As Boolean

    ''' <returns>List of SQL parameters for a data request by the cached object.</returns>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            ' A new list with new parameter objects is built on every read.
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsInsertable", SqlDbType.Bit, ParameterDirection.Input, IsInsertable))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNonVoucher", SqlDbType.Bit, ParameterDirection.Input, IsNonVoucher))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsProcess", SqlDbType.Bit, ParameterDirection.Input, IsProcess))
            Return parameters
        End Get
    End Property

    ''' <returns>List of source data columns on which LINQ will filter data.</returns>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Always holds the same three parameters as SQLParameters, so ApplyLinq takes its
            ' filtering branch.
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property


    Public Sub New()
    End Sub

    Public Sub New(IsInsertable As Boolean,
                   IsNonVoucher As Boolean,
                   IsProcess As Boolean)
        Me.IsInsertable = IsInsertable
        Me.IsNonVoucher = IsNonVoucher
        Me.IsProcess = IsProcess
    End Sub

    Public Function ApplyLinq(IsInsertable As Boolean,
                              IsNonVoucher As Boolean,
                              IsProcess As Boolean) As CacheItem

        ' Built with this item's flags, which the next lines replace with the requested ones, so
        ' the result carries the request's flags.
        Dim requestCacheItem As New CacheItem(Me.IsInsertable,
                                              Me.IsNonVoucher,
                                              Me.IsProcess)

        requestCacheItem.IsInsertable = IsInsertable
        requestCacheItem.IsNonVoucher = IsNonVoucher
        requestCacheItem.IsProcess = IsProcess

        ' Metadata is copied so the caller sees the cache entry's ID, expiry and truncation flag;
        ' QueryTimeout and MaxRows are not copied.
        requestCacheItem.CacheItemID = CacheItemID
        requestCacheItem.CacheExpiryMins = CacheExpiryMins
        requestCacheItem.ExpiryDateTime = ExpiryDateTime
        requestCacheItem.ProcName = ProcName
        requestCacheItem.RootName = RootName
        requestCacheItem.RootDisplayName = RootDisplayName
        requestCacheItem.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim query As IEnumerable(Of DataRow)
            Try
                ' Each False request flag passes every row; each True flag keeps only rows whose
                ' column is true. For example, a request for (True, False, True) keeps rows where
                ' both ISINSERTABLE and ISPROCESS are true. ToList runs the query inside this
                ' Try.
                query = From row In MasterData
                        Where If(Not requestCacheItem.IsInsertable OrElse (requestCacheItem.IsInsertable AndAlso row.Field(Of Boolean)(Fields.ISINSERTABLE)), True, False) AndAlso
                              If(Not requestCacheItem.IsNonVoucher OrElse (requestCacheItem.IsNonVoucher AndAlso row.Field(Of Boolean)(Fields.ISNONVOUCHER)), True, False) AndAlso
                              If(Not requestCacheItem.IsProcess OrElse (requestCacheItem.IsProcess AndAlso row.Field(Of Boolean)(Fields.ISPROCESS)), True, False)
                        Select row
                query = query.ToList()
            Catch ex As Exception
                ' The original LINQ error is kept as the inner exception.
                Throw New Exception("Linq filtering exception for PaymentMethod", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row fits, Clone gives a
            ' table with the same columns and no rows.
            If query IsNot Nothing AndAlso query.Count > 0 Then
                requestCacheItem.MasterData = query.CopyToDataTable
            Else
                requestCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both the columns and the rows.
            requestCacheItem.MasterData = MasterData.Copy
        End If

        Return requestCacheItem
    End Function

End Class
End Namespace
