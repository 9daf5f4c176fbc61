Imports System
Imports System.Collections.Generic
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Business
Imports QUAVIRA.Common.dbUtils
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Framework.CacheItem

Namespace Client.Details
    Module ContactGrid_DATA
        ''' <summary>
        ''' Holds the list of objects from the source table
        ''' </summary>
        ''' <remarks>The Cache Item ID can be used to extract out the list of items if desired</remarks>
        Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The contact cache is usable only if it is set, still exists in Contact and expires after
        ''' now. A stale item is cleared, so later calls return False until it is replaced.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            If Not RENNONOR.DataLayer.Contact.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

End Namespace
