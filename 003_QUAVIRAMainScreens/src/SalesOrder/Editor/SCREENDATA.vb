' Keeps module-wide cache handles for the sales order editor's data and its combo box lists, and
' checks them against the data layer caches and their expiry times before reuse. IsValid requires
' the main handle and checks each set list handle in a fixed order, clearing the first stale one
' it finds and stopping there. SpawnParameters carries optional values handed to the editor when
' it is opened, and flags that a spawn value exists as soon as any of them is set.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Reports
Imports CS = CloudStreet.WinForms

Namespace SalesOrder.Editor
''' <summary>
''' Module members are shared, so these handles last for the life of the application and every
''' caller sees the same values.
''' </summary>
Module SCREENDATA

    Public Property CacheItem() As CacheItem

    ''' <summary>
    ''' Each combo box handle is optional: Nothing means no list is cached and IsValid skips it, but
    ''' a handle that is set must still exist in its data layer cache and not be expired.
    ''' </summary>
    Public Property SaleByUIDComboBox_CACHEITEM() As CacheItem

    Public Property StockTypeIDComboBox_CACHEITEM() As CacheItem

    Public Property DeliveryLocationIDComboBox_CACHEITEM() As CacheItem

    Public Property DispatchLocationIDComboBox_CACHEITEM() As CacheItem

    Public Property OrderContactIDComboBox_CACHEITEM() As CacheItem

    Public Property SaleLocationIDComboBox_CACHEITEM() As CacheItem


    ''' <summary>
    ''' Returns True only if the main handle and every set list handle are current. The first
    ''' failing handle is set to Nothing and the function returns at once, so handles later in the
    ''' order keep their values even if they are also stale, and a later call checks them.
    ''' </summary>
    Public Function IsValid() As Boolean
        If (CacheItem Is Nothing) Then
            Return False
        Else
            ' VB's Or does not short-circuit, so ExpiryDateTime is read even when CacheExists has
            ' already failed. An expiry equal to Date.Now counts as expired: an item expiring at
            ' 10:00:00 is invalid when checked at 10:00:00.
            If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If
            If (Not SaleByUIDComboBox_CACHEITEM Is Nothing) Then
                If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(SaleByUIDComboBox_CACHEITEM.CacheItemID) Or SaleByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    SaleByUIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (Not StockTypeIDComboBox_CACHEITEM Is Nothing) Then
                If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeIDComboBox_CACHEITEM.CacheItemID) Or StockTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    StockTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            ' The delivery and dispatch lists are both checked against the Location_ByStockType
            ' cache, while the sale location list uses Location_SimpleList.
            If (Not DeliveryLocationIDComboBox_CACHEITEM Is Nothing) Then
                If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_ByStockType.CacheExists(DeliveryLocationIDComboBox_CACHEITEM.CacheItemID) Or DeliveryLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    DeliveryLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (Not DispatchLocationIDComboBox_CACHEITEM Is Nothing) Then
                If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_ByStockType.CacheExists(DispatchLocationIDComboBox_CACHEITEM.CacheItemID) Or DispatchLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    DispatchLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (Not OrderContactIDComboBox_CACHEITEM Is Nothing) Then
                If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheExists(OrderContactIDComboBox_CACHEITEM.CacheItemID) Or OrderContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    OrderContactIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If (Not SaleLocationIDComboBox_CACHEITEM Is Nothing) Then
                If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(SaleLocationIDComboBox_CACHEITEM.CacheItemID) Or SaleLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    SaleLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End If
    End Function

End Module

''' <summary>
''' Holds values a caller may supply when opening the editor, and HasSpawnCallValue tells the screen
''' whether any were given.
''' </summary>
Public Class SpawnParameters
    Implements CS.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CS.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' No member of this class sets this flag, so it stays False unless it is assigned directly.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CS.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' Assigning Nothing stores Nothing but leaves HasSpawnCallValue unchanged. Once any of
            ' the five ID setters receives a value, the flag stays True: setting ClientID to 5 and
            ' then back to Nothing still reports a spawn value.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _DispatchLocationID As Integer? = Nothing
    Public Property DispatchLocationID As Integer?
        Get
            Return _DispatchLocationID
        End Get
        Set(value As Integer?)
            _DispatchLocationID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _SaleLocationID As Integer? = Nothing
    Public Property SaleLocationID As Integer?
        Get
            Return _SaleLocationID
        End Get
        Set(value As Integer?)
            _SaleLocationID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _WooCommerceID As Integer? = Nothing
    Public Property WooCommerceID As Integer?
        Get
            Return _WooCommerceID
        End Get
        Set(value As Integer?)
            _WooCommerceID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _WooCommerceNo As Integer? = Nothing
    Public Property WooCommerceNo As Integer?
        Get
            Return _WooCommerceNo
        End Get
        Set(value As Integer?)
            _WooCommerceNo = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class

End Namespace
