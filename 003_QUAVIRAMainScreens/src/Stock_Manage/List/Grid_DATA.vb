Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework

Namespace Stock_Manage.List


    Module Grid_DATA

#Region "Properties"


        Public Property CacheItem() As CacheItem

#End Region


#Region "Methods"


#Region "Validation"

        ''' <summary>
        ''' Clears CacheItem when it is found invalid, so later calls return False at once until a
        ''' new item is set. An expiry equal to Now counts as expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            'Return false if it is nothing or if the cache data has 'expired' or been deleted
            If CacheItem Is Nothing OrElse
                QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheExists(CacheItem.CacheItemID) = False OrElse
                CacheItem.ExpiryDateTime <= Date.Now Then

                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function


#End Region

#End Region

    End Module


End Namespace
