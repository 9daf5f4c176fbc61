' Each of the two modules holds one shared cache entry for a client price grid and checks whether
' that entry is still usable. IsValid rejects an entry that is missing, that the ClientPrice_List
' cache no longer reports, or whose expiry time has been reached. In the last two cases it also
' clears the stored entry, so later calls return False at once.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL

Namespace ClientPrice.Details

    Module ClientPriceGrid_DATA

#Region " Properties "

        Private _CacheItem As DAL.Framework.CacheItem
        Public Property CacheItem() As DAL.Framework.CacheItem
            Set(ByVal value As DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
            Get
                Return _CacheItem
            End Get
        End Property

#End Region

#Region " Functions "

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            ' Or does not short-circuit, so CacheExists runs even when the entry has already
            ' expired. An expiry equal to Date.Now counts as expired.
            If Not Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

#End Region

    End Module

    Module ClientPrice_InternalGrid_DATA

#Region " Properties "

        Private _CacheItem As DAL.Framework.CacheItem
        Public Property CacheItem() As DAL.Framework.CacheItem
            Set(ByVal value As DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
            Get
                Return _CacheItem
            End Get
        End Property

#End Region

#Region " Functions "

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

#End Region

    End Module

End Namespace
