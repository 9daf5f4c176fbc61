' Holds the two bit criteria for the simple user list, turns them into stored-procedure
' parameters, and filters a cached master table for a request. The fetch in API builds an item
' with the requested flags, fills MasterData, and then calls ApplyLinq with the caller's flags to
' get a new filtered item, leaving the cached one untouched. A False flag means no filter, so a
' cached item with fewer True flags can serve requests with more.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace DAL.Silos.DBUser_SimpleList
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property IsAccountManager As Boolean
    Public Property IsActive As Boolean

    ''' <summary>
    ''' Built anew on each read, so each SqlCommand gets its own SqlParameter objects, since ADO.NET
    ''' lets a parameter belong to only one collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsAccountManager", SqlDbType.Bit, ParameterDirection.Input, IsAccountManager))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Always holds the two SQL parameters, so ApplyLinq always takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
        'Placeholder
    End Sub

    Public Sub New(IsAccountManager As Boolean, IsActive As Boolean)
        Me.IsAccountManager = IsAccountManager
        Me.IsActive = IsActive
    End Sub

    Public Function ApplyLinq(IsAccountManager As Boolean, IsActive As Boolean) As CacheItem
        ' The initializer overwrites the cached flags with the requested ones, so the result
        ' reports the caller's criteria but keeps the cache ID and expiry.
        Dim cacheItemFiltered As New CacheItem(Me.IsAccountManager, Me.IsActive) With {
            .IsAccountManager = IsAccountManager,
            .IsActive = IsActive,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }
        Dim viewData As IEnumerable(Of DataRow)
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Try
                ' A row passes when each requested flag is False or its column is True; for
                ' example, IsActive=True with IsAccountManager=False keeps every active user.
                viewData = From row In MasterData
                           Where (Not cacheItemFiltered.IsAccountManager OrElse (cacheItemFiltered.IsAccountManager AndAlso row.Field(Of Boolean)(Fields.ISACCOUNTMANAGER))) AndAlso
                                 (Not cacheItemFiltered.IsActive OrElse (cacheItemFiltered.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                           Select row
                viewData = viewData.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for DBUser_SimpleList", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so no matches yields an empty Clone of
            ' the schema.
            If viewData IsNot Nothing AndAlso viewData.Count > 0 Then
                cacheItemFiltered.MasterData = viewData.CopyToDataTable
            Else
                cacheItemFiltered.MasterData = MasterData.Clone
            End If
        Else
            cacheItemFiltered.MasterData = MasterData.Copy
        End If
        Return cacheItemFiltered
    End Function

End Class
End Namespace
