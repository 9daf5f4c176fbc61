' Holds the one cached stock row shared across the editor. IsValid returns False and clears it
' when it is missing, no longer held by the data layer's cache, or at or past its expiry time.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace Stock_Correction.Editor

    Module SCREENDATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheExists(CacheItem.CacheItemID) _
                OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

End Namespace
