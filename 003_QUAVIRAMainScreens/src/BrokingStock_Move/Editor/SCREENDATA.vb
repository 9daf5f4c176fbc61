Namespace BrokingStock_Move.Editor
''' <summary>
''' Module members are shared across the application, so every open instance of this editor sees the
''' same cache items.
''' </summary>
Module SCREENDATA

#Region "  FULL-SCREEN CacheItem - Used by all paging and filtering  "

    Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' IsValid
    ''' </summary>
    ''' <returns></returns>
    Function IsValid() As Boolean

        'What is being done to the backend data while User is here
        '----------------------------------------------------------
        If CacheItem Is Nothing Then Return False

        ' Or evaluates both sides, so CacheExists is still called for an expired item. An expiry
        ' equal to now counts as expired. Clearing the item makes later calls fail at the Nothing
        ' check.
        If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then

            'Release the local item
            CacheItem = Nothing
            Return False

        End If

        'Additional CacheItem checks for Fast-Search ComboBoxes

        If _LocationIDComboBox_CACHEITEM IsNot Nothing Then

            ' A combo cache that is Nothing passes. The first stale one returns False, so the next
            ' is not checked on that call.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(_LocationIDComboBox_CACHEITEM.CacheItemID) _
            Or _LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                _LocationIDComboBox_CACHEITEM = Nothing
                Return False

            End If

        End If
        If _ToStockLocationIDComboBox_CACHEITEM IsNot Nothing Then

            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(_ToStockLocationIDComboBox_CACHEITEM.CacheItemID) _
            Or _ToStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

                _ToStockLocationIDComboBox_CACHEITEM = Nothing
                Return False

            End If

        End If


        Return True

    End Function

#End Region

#Region "  ComboBoxes  "

    ''' <summary>
    ''' Additional CacheItem checks for Fast-Search ComboBoxes
    ''' </summary>
    Property LocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Additional CacheItem checks for Fast-Search ComboBoxes
    ''' </summary>
    Property ToStockLocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

#End Region

End Module
End Namespace
