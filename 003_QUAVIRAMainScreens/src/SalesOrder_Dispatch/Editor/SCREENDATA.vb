Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder_Dispatch.Editor
''' <summary>
''' As a Module, this one CacheItem is shared by every use of this screen.
''' </summary>
Module SCREENDATA

    Public Property CacheItem As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        ' -- If not set, return false
        If CacheItem Is Nothing Then Return False

        ' -- Check to see if it is still there
        ' -- or expired
        If Not RENNONOR.DataLayer.SalesOrder_Editor.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' A missing or expired item is cleared, so later checks see Nothing straight away.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

End Module
End Namespace
