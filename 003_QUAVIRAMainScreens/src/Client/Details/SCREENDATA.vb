' Tracks the cache entries behind a client details screen: one for the client record list and
' seven for the lookup lists that fill its combo boxes. The properties are module-level, so every
' caller shares one set of handles. IsValid checks the client entry first, then each lookup entry
' in turn, against its data-layer cache and its expiry time. A stale entry is set to Nothing
' before False is returned, so a later check sees it as absent rather than stale.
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
    Module SCREENDATA
        ''' <summary>
        ''' Holds the list of objects from the source table
        ''' </summary>
        ''' <remarks>The Cache Item ID can be used to extract out the list of items if desired</remarks>
        Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Each lookup entry is optional: Nothing means no list is held, and IsValid then skips it
        ''' instead of failing.
        ''' </summary>
        Property ClientPriceGroupIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Property ClientTypeIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Property AccountManagerUIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Property CreditFromTypeIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Property DefaultDeliveryMethodIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Property DeliveryDayOfWeekIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        Property DirectDebitScheduleTypeIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when the client entry is present and live and every lookup entry that
        ''' is set is also live. Checking stops at the first failure, so entries after it are
        ''' neither checked nor cleared on that call.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            ' Or evaluates both sides, so CacheExists runs even when the expiry test alone would
            ' fail. An expiry at or before Date.Now counts as stale: with ExpiryDateTime equal to
            ' Now, Compare returns 0 and the entry is dropped.
            If Not RENNONOR.DataLayer.Client.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            End If
            If ClientPriceGroupIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.ClientPriceGroup.CacheExists(ClientPriceGroupIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(ClientPriceGroupIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ' Clearing a lookup entry has a different effect from clearing the client
                    ' entry. On the next call this lookup is Nothing, so it is skipped and the
                    ' call can return True. A cleared client entry keeps returning False until it
                    ' is set again.
                    ClientPriceGroupIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If ClientTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(ClientTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ClientTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If AccountManagerUIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(AccountManagerUIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    AccountManagerUIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If CreditFromTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.CreditFromType.CacheExists(CreditFromTypeIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(CreditFromTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    CreditFromTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If DefaultDeliveryMethodIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.DeliveryMethod_List.CacheExists(DefaultDeliveryMethodIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(DefaultDeliveryMethodIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    DefaultDeliveryMethodIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If DeliveryDayOfWeekIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.DayOfWeek.CacheExists(DeliveryDayOfWeekIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(DeliveryDayOfWeekIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    DeliveryDayOfWeekIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If DirectDebitScheduleTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.DirectDebitScheduleType.CacheExists(DirectDebitScheduleTypeIDComboBox_CACHEITEM.CacheItemID) Or Date.Compare(DirectDebitScheduleTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    DirectDebitScheduleTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function
    End Module

End Namespace
