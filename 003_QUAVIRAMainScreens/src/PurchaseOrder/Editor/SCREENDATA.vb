Option Strict On
Option Explicit On
Namespace PurchaseOrder.Editor

  ''' <summary>
  ''' Module members are shared, so one set of cache items serves every use of this screen in the
  ''' process.
  ''' </summary>
  Module SCREENDATA


    ''' <summary>
    ''' The cache item for the data returned by this screen
    ''' </summary>
    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem


    Public Property PurchaseByUIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property StockTypeIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property DeliveryLocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property SupplierQuoteIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' Returns true if the screen data is available in cache and is not expired,
    ''' False if the caching is expired or not available yet
    ''' </summary>
    Public Function IsValid() As Boolean

      ' Without the screen data nothing else is usable, so this is checked before any lookup list.
      If CacheItem Is Nothing Then Return False

      ' The entry can be gone from the data layer cache before its own expiry time, so both are
      ' tested. An item expiring exactly now already counts as expired.
      If (Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID)) _
        OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      ' A lookup cache item that is Nothing is not required and passes. Checks stop at the first
      ' stale item, so the items after it are left untouched until the next call.
      If PurchaseByUIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso ((Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(PurchaseByUIDComboBox_CACHEITEM.CacheItemID)) _
        OrElse PurchaseByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ' Once cleared, this item passes on later calls, so only the call that clears it returns
        ' False.
        PurchaseByUIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      If StockTypeIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso ((Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeIDComboBox_CACHEITEM.CacheItemID)) _
        OrElse StockTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        StockTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      If DeliveryLocationIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso ((Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_ByStockType.CacheExists(DeliveryLocationIDComboBox_CACHEITEM.CacheItemID)) _
        OrElse DeliveryLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        DeliveryLocationIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      If SupplierQuoteIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso ((Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheExists(SupplierQuoteIDComboBox_CACHEITEM.CacheItemID)) _
        OrElse SupplierQuoteIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SupplierQuoteIDComboBox_CACHEITEM = Nothing
        Return False
      End If


      Return True

    End Function


  End Module

  ''' <summary>
  ''' Filter values for opening the screen. Setting any of them raises HasSpawnCallValue, and no
  ''' setter ever lowers it again.
  ''' </summary>
  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters


    ''' <summary>
    ''' Value returned from 'Has Spawn Call Value' in ScreenBuilder options
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue


    ''' <summary>
    ''' Value returned from 'Has Visible Filter Column' in ScreenBuilder options
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Starts as False through the field, so HasSpawnCallValue stays unset by default.
    ''' </summary>
    Private _GenerateItems As Boolean? = False
    ''' <summary>
    ''' COLUMN: GENERATEITEMS
    ''' TABLE: PURCHASEORDER
    ''' DATACOLUMN: Bool_GenerateItems
    ''' Replaces any existing data in the Screen ComboBox Filter called 'GenerateItems'
    ''' Ensures that ONLY the nominated value is selected in that ComboBox and ONLY if the ComboBox is configured as a Filter for this field
    ''' </summary>
    Public Property GenerateItems As Boolean?
      Get
        Return _GenerateItems
      End Get
      Set(value As Boolean?)
        _GenerateItems = value
        ' A Boolean? that is Nothing acts as False here, so only True raises HasSpawnCallValue,
        ' unlike the Integer? properties below.
        If value Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property


    Private _PurchaseByUID As Integer? = Nothing
    ''' <summary>
    ''' COLUMN: PURCHASEBYUID
    ''' TABLE: PURCHASEORDER
    ''' DATACOLUMN: Integer_PurchaseByUID
    ''' Replaces any existing data in the Screen ComboBox Filter called 'PurchaseByUID'
    ''' Ensures that ONLY the nominated value is selected in that ComboBox and ONLY if the ComboBox is configured as a Filter for this field
    ''' </summary>
    Public Property PurchaseByUID As Integer?
      Get
        Return _PurchaseByUID
      End Get
      Set(value As Integer?)
        _PurchaseByUID = value
        ' Any value, including 0, raises HasSpawnCallValue.
        If value IsNot Nothing Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property


    Private _SupplierID As Integer? = Nothing
    ''' <summary>
    ''' COLUMN: SUPPLIERID
    ''' TABLE: PURCHASEORDER
    ''' DATACOLUMN: Integer_SupplierID
    ''' Replaces any existing data in the Screen ComboBox Filter called 'SupplierID'
    ''' Ensures that ONLY the nominated value is selected in that ComboBox and ONLY if the ComboBox is configured as a Filter for this field
    ''' </summary>
    Public Property SupplierID As Integer?
      Get
        Return _SupplierID
      End Get
      Set(value As Integer?)
        _SupplierID = value
        If value IsNot Nothing Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property


    Private _SupplierQuoteID As Integer? = Nothing
    ''' <summary>
    ''' COLUMN: SUPPLIERQUOTEID
    ''' TABLE: PURCHASEORDER
    ''' DATACOLUMN: Integer_SupplierQuoteID
    ''' Replaces any existing data in the Screen ComboBox Filter called 'SupplierQuoteID'
    ''' Ensures that ONLY the nominated value is selected in that ComboBox and ONLY if the ComboBox is configured as a Filter for this field
    ''' </summary>
    Public Property SupplierQuoteID As Integer?
      Get
        Return _SupplierQuoteID
      End Get
      Set(value As Integer?)
        _SupplierQuoteID = value
        If value IsNot Nothing Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property


  End Class

End Namespace
