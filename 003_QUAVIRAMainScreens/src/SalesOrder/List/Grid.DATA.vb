Imports CloudStreet
Imports QUAVIRA.Common.Helpers

Namespace SalesOrder.List
  Module Grid_DATA

#Region "PROPERTIES"

    ''' <summary>
    ''' Cache Item used to store grid query date
    ''' </summary>
    ''' <remarks></remarks>
    Property CacheItem As Common.DAL.Framework.CacheItem

#End Region 'PROPERTIES

#Region "METHODS"

    ''' <summary>
    ''' Returns False when there is no cache item, when the backing grid cache is gone, or when the
    ''' item has expired.
    ''' </summary>
    Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      ' An expiry at or before now counts as expired. Clearing the item makes later calls return
      ' False at the Nothing check without asking the data layer again.
      If Not RENNONOR.DataLayer.SalesOrder_List.CacheExists(CacheItem.CacheItemID) _
                    Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True

    End Function

#End Region 'METHODS

  End Module
End Namespace
