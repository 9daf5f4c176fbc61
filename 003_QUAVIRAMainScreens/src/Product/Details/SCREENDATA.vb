' Holds the cache entries behind the product details screen: the product record itself, plus one
' entry for each lookup combo box. IsValid checks the main entry first, then each lookup entry
' that has been set, in declaration order. The first missing or expired entry is cleared and ends
' the check with False, so the entries after it are not examined until the next call. True
' therefore means that every set entry is still present in its data layer cache and has not
' expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Product.Details
Module SCREENDATA
  Public Property CacheItem As CacheItem
  Public Property ColourIDComboBox_CACHEITEM As CacheItem
  Public Property ProducerIDComboBox_CACHEITEM As CacheItem
  Public Property ProductTypeIDComboBox_CACHEITEM As CacheItem
  Public Property RegionIDComboBox_CACHEITEM As CacheItem
  Public Property VATTypeIDComboBox_CACHEITEM As CacheItem
  Public Property ProductCategoryIDComboBox_CACHEITEM As CacheItem
  Public Property ProductSubCategoryIDComboBox_CACHEITEM As CacheItem

  Public Function IsValid() As Boolean
    ' Without the main product entry nothing is reusable, even if lookup entries are still set.
    If CacheItem Is Nothing Then Return False


    ' Expiry is inclusive: an entry whose ExpiryDateTime equals the current time counts as
    ' expired.
    If Not RENNONOR.DataLayer.Product.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    ' Each combo box entry is optional; Nothing means its list is not cached, so it is skipped
    ' rather than failing.
    If ColourIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.Colour.CacheExists(ColourIDComboBox_CACHEITEM.CacheItemID) Or ColourIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ColourIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If ProducerIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.Producer_List.CacheExists(ProducerIDComboBox_CACHEITEM.CacheItemID) Or ProducerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProducerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If ProductTypeIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeIDComboBox_CACHEITEM.CacheItemID) Or ProductTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProductTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If RegionIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.Region_SimpleList.CacheExists(RegionIDComboBox_CACHEITEM.CacheItemID) Or RegionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        RegionIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If VATTypeIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.VATType.CacheExists(VATTypeIDComboBox_CACHEITEM.CacheItemID) Or VATTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        VATTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If ProductCategoryIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryIDComboBox_CACHEITEM.CacheItemID) Or ProductCategoryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProductCategoryIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If ProductSubCategoryIDComboBox_CACHEITEM IsNot Nothing Then
      If Not RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryIDComboBox_CACHEITEM.CacheItemID) Or ProductSubCategoryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProductSubCategoryIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    ' Reached only when the main entry and every set lookup entry have passed.
    Return True
  End Function

End Module
End Namespace
