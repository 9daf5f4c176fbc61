Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Permissions
''' <summary>
''' Permissions cached data request/response object.
''' </summary>
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing requests every role; a value restricts results to that role.
    ''' </summary>
    Public Property UserRoleID As Integer?

    ''' <returns>List of SQL parameters for a data request by the cached object.</returns>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            ' Named input for usp_Permissions_GetPermissions.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            Return parameters
        End Get
    End Property

    ''' <returns>List of source data columns on which LINQ will filter data.</returns>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            ' Always the same single entry as SQLParameters, so the count is never zero.
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property


    Public Sub New()
    End Sub

    Public Sub New(UserRoleID As Integer?)
        Me.UserRoleID = UserRoleID
    End Sub

    Public Function ApplyLinq(UserRoleID As Integer?) As CacheItem
        ' The constructor receives this entry's role, which 453 immediately replaces with the
        ' requested one.
        Dim requestCacheItem As New CacheItem(Me.UserRoleID)

        requestCacheItem.UserRoleID = UserRoleID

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
                ' A Nothing role keeps every row. Otherwise, a row with a null USERROLEID gives a
                ' Nothing comparison, which If treats as False, so that row is dropped. ToList
                ' runs the query inside this Try.
                query = From row In MasterData
                        Where If(requestCacheItem.UserRoleID Is Nothing OrElse (requestCacheItem.UserRoleID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.USERROLEID) = requestCacheItem.UserRoleID), True, False)
                        Select row
                query = query.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Permissions", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result becomes a Clone: the
            ' same columns with no rows.
            If query IsNot Nothing AndAlso query.Count > 0 Then
                requestCacheItem.MasterData = query.CopyToDataTable
            Else
                requestCacheItem.MasterData = MasterData.Clone
            End If
        Else
            requestCacheItem.MasterData = MasterData.Copy
        End If

        Return requestCacheItem
    End Function

End Class
End Namespace
