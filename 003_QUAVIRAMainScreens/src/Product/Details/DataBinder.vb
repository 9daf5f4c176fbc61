Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL

Namespace Product.Details

    ''' <summary>
    ''' Binds the product maintenance screen to the data layer. It loads the product row and lookup
    ''' lists into the fields held by the Configuration, refreshes the four grids, validates and
    ''' saves each section, and deletes the product. State passes between methods through
    ''' _cfg.Fields, SCREENDATA and the per-grid _DATA holders rather than through return values, so
    ''' the order of calls matters.
    ''' </summary>
    Public Class DataBinder

#Region " Properties "

        ''' <summary>
        ''' Is this screen configuration is dirty ?
        ''' </summary>
        Public Property IsDirty As Boolean

#End Region '/ Properties

#Region " Declarations "
        ''' <summary>
        ''' Configuration object
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region '/ Declarations

#Region " Constructor "

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="configuration"></param>
        Public Sub New(configuration As Configuration)
            Me.IsDirty = False
            ' The configuration is held for the life of the binder, and every method reaches the
            ' screen's controls through it.
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#End Region '/ Constructor

#Region " Methods "

#Region " Data Retrieval "

        ''' <summary>
        ''' Load all the screen Data
        ''' </summary>
        Private Sub LoadScreenData()
            ' Fills SCREENDATA.CacheItem with the product row for the current ProductID, or with
            ' Nothing for a new product. Every later read of the row in RefreshControls is guarded
            ' by ProductID.HasValue because of that Nothing.
            With _cfg.Fields

                '### CacheItem: For the ProductID
                If .ProductID.HasValue = True Then
                    ' A failed fetch and a fetch that does not return exactly one row both throw,
                    ' so nothing past here sees an empty or duplicated product row.
                    Dim productCacheItem As CacheItem = RENNONOR.DataLayer.Product.Get(.ProductID)
                    If Not productCacheItem.Success Then Throw New ScreenDataException(productCacheItem)
                    ' Zero rows, for example a product deleted elsewhere, and more than one row
                    ' both end up here.
                    If Not productCacheItem.IsSingleRow Then Throw New ScreenDataException(productCacheItem, True)
                    SCREENDATA.CacheItem = productCacheItem
                Else
                    ' Clearing the cached row keeps a previous product's values out of a new one.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Refresh each control with the currently loaded data
        ''' </summary>
        Public Sub RefreshControls()
            ' Reloads the product row and every lookup, then fills the controls. Events stay
            ' suppressed while controls are filled, and IsDirty is reset to False at the end, so
            ' loading values never counts as an edit. Only the first call (IsInitialised False)
            ' clears the controls and reads ProductID from the spawn parameters. On later calls a
            ' new product keeps its unsaved entries, because a value is only overwritten when
            ' ProductID has a value.
            With _cfg.Fields

                '### Suppress all events
                WFSV.IsSuppressEvents = True
                Try

                '### If not initialised, then set all controls to " " state.
                If _cfg.IsInitialised = False Then
                    ' Every field is cleared before ProductID is read, so a reused screen starts
                    ' blank. ProductID is cleared here and set again at the end of the block.
                    .BondedProductPriceID = Nothing
                    .HasMultipleSupplierPrice = False
                    .ProductFullName = Nothing
                    .ProductID = Nothing
                    .RetailProductPriceID = Nothing
                    .SupplierPriceID = Nothing
                    .TotalStockQty = Nothing
                    .TradeProductPriceID = Nothing
                    .NewProductID = Nothing
                    .BondedPriceTextBox.Value = Nothing 'Bonded Price
                    .ClientPriceCountTextBox.Value = Nothing 'Client Price Count
                    .ColourIDComboBox.SelectedValue = Nothing 'Colour
                    .DutyItemPriceTextBox.Value = Nothing 'Duty Item Price
                    .ExciseCodeTextBox.Value = Nothing 'Excise Code
                    .IsActiveCheckBox.IsChecked = False 'Active
                    .ItemCostPriceTextBox.Value = Nothing 'Item Cost Price
                    .ItemDeliveryCostTextBox.Value = Nothing 'Item Delivery Cost
                    .ProducerIDComboBox.SelectedValue = Nothing 'Producer
                    .ProductCodeTextBox.Value = Nothing 'Product Code
                    .ProductNameTextBox.Value = Nothing 'Product Name
                    .ProductNoTextTextBox.Value = Nothing 'Product No. Text
                    .ProductStrengthTextBox.Value = Nothing 'Strength (%)
                    .ProductTypeIDComboBox.SelectedValue = Nothing 'Product Type
                    .ProductVolumeTextBox.Value = Nothing 'Volume (litres)
                    .ProductWeightTextBox.Value = Nothing 'Weight (kg)
                    .RegionIDComboBox.SelectedValue = Nothing 'Region
                    .RetailPriceTextBox.Value = Nothing 'Retail Price
                    .RRPTextBox.Value = Nothing 'RRP
                    .SupplierItemPriceTextTextBox.Value = Nothing 'Supplier Item Price Text
                    .TradePriceTextBox.Value = Nothing 'Trade Price
                    .VATTypeIDComboBox.SelectedValue = Nothing 'VAT Type
                    .VintageTextBox.Value = Nothing 'Vintage
                    .IsProductCategoryReq = False
                    .IsStrengthReq = False
                    .IsVolumeReq = False
                    .ProductCategoryIDComboBox.SelectedValue = Nothing 'Product Category
                    .ProductSubCategoryIDComboBox.SelectedValue = Nothing 'Product Sub-Category
                    .IsAgencyCheckBox.IsChecked = False
                    .IsBiodynamicCheckBox.IsChecked = False
                    .IsFineWineCheckBox.IsChecked = False
                    .IsOrganicCheckBox.IsChecked = False
                    .IsPendingCheckBox.IsChecked = False
                    .IsSparklingCheckBox.IsChecked = False
                    .IsVeganCheckBox.IsChecked = False
                    .IsVegetarianCheckBox.IsChecked = False
                    .IsVindiesCheckBox.IsChecked = False
                    .IsWebAlwaysCheckBox.IsChecked = False
                    .IsWebBondedCheckBox.IsChecked = False
                    .IsWebDutyPaidCheckBox.IsChecked = False
                    .IsWebIfStockCheckBox.IsChecked = False
                    .LongTastingNoteTextBox.Value = Nothing 'Long Tasting Note
                    .ProducerShortNotesTextBox.Value = Nothing 'Producer Short Notes
                    .ShortTastingNoteTextBox.Value = Nothing 'Short Tasting Note
                    .Age120DaysTextBox.Value = Nothing 'Age to 120 Days
                    .Age30DaysTextBox.Value = Nothing 'Age to 30 Days
                    .Age365DaysTextBox.Value = Nothing 'Age to 365 Days
                    .Age60DaysTextBox.Value = Nothing 'Age to 60 Days
                    .Age90DaysTextBox.Value = Nothing 'Age to 90 Days
                    .AgeOlderDaysTextBox.Value = Nothing 'Age Older than Days
                    .AllowSplitCaseTransferCheckBox.IsChecked = False
                    .BarCodeCaseNoTextBox.Value = Nothing 'Bar Code (Case)
                    .BarCodeNoTextBox.Value = Nothing 'Bar Code (No.)
                    .CanBeBottledCheckBox.IsChecked = False
                    .DeliveryLeadTimeDaysTextBox.Value = Nothing 'Delivery Time (days)
                    .LastUpdatedTextTextBox.Value = Nothing 'Last Updated Text
                    .ProductURLTextBox.Value = Nothing 'Product URL
                    ' Keep this as the last assignment in the block. ProductID from the spawn
                    ' parameters decides from here on whether values come from the product row or
                    ' the new-product defaults stay, and LoadScreenData uses it.
                    .ProductID = _cfg.SpawnParameters.ProductID
                End If

                '### Load the screen Data
                LoadScreenData()

                '### Exit here early if we are only loading the modified data
                If _cfg.IsAbortAndClose = True Then
                    ' This exit skips the end of the method, so events are turned back on here;
                    ' IsDirty is left unchanged and no lookups or controls are refreshed.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                '### CACHEITEM
                If .ProductID.HasValue = True Then .BondedProductPriceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.BONDEDPRODUCTPRICEID, True)
                ' These hidden values come only from the product row. For a new product they keep
                ' what they held before, which is the cleared state on the first call.
                If .ProductID.HasValue = True Then .HasMultipleSupplierPrice = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.HASMULTIPLESUPPLIERPRICE, True)
                If .ProductID.HasValue = True Then .ProductFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTFULLNAME, True)
                If .ProductID.HasValue = True Then .RetailProductPriceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.RETAILPRODUCTPRICEID, True)
                If .ProductID.HasValue = True Then .SupplierPriceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.SUPPLIERPRICEID, True)
                If .ProductID.HasValue = True Then .TotalStockQty = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.TOTALSTOCKQTY, True)
                If .ProductID.HasValue = True Then .TradeProductPriceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.TRADEPRODUCTPRICEID, True)

                '### Bonded Price
                If .ProductID.HasValue = True Then .BondedPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.BONDEDPRICE, True)

                '### Client Price Count
                If .ProductID.HasValue = True Then .ClientPriceCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.CLIENTPRICECOUNT, True)

                '### Colour
                SCREENDATA.ColourIDComboBox_CACHEITEM = RENNONOR.DataLayer.Colour.Get()
                ' Lookup lists load for new and existing products alike, because a new product
                ' needs them to pick a value.
                If Not SCREENDATA.ColourIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ColourIDComboBox_CACHEITEM)
                ' Initialize must run before SelectedValue is set below, so the saved ID can match
                ' an item in the list.
                .ColourIDComboBox.Initialize(SCREENDATA.ColourIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURID, QUAVIRA.Common.DAL.Silos.Colour.Fields.COLOURNAME)
                If .ProductID.HasValue = True Then .ColourIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.COLOURID, True)

                '### Duty Item Price
                If .ProductID.HasValue = True Then .DutyItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.DUTYITEMPRICE, True)

                '### Excise Code
                If .ProductID.HasValue = True Then .ExciseCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.EXCISECODE, True)

                '### Active
                If .ProductID.HasValue = True Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISACTIVE, True)
                ' A new product defaults to Active on its first load only. After that the user's
                ' choice survives a refresh, because neither line above assigns the box.
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsActiveCheckBox.IsChecked = True

                '### Item Cost Price
                If .ProductID.HasValue = True Then .ItemCostPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.ITEMCOSTPRICE, True)

                '### Item Delivery Cost
                If .ProductID.HasValue = True Then .ItemDeliveryCostTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.ITEMDELIVERYCOST, True)

                '### Producer
                SCREENDATA.ProducerIDComboBox_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, (.ProductID.HasValue = False))
                ' The second argument is True only when there is no ProductID, so new and existing
                ' products ask for the producer list differently.
                If Not SCREENDATA.ProducerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProducerIDComboBox_CACHEITEM)
                .ProducerIDComboBox.Initialize(SCREENDATA.ProducerIDComboBox_CACHEITEM.Data, Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)
                If .ProductID.HasValue = True Then .ProducerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCERID, True)

                '### Product Code
                If .ProductID.HasValue = True Then .ProductCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTCODE, True)

                '### Product Name
                If .ProductID.HasValue = True Then .ProductNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTNAME, True)

                '### Product No. Text
                If .ProductID.HasValue = True Then .ProductNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTNOTEXT, True)

                '### Strength (%)
                If .ProductID.HasValue = True Then .ProductStrengthTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTSTRENGTH, True)

                '### Product Type
                SCREENDATA.ProductTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(True)
                ' The product type must be loaded and selected before the required-field flags and
                ' the category list below, which both read its SelectedValue.
                If Not SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductTypeIDComboBox_CACHEITEM)
                .ProductTypeIDComboBox.Initialize(SCREENDATA.ProductTypeIDComboBox_CACHEITEM.Data, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME)
                If .ProductID.HasValue = True Then .ProductTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTTYPEID, True)

                '### Volume (litres)
                If .ProductID.HasValue = True Then .ProductVolumeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTVOLUME, True)

                '### Weight (kg)
                If .ProductID.HasValue = True Then .ProductWeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTWEIGHT, True)

                '### Region
                SCREENDATA.RegionIDComboBox_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
                If Not SCREENDATA.RegionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RegionIDComboBox_CACHEITEM)
                .RegionIDComboBox.Initialize(SCREENDATA.RegionIDComboBox_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)
                If .ProductID.HasValue = True Then .RegionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.REGIONID, True)

                '### Retail Price
                If .ProductID.HasValue = True Then .RetailPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.RETAILPRICE, True)

                '### RRP
                If .ProductID.HasValue = True Then .RRPTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.RRP, True)

                '### Supplier Item Price Text
                If .ProductID.HasValue = True Then .SupplierItemPriceTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.SUPPLIERITEMPRICETEXT, True)

                '### Trade Price
                If .ProductID.HasValue = True Then .TradePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.TRADEPRICE, True)

                '### VAT Type
                SCREENDATA.VATTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.VATType.Get()
                If Not SCREENDATA.VATTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.VATTypeIDComboBox_CACHEITEM)
                .VATTypeIDComboBox.Initialize(SCREENDATA.VATTypeIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.VATType.Fields.VATTYPEID, QUAVIRA.Common.DAL.Silos.VATType.Fields.VATTYPENAME)
                If .ProductID.HasValue = True Then .VATTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.VATTYPEID, True)

                '### Vintage
                If .ProductID.HasValue = True Then .VintageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.VINTAGE, True)

                '### Agency
                If .ProductID.HasValue = True Then .IsAgencyCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISAGENCY, True)
                ' On a new product's first load each flag box stays unticked. Once initialised, a
                ' refresh of a new product leaves the user's ticks alone, since neither line
                ' assigns the box. Every flag box below follows the same pattern.
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsAgencyCheckBox.IsChecked = False

                '### Biodynamic
                If .ProductID.HasValue = True Then .IsBiodynamicCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISBIODYNAMIC, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsBiodynamicCheckBox.IsChecked = False

                '### Fine Wine
                If .ProductID.HasValue = True Then .IsFineWineCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISFINEWINE, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsFineWineCheckBox.IsChecked = False

                '### Organic
                If .ProductID.HasValue = True Then .IsOrganicCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISORGANIC, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsOrganicCheckBox.IsChecked = False

                '### Pending
                If .ProductID.HasValue = True Then .IsPendingCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISPENDING, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsPendingCheckBox.IsChecked = False

                '### Sparkling
                If .ProductID.HasValue = True Then .IsSparklingCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISSPARKLING, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsSparklingCheckBox.IsChecked = False

                '### Vegan
                If .ProductID.HasValue = True Then .IsVeganCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISVEGAN, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsVeganCheckBox.IsChecked = False

                '### Vegetarian
                If .ProductID.HasValue = True Then .IsVegetarianCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISVEGETARIAN, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsVegetarianCheckBox.IsChecked = False

                '### Vindies
                If .ProductID.HasValue = True Then .IsVindiesCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISVINDIES, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsVindiesCheckBox.IsChecked = False

                '### Web Always
                If .ProductID.HasValue = True Then .IsWebAlwaysCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISWEBALWAYS, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsWebAlwaysCheckBox.IsChecked = False

                '### Web Bonded
                If .ProductID.HasValue = True Then .IsWebBondedCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISWEBBONDED, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsWebBondedCheckBox.IsChecked = False

                '### Web Duty Paid
                If .ProductID.HasValue = True Then .IsWebDutyPaidCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISWEBDUTYPAID, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsWebDutyPaidCheckBox.IsChecked = False

                '### Web If Stock
                If .ProductID.HasValue = True Then .IsWebIfStockCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISWEBIFSTOCK, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsWebIfStockCheckBox.IsChecked = False

                '### Long Tasting Note
                If .ProductID.HasValue = True Then .LongTastingNoteTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.LONGTASTINGNOTE, True)

                '### Producer Short Notes
                If .ProductID.HasValue = True Then .ProducerShortNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCERSHORTNOTES, True)

                '### Short Tasting Note
                If .ProductID.HasValue = True Then .ShortTastingNoteTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.SHORTTASTINGNOTE, True)

                '### Age to 120 Days
                If .ProductID.HasValue = True Then .Age120DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.AGE120DAYS, True)

                '### Age to 30 Days
                If .ProductID.HasValue = True Then .Age30DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.AGE30DAYS, True)

                '### Age to 365 Days
                If .ProductID.HasValue = True Then .Age365DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.AGE365DAYS, True)

                '### Age to 60 Days
                If .ProductID.HasValue = True Then .Age60DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.AGE60DAYS, True)

                '### Age to 90 Days
                If .ProductID.HasValue = True Then .Age90DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.AGE90DAYS, True)

                '### Age Older than Days
                If .ProductID.HasValue = True Then .AgeOlderDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.AGEOLDERDAYS, True)

                '### Allow Split Case Transfer
                If .ProductID.HasValue = True Then .AllowSplitCaseTransferCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ALLOWSPLITCASETRANSFER, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .AllowSplitCaseTransferCheckBox.IsChecked = False

                '### Bar Code (Case)
                If .ProductID.HasValue = True Then .BarCodeCaseNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.BARCODECASENO, True)

                '### Bar Code (No.)
                If .ProductID.HasValue = True Then .BarCodeNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.BARCODENO, True)

                '### Can Be Bottled
                If .ProductID.HasValue = True Then .CanBeBottledCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.CANBEBOTTLED, True)
                If .ProductID.HasValue = False AndAlso _cfg.IsInitialised = False Then .CanBeBottledCheckBox.IsChecked = False

                '### Delivery Time (days)
                If .ProductID.HasValue = True Then .DeliveryLeadTimeDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.DELIVERYLEADTIMEDAYS, True)

                '### Last Updated Text
                If .ProductID.HasValue = True Then .LastUpdatedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.LASTUPDATEDTEXT, True)

                '### Product URL
                If .ProductID.HasValue = True Then .ProductURLTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTURL, True)

                '### Is Category Required
                If .ProductID.HasValue = True Then .IsProductCategoryReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISPRODUCTCATEGORYREQ, True)
                ' An existing product takes this flag from its own row; a new product takes it
                ' from the chosen product type. With no product and no type chosen, the flag keeps
                ' its current value, which is False after the first-load clear.
                If .ProductID.HasValue = False AndAlso .ProductTypeIDComboBox.SelectedValue.HasValue Then .IsProductCategoryReq = RENNONOR.DataLayer.ProductType.Get(.ProductTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ISPRODUCTCATEGORYREQ, True)
                ' The trailing asterisk is the only sign on screen that the field is required, so
                ' each caption is set from its flag on every refresh.
                If .IsProductCategoryReq Then
                    .ProductCategoryIDComboBox_Label.Caption = "Product Category: *"
                Else
                    .ProductCategoryIDComboBox_Label.Caption = "Product Category: "
                End If

                '### Strength (%) 
                If .ProductID.HasValue = True Then .IsStrengthReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISSTRENGTHREQ, True)
                ' Same rule as the category flag: the product row when editing, the product type
                ' when new.
                If .ProductID.HasValue = False AndAlso .ProductTypeIDComboBox.SelectedValue.HasValue Then .IsStrengthReq = RENNONOR.DataLayer.ProductType.Get(.ProductTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ISSTRENGTHREQ, True)
                If .IsStrengthReq Then
                    .ProductStrengthTextBox_Label.Caption = "Strength (%): *"
                Else
                    .ProductStrengthTextBox_Label.Caption = "Strength (%): "
                End If

                '### Volume (litres)
                If .ProductID.HasValue = True Then .IsVolumeReq = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Product.Fields.ISVOLUMEREQ, True)
                ' Same rule again for volume: the product row when editing, the product type when
                ' new.
                If .ProductID.HasValue = False AndAlso .ProductTypeIDComboBox.SelectedValue.HasValue Then .IsVolumeReq = RENNONOR.DataLayer.ProductType.Get(.ProductTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ISVOLUMEREQ, True)
                If .IsVolumeReq Then
                    .ProductVolumeTextBox_Label.Caption = "Volume (litres): *"
                Else
                    .ProductVolumeTextBox_Label.Caption = "Volume (litres): "
                End If

                ' Categories are filtered by product type, so the list is loaded and editable only
                ' once a type is selected. With no type the combo goes view-only and its list is
                ' not reloaded.
                If .ProductTypeIDComboBox.SelectedValue.HasValue Then
                    .ProductCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
                    ' This load must follow the product type selection above and come before the
                    ' saved category is set below, or the category ID would have no matching item.
                    SCREENDATA.ProductCategoryIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDComboBox.SelectedValue())
                    If Not SCREENDATA.ProductCategoryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductCategoryIDComboBox_CACHEITEM)
                    .ProductCategoryIDComboBox.Initialize(SCREENDATA.ProductCategoryIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                Else
                    .ProductCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
                End If

                '### Product Category
                If .ProductID.HasValue = True Then .ProductCategoryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTCATEGORYID, True)

                ' Sub-categories are filtered by category, so this check must follow the category
                ' selection above. On a new product's first load no category is selected, so the
                ' sub-category combo starts view-only.
                If .ProductCategoryIDComboBox.SelectedValue.HasValue Then
                    .ProductSubCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
                    SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDComboBox.SelectedValue(), Nothing)
                    If Not SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM)
                    .ProductSubCategoryIDComboBox.Initialize(SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                Else
                    .ProductSubCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
                End If

                '### Product Sub-Category
                If .ProductID.HasValue = True Then .ProductSubCategoryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTSUBCATEGORYID, True)

                Finally
                '### Unsuppress all events
                WFSV.IsSuppressEvents = False
                End Try

                '### Set to not dirty
                Me.IsDirty = False

            End With
        End Sub

        ''' <summary>
        ''' Assign any initial values to specific controls
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Refresh the grid data
        ''' </summary>
        Public Sub Refresh_ProductTagItemGrid()
            ' Reloads the tag rows for the product and merges back any rows that failed in the
            ' last ProductTagItemGrid_Save. ErrorData is cleared after the merge, so each set of
            ' failures is shown once and the next save builds a fresh one. Without a ProductID the
            ' grid is hidden, since tag rows belong to a product.
            With _cfg.Fields

                '### Refresh the Grid Combos
                RefreshGridCombos_ProductTagItemGrid()

                '### If there is no AUTOKEY set, then return no data
                If .ProductID.HasValue = True Then

                    '### Refresh the Grid Combos
                    RefreshGridCombos_ProductTagItemGrid()

                    '### Load the Grid Data
                    ProductTagItemGrid_DATA.CacheItem = RENNONOR.DataLayer.ProductTagItem.Get(.ProductID)
                    ' A failed load throws before any grid permissions or data change, so the grid
                    ' keeps its previous state.
                    If Not ProductTagItemGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProductTagItemGrid_DATA.CacheItem)

                    '### Set the permissions
                    .ProductTagItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.Available

                    '### Get a reference to the DataTable
                    Dim screenGridDataTable As DataTable = ProductTagItemGrid_DATA.CacheItem.Data

                    '### Add new System columns to the Grid DataTable
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductTagItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) '### Add New Invalid check column
                    ' With IsValid above, these system columns are added in the same order on
                    ' every load. ProductTagItemGrid_Save builds ErrorData as a Clone of the
                    ' grid's Data, so ErrorData carries the same columns in the same order. The
                    ' ItemArray copies below depend on that, so adding, removing or reordering a
                    ' column here alone breaks them. A new row starts valid, not deleted,
                    ' unchanged, with no error flag and empty error text.
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductTagItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Deleted check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductTagItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Has Changed check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductTagItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Error Flag check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductTagItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) '### Add New Error Text column

                    '### Error Handling row
                    If .ProductTagItemGrid.ErrorData IsNot Nothing Then

                        '### An ErrorList to show on a MessageBox
                        Dim errorList As New List(Of String)

                        '### Loop through returned ErrorData
                        For Each screenErrorRow As DataRow In .ProductTagItemGrid.ErrorData.Rows

                            '### Get The RowID
                            Dim productTagItemGrid_RowID As Integer? = screenErrorRow.Field(Of Integer?)(Fields.ProductTagItemGrid_Columns.ProductTagID.ColumnName)

                            '### If we have a RowID
                            If productTagItemGrid_RowID.HasValue = True Then

                                '### Try to find the matching row on the Data
                                Dim matchingRowFromData As IEnumerable(Of DataRow) = (From row As DataRow In screenGridDataTable.Rows Where row.Field(Of Integer?)(Fields.ProductTagItemGrid_Columns.ProductTagID.ColumnName) = productTagItemGrid_RowID Select row)

                                '### If not matching row is found, add to the ErrorList and ignore the row
                                If matchingRowFromData.Any = False Then

                                    '### If the ProductTagItemGrid_RowID Is Not found on the source CacheItem.Data then Add the Error message to the error list And Do Not import on to the grid
                                    Dim errorText As String = screenErrorRow.Field(Of String)(Fields.ProductTagItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The error text is kept from its first "*" onwards, so it
                                    ' must contain one; without it IndexOf returns -1 and
                                    ' Substring(-1) throws. Example: "Save failed. * Tag already
                                    ' used" for tag 7 gives "ProductTagID: 7", a new line, "* Tag
                                    ' already used" and a trailing new line. Unmatched rows are
                                    ' only reported, never put back on the grid.
                                    errorList.Add($"{Fields.ProductTagItemGrid_Columns.ProductTagID.ColumnName}: {productTagItemGrid_RowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) + vbNewLine}")

                                Else '/ If the ProductTagItemGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row

                                    '### If the ProductTagItemGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row
                                    screenGridDataTable.Rows(screenGridDataTable.Rows.IndexOf(matchingRowFromData(0))).ItemArray = screenErrorRow.ItemArray '### Copy Datarow values but retain the PRIMARY key

                                    '### NOTES
                                    'INFO: The row.ItemArray = screenErrorRow.ItemArray can be used even if the grid does not have a RowID or PRIMARY-KEY

                                End If

                            Else '/ The GridDataRow has NO RowID

                                '### If the GridRowID does Not have a value, then Assume These Are New Row(s) then Create a New CacheItem.Data Row and Copy The Values from the New ErrorData Row
                                Dim newCacheItemRow As DataRow = screenGridDataTable.NewRow '### Add a New Datarow
                                ' A row with no ProductTagID is a new row that failed to insert,
                                ' so it goes back as a new row. The whole ItemArray is copied,
                                ' here and when a matched row is overwritten in place, so the
                                ' error flag, error text and change flags return with the values.
                                ' The copy needs ErrorData's columns to match this table in number
                                ' and order; an ItemArray longer than the column list throws.
                                newCacheItemRow.ItemArray = screenErrorRow.ItemArray '### Copy Datarow values with the Primary-Key
                                ' Each new row goes to position 0, so several end up at the top in
                                ' reverse order: error rows A then B show as B above A.
                                screenGridDataTable.Rows.InsertAt(newCacheItemRow, 0) '### Insert the new row into specific location of the CacheItem.Data

                            End If

                        Next screenErrorRow

                        '### If at least one row was not found and not merged (and therefore added to the ErrorList) then show a Warning to the user, else there were no problems with the ErrorData and Data merge
                        If errorList.Count > 0 Then
                            '### 130486 - Update Message contents.
                            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.NewLine & ControlChars.NewLine & "Rows affected:" & ControlChars.NewLine & ControlChars.NewLine & String.Join(ControlChars.NewLine, errorList.ToArray()))
                        End If

                        '### Inform the user that there are errors
                        If .ProductTagItemGrid.ErrorData.Rows.Count > errorList.Count Then
                            ' The error button shows only when at least one error row was merged
                            ' onto the grid. Example: 3 error rows with 1 unmatched gives 3 > 1,
                            ' so it shows; with all 3 unmatched it stays hidden.
                            Fields.ProductTagItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
                        Else
                            Fields.ProductTagItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]
                        End If

                        '### Disable insert mode
                        .ProductTagItemGrid.IsInsertable = False

                        '### Disable Sort buttons
                        Fields.ProductTagItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ViewOnly
                        ' While failed rows are on show, inserting and reordering are blocked and
                        ' the grid stays dirty, so the next save resubmits the merged rows before
                        ' anything new is added.
                        Fields.ProductTagItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ViewOnly

                        '### Set grid isDirty
                        .ProductTagItemGrid.IsDirty = True

                    Else

                        '### Inform the user that there are NO errors
                        Fields.ProductTagItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                        '### Enable insert mode
                        .ProductTagItemGrid.IsInsertable = True

                        '### Enable Sort buttons
                        Fields.ProductTagItemGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Available
                        ' These permissions are reset on every clean load because an earlier
                        ' refresh with errors may have turned them off.
                        Fields.ProductTagItemGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Available

                        '### Set grid isDirty
                        .ProductTagItemGrid.IsDirty = False

                    End If

                    '### Set the Grid's ErrorData to Nothing
                    .ProductTagItemGrid.ErrorData = Nothing

                    '### Refresh the grid
                    .ProductTagItemGrid.RefreshGrid(screenGridDataTable, Nothing)

                    '### Enable grid
                    .ProductTagItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Available

                Else

                    '### Disable grid
                    .ProductTagItemGrid.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                End If

                '### Apply the PermissionTypes
                .ProductTagItemGrid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Refresh the grid data
        ''' </summary>
        Public Sub Refresh_ProductVarietyGrid()
            ' Same load and merge as Refresh_ProductTagItemGrid, with error rows matched by
            ' VarietyID.
            With _cfg.Fields

                '### Refresh the Grid Combos
                RefreshGridCombos_ProductVarietyGrid()

                '### If there is no AUTOKEY set, then return no data
                If .ProductID.HasValue = True Then

                    '### Refresh the Grid Combos
                    RefreshGridCombos_ProductVarietyGrid()

                    '### Load the Grid Data
                    ProductVarietyGrid_DATA.CacheItem = RENNONOR.DataLayer.ProductVariety.Get(.ProductID)
                    If Not ProductVarietyGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProductVarietyGrid_DATA.CacheItem)

                    '### Set the permissions
                    .ProductVarietyGrid.ControlPermissions.RuntimePermissionType = PermissionType.Available

                    '### Get a reference to the DataTable
                    Dim screenGridDataTable As DataTable = ProductVarietyGrid_DATA.CacheItem.Data

                    '### Add new System columns to the Grid DataTable
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductVarietyGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) '### Add New Invalid check column
                    ' Same column set and order as the tag grid. ErrorData built by
                    ' ProductVarietyGrid_Save depends on this order for the ItemArray copies
                    ' below.
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductVarietyGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Deleted check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductVarietyGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Has Changed check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductVarietyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Error Flag check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductVarietyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) '### Add New Error Text column

                    '### Error Handling row
                    If .ProductVarietyGrid.ErrorData IsNot Nothing Then

                        '### An ErrorList to show on a MessageBox
                        Dim errorList As New List(Of String)

                        '### Loop through returned ErrorData
                        For Each screenErrorRow As DataRow In .ProductVarietyGrid.ErrorData.Rows

                            '### Get The RowID
                            Dim productVarietyGrid_RowID As Integer? = screenErrorRow.Field(Of Integer?)(Fields.ProductVarietyGrid_Columns.VarietyID.ColumnName)

                            '### If we have a RowID
                            If productVarietyGrid_RowID.HasValue = True Then

                                '### Try to find the matching row on the Data
                                Dim matchingRowFromData As IEnumerable(Of DataRow) = (From row As DataRow In screenGridDataTable.Rows Where row.Field(Of Integer?)(Fields.ProductVarietyGrid_Columns.VarietyID.ColumnName) = productVarietyGrid_RowID Select row)

                                '### If not matching row is found, add to the ErrorList and ignore the row
                                If matchingRowFromData.Any = False Then

                                    '### If the ProductVarietyGrid_RowID Is Not found on the source CacheItem.Data then Add the Error message to the error list And Do Not import on to the grid
                                    Dim errorText As String = screenErrorRow.Field(Of String)(Fields.ProductVarietyGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The error text must contain a "*"; everything before the
                                    ' first one is dropped. Example: tag text "Save failed. *
                                    ' Variety in use" for variety 3 gives "VarietyID: 3", a new
                                    ' line and "* Variety in use".
                                    errorList.Add($"{Fields.ProductVarietyGrid_Columns.VarietyID.ColumnName}: {productVarietyGrid_RowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) + vbNewLine}")

                                Else '/ If the ProductVarietyGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row

                                    '### If the ProductVarietyGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row
                                    screenGridDataTable.Rows(screenGridDataTable.Rows.IndexOf(matchingRowFromData(0))).ItemArray = screenErrorRow.ItemArray '### Copy Datarow values but retain the PRIMARY key

                                    '### NOTES
                                    'INFO: The row.ItemArray = screenErrorRow.ItemArray can be used even if the grid does not have a RowID or PRIMARY-KEY

                                End If

                            Else '/ The GridDataRow has NO RowID

                                '### If the GridRowID does Not have a value, then Assume These Are New Row(s) then Create a New CacheItem.Data Row and Copy The Values from the New ErrorData Row
                                Dim newCacheItemRow As DataRow = screenGridDataTable.NewRow '### Add a New Datarow
                                ' A row with no VarietyID failed to insert and goes back as a new
                                ' row, with its flags and error text; the column order must match
                                ' ErrorData's.
                                newCacheItemRow.ItemArray = screenErrorRow.ItemArray '### Copy Datarow values with the Primary-Key
                                ' Each insert goes to position 0, so several failed new rows
                                ' appear at the top in reverse order.
                                screenGridDataTable.Rows.InsertAt(newCacheItemRow, 0) '### Insert the new row into specific location of the CacheItem.Data

                            End If

                        Next screenErrorRow

                        '### If at least one row was not found and not merged (and therefore added to the ErrorList) then show a Warning to the user, else there were no problems with the ErrorData and Data merge
                        If errorList.Count > 0 Then
                            '### 130486 - Update Message contents.
                            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.NewLine & ControlChars.NewLine & "Rows affected:" & ControlChars.NewLine & ControlChars.NewLine & String.Join(ControlChars.NewLine, errorList.ToArray()))
                        End If

                        '### Inform the user that there are errors
                        If .ProductVarietyGrid.ErrorData.Rows.Count > errorList.Count Then
                            ' Shown only when at least one error row was merged; when every error
                            ' row was unmatched it stays hidden.
                            Fields.ProductVarietyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
                        Else
                            Fields.ProductVarietyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]
                        End If

                        '### Disable insert mode
                        .ProductVarietyGrid.IsInsertable = False

                        '### Disable Sort buttons
                        Fields.ProductVarietyGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ViewOnly
                        ' Blocking inserts and sorting and keeping the grid dirty makes the next
                        ' save resubmit the merged rows first.
                        Fields.ProductVarietyGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.ViewOnly

                        '### Set grid isDirty
                        .ProductVarietyGrid.IsDirty = True

                    Else

                        '### Inform the user that there are NO errors
                        Fields.ProductVarietyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                        '### Enable insert mode
                        .ProductVarietyGrid.IsInsertable = True

                        '### Enable Sort buttons
                        Fields.ProductVarietyGrid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Available
                        ' Reset on every clean load, since an earlier refresh with errors may have
                        ' turned these off.
                        Fields.ProductVarietyGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = PermissionType.Available

                        '### Set grid isDirty
                        .ProductVarietyGrid.IsDirty = False

                    End If

                    '### Set the Grid's ErrorData to Nothing
                    .ProductVarietyGrid.ErrorData = Nothing

                    '### Refresh the grid
                    .ProductVarietyGrid.RefreshGrid(screenGridDataTable, Nothing)

                    '### Enable grid
                    .ProductVarietyGrid.ControlPermissions.DesignPermissionType = PermissionType.Available

                Else

                    '### Disable grid
                    .ProductVarietyGrid.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                End If

                '### Apply the PermissionTypes
                .ProductVarietyGrid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Refresh the grid data
        ''' </summary>
        Public Sub Refresh_Movement_LocationStockGrid()
            ' Loads the per-location stock rows for the product. There are no combos to load and
            ' no insert or sort buttons to toggle; failed rows are merged back as in the other
            ' grids.
            With _cfg.Fields

                '### If there is no AUTOKEY set, then return no data
                If .ProductID.HasValue = True Then

                    '### Load the Grid Data
                    Movement_LocationStockGrid_DATA.CacheItem = RENNONOR.DataLayer.Movement_LocationStockList.Get(.ProductID)
                    If Not Movement_LocationStockGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Movement_LocationStockGrid_DATA.CacheItem)

                    '### Set the permissions
                    .Movement_LocationStockGrid.ControlPermissions.RuntimePermissionType = PermissionType.Available

                    '### Get a reference to the DataTable
                    Dim screenGridDataTable As DataTable = Movement_LocationStockGrid_DATA.CacheItem.Data

                    '### Add new System columns to the Grid DataTable
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.Movement_LocationStockGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) '### Add New Invalid check column
                    ' Same system columns in the same order as the other grids; merged error rows
                    ' rely on that order.
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.Movement_LocationStockGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Deleted check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.Movement_LocationStockGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Has Changed check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.Movement_LocationStockGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Error Flag check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.Movement_LocationStockGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) '### Add New Error Text column

                    '### Error Handling row
                    If .Movement_LocationStockGrid.ErrorData IsNot Nothing Then

                        '### An ErrorList to show on a MessageBox
                        Dim errorList As New List(Of String)

                        '### Loop through returned ErrorData
                        For Each screenErrorRow As DataRow In .Movement_LocationStockGrid.ErrorData.Rows

                            '### Get The RowID
                            Dim movement_LocationStockGrid_RowID As Integer? = screenErrorRow.Field(Of Integer?)(Fields.Movement_LocationStockGrid_Columns.ProductID.ColumnName)

                            '### If we have a RowID
                            If movement_LocationStockGrid_RowID.HasValue = True Then

                                '### Try to find the matching row on the Data
                                Dim matchingRowFromData As IEnumerable(Of DataRow) = (From row As DataRow In screenGridDataTable.Rows Where row.Field(Of Integer?)(Fields.Movement_LocationStockGrid_Columns.ProductID.ColumnName) = movement_LocationStockGrid_RowID Select row)

                                '### If not matching row is found, add to the ErrorList and ignore the row
                                If matchingRowFromData.Any = False Then

                                    '### If the Movement_LocationStockGrid_RowID Is Not found on the source CacheItem.Data then Add the Error message to the error list And Do Not import on to the grid
                                    Dim errorText As String = screenErrorRow.Field(Of String)(Fields.Movement_LocationStockGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' This grid matches error rows by its ProductID column, so an
                                    ' error row is merged onto the first grid row with that
                                    ' ProductID. When several rows share it, row order decides
                                    ' which one is overwritten. As in the other grids, the error
                                    ' text must contain a "*".
                                    errorList.Add($"{Fields.Movement_LocationStockGrid_Columns.ProductID.ColumnName}: {movement_LocationStockGrid_RowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) + vbNewLine}")

                                Else '/ If the Movement_LocationStockGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row

                                    '### If the Movement_LocationStockGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row
                                    screenGridDataTable.Rows(screenGridDataTable.Rows.IndexOf(matchingRowFromData(0))).ItemArray = screenErrorRow.ItemArray '### Copy Datarow values but retain the PRIMARY key

                                    '### NOTES
                                    'INFO: The row.ItemArray = screenErrorRow.ItemArray can be used even if the grid does not have a RowID or PRIMARY-KEY

                                End If

                            Else '/ The GridDataRow has NO RowID

                                '### If the GridRowID does Not have a value, then Assume These Are New Row(s) then Create a New CacheItem.Data Row and Copy The Values from the New ErrorData Row
                                Dim newCacheItemRow As DataRow = screenGridDataTable.NewRow '### Add a New Datarow
                                ' Error rows with no ProductID go back as new rows at the top, in
                                ' reverse order when there are several.
                                newCacheItemRow.ItemArray = screenErrorRow.ItemArray '### Copy Datarow values with the Primary-Key
                                screenGridDataTable.Rows.InsertAt(newCacheItemRow, 0) '### Insert the new row into specific location of the CacheItem.Data

                            End If

                        Next screenErrorRow

                        '### If at least one row was not found and not merged (and therefore added to the ErrorList) then show a Warning to the user, else there were no problems with the ErrorData and Data merge
                        If errorList.Count > 0 Then
                            '### 130486 - Update Message contents.
                            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.NewLine & ControlChars.NewLine & "Rows affected:" & ControlChars.NewLine & ControlChars.NewLine & String.Join(ControlChars.NewLine, errorList.ToArray()))
                        End If

                        '### Inform the user that there are errors
                        If .Movement_LocationStockGrid.ErrorData.Rows.Count > errorList.Count Then
                            ' Shown only when at least one error row was merged onto the grid.
                            Fields.Movement_LocationStockGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
                        Else
                            Fields.Movement_LocationStockGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]
                        End If

                        '### Set grid isDirty
                        .Movement_LocationStockGrid.IsDirty = True

                    Else

                        '### Inform the user that there are NO errors
                        Fields.Movement_LocationStockGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                        '### Set grid isDirty
                        .Movement_LocationStockGrid.IsDirty = False

                    End If

                    '### Set the Grid's ErrorData to Nothing
                    .Movement_LocationStockGrid.ErrorData = Nothing

                    '### Refresh the grid
                    .Movement_LocationStockGrid.RefreshGrid(screenGridDataTable, Nothing)

                    '### Enable grid
                    .Movement_LocationStockGrid.ControlPermissions.DesignPermissionType = PermissionType.Available

                Else

                    '### Disable grid
                    .Movement_LocationStockGrid.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                End If

                '### Apply the PermissionTypes
                .Movement_LocationStockGrid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Refresh the grid data
        ''' </summary>
        Public Sub Refresh_ProductItemCostGrid()
            ' Loads the item cost rows for the product and merges back failed rows matched by
            ' ProductItemCostID; there are no combos and no insert or sort toggles.
            With _cfg.Fields

                '### If there is no AUTOKEY set, then return no data
                If .ProductID.HasValue = True Then

                    '### Load the Grid Data
                    ProductItemCostGrid_DATA.CacheItem = RENNONOR.DataLayer.ProductItemCost_List.Get(.ProductID)
                    If Not ProductItemCostGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProductItemCostGrid_DATA.CacheItem)

                    '### Set the permissions
                    .ProductItemCostGrid.ControlPermissions.RuntimePermissionType = PermissionType.Available

                    '### Get a reference to the DataTable
                    Dim screenGridDataTable As DataTable = ProductItemCostGrid_DATA.CacheItem.Data

                    '### Add new System columns to the Grid DataTable
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductItemCostGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) '### Add New Invalid check column
                    ' Same system columns in the same order as the other grids; merged error rows
                    ' rely on that order.
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductItemCostGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Deleted check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductItemCostGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Has Changed check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductItemCostGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) '### Add New Error Flag check column
                    screenGridDataTable.Columns.Add(New DataColumn(Fields.ProductItemCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) '### Add New Error Text column

                    '### Error Handling row
                    If .ProductItemCostGrid.ErrorData IsNot Nothing Then

                        '### An ErrorList to show on a MessageBox
                        Dim errorList As New List(Of String)

                        '### Loop through returned ErrorData
                        For Each screenErrorRow As DataRow In .ProductItemCostGrid.ErrorData.Rows

                            '### Get The RowID
                            Dim productItemCostGrid_RowID As Integer? = screenErrorRow.Field(Of Integer?)(Fields.ProductItemCostGrid_Columns.ProductItemCostID.ColumnName)

                            '### If we have a RowID
                            If productItemCostGrid_RowID.HasValue = True Then

                                '### Try to find the matching row on the Data
                                Dim matchingRowFromData As IEnumerable(Of DataRow) = (From row As DataRow In screenGridDataTable.Rows Where row.Field(Of Integer?)(Fields.ProductItemCostGrid_Columns.ProductItemCostID.ColumnName) = productItemCostGrid_RowID Select row)

                                '### If not matching row is found, add to the ErrorList and ignore the row
                                If matchingRowFromData.Any = False Then

                                    '### If the ProductItemCostGrid_RowID Is Not found on the source CacheItem.Data then Add the Error message to the error list And Do Not import on to the grid
                                    Dim errorText As String = screenErrorRow.Field(Of String)(Fields.ProductItemCostGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The error text must contain a "*"; the entry reads
                                    ' "ProductItemCostID: " followed by the ID, a new line and the
                                    ' text from the first "*".
                                    errorList.Add($"{Fields.ProductItemCostGrid_Columns.ProductItemCostID.ColumnName}: {productItemCostGrid_RowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) + vbNewLine}")

                                Else '/ If the ProductItemCostGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row

                                    '### If the ProductItemCostGrid_RowID Is found on the source CacheItem.Data then Overwrite That Source CacheItem.Data Row With the Current ErrorData Row
                                    screenGridDataTable.Rows(screenGridDataTable.Rows.IndexOf(matchingRowFromData(0))).ItemArray = screenErrorRow.ItemArray '### Copy Datarow values but retain the PRIMARY key

                                    '### NOTES
                                    'INFO: The row.ItemArray = screenErrorRow.ItemArray can be used even if the grid does not have a RowID or PRIMARY-KEY

                                End If

                            Else '/ The GridDataRow has NO RowID

                                '### If the GridRowID does Not have a value, then Assume These Are New Row(s) then Create a New CacheItem.Data Row and Copy The Values from the New ErrorData Row
                                Dim newCacheItemRow As DataRow = screenGridDataTable.NewRow '### Add a New Datarow
                                ' Error rows with no ProductItemCostID go back as new rows at the
                                ' top, in reverse order when there are several.
                                newCacheItemRow.ItemArray = screenErrorRow.ItemArray '### Copy Datarow values with the Primary-Key
                                screenGridDataTable.Rows.InsertAt(newCacheItemRow, 0) '### Insert the new row into specific location of the CacheItem.Data

                            End If

                        Next screenErrorRow

                        '### If at least one row was not found and not merged (and therefore added to the ErrorList) then show a Warning to the user, else there were no problems with the ErrorData and Data merge
                        If errorList.Count > 0 Then
                            '### 130486 - Update Message contents.
                            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.NewLine & ControlChars.NewLine & "Rows affected:" & ControlChars.NewLine & ControlChars.NewLine & String.Join(ControlChars.NewLine, errorList.ToArray()))
                        End If

                        '### Inform the user that there are errors
                        If .ProductItemCostGrid.ErrorData.Rows.Count > errorList.Count Then
                            ' Shown only when at least one error row was merged onto the grid.
                            Fields.ProductItemCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
                        Else
                            Fields.ProductItemCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]
                        End If

                        '### Set grid isDirty
                        .ProductItemCostGrid.IsDirty = True

                    Else

                        '### Inform the user that there are NO errors
                        Fields.ProductItemCostGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                        '### Set grid isDirty
                        .ProductItemCostGrid.IsDirty = False

                    End If

                    '### Set the Grid's ErrorData to Nothing
                    .ProductItemCostGrid.ErrorData = Nothing

                    '### Refresh the grid
                    .ProductItemCostGrid.RefreshGrid(screenGridDataTable, Nothing)

                    '### Enable grid
                    .ProductItemCostGrid.ControlPermissions.DesignPermissionType = PermissionType.Available

                Else

                    '### Disable grid
                    .ProductItemCostGrid.ControlPermissions.DesignPermissionType = PermissionType.[Hidden]

                End If

                '### Apply the PermissionTypes
                .ProductItemCostGrid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Refresh the grid combos data
        ''' </summary>
        Private Sub RefreshGridCombos_ProductTagItemGrid()
            ' Loads the tag lookup into the ProductTagID column. It runs even without a ProductID,
            ' so the column has its list before any rows arrive.
            With _cfg.Fields

                '##########################
                '### Get the Combo(-Box) Data

                '### Product Tag
                ProductTagItemGrid_DATA.ProductTagID_CACHEITEM = RENNONOR.DataLayer.ProductTag.Get()
                ' A failed lookup throws before SetComboData, so the column keeps its previous
                ' list.
                If Not ProductTagItemGrid_DATA.ProductTagID_CACHEITEM.Success Then Throw New ScreenDataException(ProductTagItemGrid_DATA.ProductTagID_CACHEITEM)

                '############################
                '### Initialise the Data Grid

                '### Initialise the data grid
                .ProductTagItemGrid.SetComboData(Fields.ProductTagItemGrid_Columns.ProductTagID, ProductTagItemGrid_DATA.ProductTagID_CACHEITEM?.Data)

            End With
        End Sub

        ''' <summary>
        ''' Refresh the grid combos data
        ''' </summary>
        Private Sub RefreshGridCombos_ProductVarietyGrid()
            ' Loads the variety lookup into the VarietyID column, with or without a ProductID.
            With _cfg.Fields

                '##########################
                '### Get the Combo(-Box) Data

                '### Variety
                ProductVarietyGrid_DATA.VarietyID_CACHEITEM = RENNONOR.DataLayer.Variety.Get(Nothing)
                ' A failed lookup throws before SetComboData, so the column keeps its previous
                ' list.
                If Not ProductVarietyGrid_DATA.VarietyID_CACHEITEM.Success Then Throw New ScreenDataException(ProductVarietyGrid_DATA.VarietyID_CACHEITEM)

                '############################
                '### Initialise the Data Grid

                '### Initialise the data grid
                .ProductVarietyGrid.SetComboData(Fields.ProductVarietyGrid_Columns.VarietyID, ProductVarietyGrid_DATA.VarietyID_CACHEITEM?.Data)

            End With
        End Sub

        ''' <summary>
        ''' Get the screen sub title
        ''' </summary>
        ''' <returns></returns>
        Public Function GetScreenSubTitle() As String

            ' ProductFullName is only read from the product row, so a new product has no sub title
            ' until a refresh after Main_Save has set ProductID.
            Return _cfg.Fields.ProductFullName
        End Function

#End Region '/ Data Retrieval

#Region " Control PreSave Validation "

        ''' <summary>
        ''' Perform validation on the Screen: Do NOT call the SaveScreen method from within here, as this may cause infinate loop.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            ' Only lower bounds are checked, and an empty box passes, so none of these fields is
            ' made required here. Every failing rule adds one "* " line and all lines show in one
            ' box. Example: with a MinValue of 0, a strength of -1 gives "* Strength (%) is less
            ' than the minimum value (0)" and the method returns False.
            With _cfg.Fields

                '### NOTES
                'SaveScreen           : Is performed by the system and forces a validation
                'MainForm.SaveControl : Can be performed by coders in their screens or user defined controls
                'XXXX_PreSave         : Can be performed by coders in their screens or user defined controls, usually called from within the MainForm.SaveControl (i.e. only if the control is dirty)

                '### Create a validation list to store any Validation error messages.
                Dim validationMessageList As New List(Of String)

                '### Validate: Strength (%) is greater than the minimum value
                If .ProductStrengthTextBox.Value IsNot Nothing AndAlso .ProductStrengthTextBox.Value < .ProductStrengthTextBox.MinValue Then validationMessageList.Add($"* Strength (%) is less than the minimum value ({.ProductStrengthTextBox.MinValue})")

                '### Validate: Volume (litres) is greater than the minimum value
                If .ProductVolumeTextBox.Value IsNot Nothing AndAlso .ProductVolumeTextBox.Value < .ProductVolumeTextBox.MinValue Then validationMessageList.Add($"* Volume (litres) is less than the minimum value ({.ProductVolumeTextBox.MinValue})")

                '### Validate: Weight (kg) is greater than the minimum value
                If .ProductWeightTextBox.Value IsNot Nothing AndAlso .ProductWeightTextBox.Value < .ProductWeightTextBox.MinValue Then validationMessageList.Add($"* Weight (kg) is less than the minimum value ({.ProductWeightTextBox.MinValue})")

                '### Validate: Vintage is greater than the minimum value
                If .VintageTextBox.Value IsNot Nothing AndAlso .VintageTextBox.Value < .VintageTextBox.MinValue Then validationMessageList.Add($"* Vintage is less than the minimum value ({.VintageTextBox.MinValue})")

                '### If there were validation errors then show them
                If validationMessageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, validationMessageList))

                '### Return boolean indicating success or failure
                Return (validationMessageList.Count = 0)

            End With
        End Function

        ''' <summary>
        ''' Perform validation on the Screen: Do NOT call the SaveScreen method from within here, as this may cause infinate loop.
        ''' </summary>
        Public Function ProductNotes_PreSave() As Boolean
            ' Nothing is ever added to the list, so this always returns True and never shows a
            ' message.
            With _cfg.Fields

                '### NOTES
                'SaveScreen           : Is performed by the system and forces a validation
                'MainForm.SaveControl : Can be performed by coders in their screens or user defined controls
                'XXXX_PreSave         : Can be performed by coders in their screens or user defined controls, usually called from within the MainForm.SaveControl (i.e. only if the control is dirty)

                '### Create a validation list to store any Validation error messages.
                Dim validationMessageList As New List(Of String)

                '### If there were validation errors then show them
                If validationMessageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, validationMessageList))

                '### Return boolean indicating success or failure
                Return (validationMessageList.Count = 0)

            End With


        End Function

        ''' <summary>
        ''' Validates the additional details section; only the delivery lead time is checked.
        ''' </summary>
        Public Function AdditionalDetails_PreSave() As Boolean
            With _cfg.Fields

                '### NOTES
                'SaveScreen           : Is performed by the system and forces a validation
                'MainForm.SaveControl : Can be performed by coders in their screens or user defined controls
                'XXXX_PreSave         : Can be performed by coders in their screens or user defined controls, usually called from within the MainForm.SaveControl (i.e. only if the control is dirty)

                '### Create a validation list to store any Validation error messages.
                Dim validationMessageList As New List(Of String)

                ' An empty lead time passes; a value below MinValue adds a message and makes the
                ' method return False.
                If .DeliveryLeadTimeDaysTextBox.Value IsNot Nothing AndAlso .DeliveryLeadTimeDaysTextBox.Value < .DeliveryLeadTimeDaysTextBox.MinValue Then validationMessageList.Add($"* Delivery Time (days) is less than the minimum value ({.DeliveryLeadTimeDaysTextBox.MinValue})")
                '### If there were validation errors then show them
                If validationMessageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, validationMessageList))

                '### Return boolean indicating success or failure
                Return (validationMessageList.Count = 0)

            End With
        End Function

#End Region '/ Control PreSave Validation

#Region " Save Data "

        ''' <summary>
        ''' Perform Save Data: Only call the SaveScreen method from within here if the code is asynchronous to the SaveScreen method.
        ''' </summary>
        Public Function Main_Save() As Boolean

            ' Saves the main product fields in one call, passing Nothing as ProductID for a new
            ' product. On success ProductID takes the returned key. ProductNotes_Save,
            ' AdditionalDetails_Save and the grid refreshes all use ProductID, so for a new
            ' product this save must succeed first. Each IsChecked.Value needs its box to hold
            ' True or False.
            With _cfg.Fields

                '####################################
                '###
                '###   To save ALL controls at once from here <> Call the SaveScreen method
                '###

                '### CALL THE STORED PROCEDURE
                Dim saveReturnItem As ProcResult = RENNONOR.DataLayer.Product.Save(.ColourIDComboBox.SelectedValue, .IsActiveCheckBox.IsChecked.Value, .ProducerIDComboBox.SelectedValue, .ProductCategoryIDComboBox.SelectedValue, .ProductCodeTextBox.Value, .ProductID, .ProductNameTextBox.Value, .ProductStrengthTextBox.Value, .ProductSubCategoryIDComboBox.SelectedValue, .ProductTypeIDComboBox.SelectedValue, .ProductVolumeTextBox.Value, .ProductWeightTextBox.Value, .RegionIDComboBox.SelectedValue, .VATTypeIDComboBox.SelectedValue, .VintageTextBox.Value)

                '### CHECK THE RETURN VALUE
                If saveReturnItem.Success Then

                    '### SAVE SUCCESS
                    .ProductID = saveReturnItem.ReturnValue '### The Method returns the PRIMARY-KEY VALUE of the record saved.
                    ' IsDirty is one flag for the whole screen, so any section's successful save
                    ' clears it even if another section still has unsaved edits. On failure it is
                    ' left as it was. HasRowVersionValidation is copied from every result, success
                    ' or failure, so the last save decides it.
                    Me.IsDirty = False

                Else

                    '### LOG NON-FORM-VALIDATION ERROR
                    If saveReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(saveReturnItem)

                    '### SAVE FAILURE
                    MessageBoxHelper.ShowOK(saveReturnItem.UserErrorMessage())

                End If

                '### Set the HasRowVersionValidation flag which controls the addition of the Timestamp to the Dynamic SP calls.
                _cfg.HasRowVersionValidation = saveReturnItem.HasRowVersionValidation

                '### RETURN SUCCESSFUL STATUS
                Return saveReturnItem.Success

            End With
        End Function

        ''' <summary>
        ''' Saves the tasting notes and product flags against the current ProductID. Each flag's
        ''' IsChecked.Value needs the box to hold True or False. IsDirty and HasRowVersionValidation
        ''' follow the same rules as in Main_Save.
        ''' </summary>
        Public Function ProductNotes_Save() As Boolean

            With _cfg.Fields

                '####################################
                '###
                '###   To save ALL controls at once from here <> Call the SaveScreen method
                '###

                '### CALL THE STORED PROCEDURE
                Dim saveReturnItem As ProcResult = RENNONOR.DataLayer.Product_TastingNotes.Save(.LongTastingNoteTextBox.Value, .ProductID, .ShortTastingNoteTextBox.Value, .IsAgencyCheckBox.IsChecked.Value, .IsBiodynamicCheckBox.IsChecked.Value, .IsFineWineCheckBox.IsChecked.Value, .IsOrganicCheckBox.IsChecked.Value, .IsPendingCheckBox.IsChecked.Value, .IsSparklingCheckBox.IsChecked.Value, .IsVeganCheckBox.IsChecked.Value, .IsVegetarianCheckBox.IsChecked.Value, .IsVindiesCheckBox.IsChecked.Value, .IsWebAlwaysCheckBox.IsChecked.Value, .IsWebIfStockCheckBox.IsChecked.Value)

                '### CHECK THE RETURN VALUE
                If saveReturnItem.Success Then

                    '### SAVE SUCCESS
                    Me.IsDirty = False

                Else

                    '### LOG NON-FORM-VALIDATION ERROR
                    If saveReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(saveReturnItem)

                    '### SAVE FAILURE
                    MessageBoxHelper.ShowOK(saveReturnItem.UserErrorMessage())

                End If

                '### Set the HasRowVersionValidation flag which controls the addition of the Timestamp to the Dynamic SP calls.
                _cfg.HasRowVersionValidation = saveReturnItem.HasRowVersionValidation

                '### RETURN SUCCESSFUL STATUS
                Return saveReturnItem.Success

            End With
        End Function

        ''' <summary>
        ''' Saves bar codes, URL, lead time and the split-case and bottling flags against the
        ''' current ProductID. IsDirty and HasRowVersionValidation follow the same rules as in
        ''' Main_Save.
        ''' </summary>
        Public Function AdditionalDetails_Save() As Boolean

            With _cfg.Fields

                '####################################
                '###
                '###   To save ALL controls at once from here <> Call the SaveScreen method
                '###

                '### CALL THE STORED PROCEDURE
                Dim saveReturnItem As ProcResult = RENNONOR.DataLayer.Product_Additional.Save(.AllowSplitCaseTransferCheckBox.IsChecked.Value, .BarCodeCaseNoTextBox.Value, .BarCodeNoTextBox.Value, .DeliveryLeadTimeDaysTextBox.Value, .ProductID, .ProductURLTextBox.Value, .CanBeBottledCheckBox.IsChecked.Value)

                '### CHECK THE RETURN VALUE
                If saveReturnItem.Success Then

                    '### SAVE SUCCESS
                    Me.IsDirty = False

                Else

                    '### LOG NON-FORM-VALIDATION ERROR
                    If saveReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(saveReturnItem)

                    '### SAVE FAILURE
                    MessageBoxHelper.ShowOK(saveReturnItem.UserErrorMessage())

                End If

                '### Set the HasRowVersionValidation flag which controls the addition of the Timestamp to the Dynamic SP calls.
                _cfg.HasRowVersionValidation = saveReturnItem.HasRowVersionValidation

                '### RETURN SUCCESSFUL STATUS
                Return saveReturnItem.Success

            End With
        End Function

        ''' <summary>
        ''' Perform Save Data: NOT to be called via SaveScreen but only called via the MainForm.SaveControl on asynchronous Grid controls using BulkSave
        ''' </summary>
        Public Function ProductTagItemGrid_Save() As Boolean
            ' Sends the grid's pending deletes, then its inserts and updates, one call per row.
            ' Counts are reset only when the grid is dirty, so for a clean grid IsSuccess reflects
            ' whatever the counts last held. Failed rows are collected in ErrorData for
            ' Refresh_ProductTagItemGrid to merge back.
            With _cfg.Fields

                '### DOES THE GRID NEED SAVING
                If .ProductTagItemGrid.IsDirty Then

                    '### GRID DELETED ROWS
                    .ProductTagItemGrid.ResetCounts()
                    ' Deletes run first. A row flagged both deleted and changed is only deleted,
                    ' because the update pass below skips deleted rows. A Nothing IsDeleted counts
                    ' as not deleted. Each row is removed by ProductID plus ProductTagID.
                    For Each rowDeleted As DataRow In (From deletedRow As DataRow In .ProductTagItemGrid.Data Where deletedRow.Field(Of Boolean?)(Fields.ProductTagItemGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() = True Select deletedRow)

                        '### CALL THE STORED PROCEDURE
                        Dim deleteReturnItem As ProcResult = RENNONOR.DataLayer.ProductTagItem.Delete(rowDeleted.Field(Of Integer?)(ProductTagItem.Fields.PRODUCTID), rowDeleted.Field(Of Integer?)(ProductTagItem.Fields.PRODUCTTAGID))

                        '### CHECK THE RETURN VALUE
                        If Not deleteReturnItem.Success Then

                            '### LOG NON-FORM-VALIDATION ERROR
                            If deleteReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(deleteReturnItem)

                            '### SAVE FAILURE
                            rowDeleted.SetField(Fields.ProductTagItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, deleteReturnItem.UserErrorMessage())
                            ' The failure is written onto the grid row before the copy, so the
                            ' flag and message travel into ErrorData and reappear after the
                            ' refresh.
                            rowDeleted.SetField(Fields.ProductTagItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure as an empty copy of the
                            ' grid table's columns. When every row succeeds it stays Nothing, and
                            ' that tells the refresh there is nothing to merge.
                            If .ProductTagItemGrid.ErrorData Is Nothing Then .ProductTagItemGrid.ErrorData = .ProductTagItemGrid.Data.Clone
                            ' ImportRow copies the row, so later edits to the grid row do not
                            ' reach ErrorData.
                            .ProductTagItemGrid.ErrorData.ImportRow(rowDeleted)
                            ' ErrorCount and SuccessCount together decide IsSuccess below.
                            .ProductTagItemGrid.ErrorCount += 1

                        Else

                            '### SAVE SUCCESS
                            .ProductTagItemGrid.SuccessCount += 1

                        End If

                    Next rowDeleted

                    '### GRID INSERT OR UPDATE ROWS
                    For Each rowChanged As DataRow In (From changedRow As DataRow In .ProductTagItemGrid.Data Where (changedRow.Field(Of Boolean?)(Fields.ProductTagItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow.Field(Of Boolean?)(Fields.ProductTagItemGrid_Columns.COLUMN_ISDELETED.ColumnName)) Select changedRow)

                        '### CALL THE STORED PROCEDURE
                        Dim saveReturnItem As ProcResult = RENNONOR.DataLayer.ProductTagItem.Save(rowChanged.Field(Of Integer?)(ProductTagItem.Fields.PRODUCTID), rowChanged.Field(Of Integer?)(ProductTagItem.Fields.PRODUCTTAGID), rowChanged.Field(Of Integer?)(ProductTagItem.Fields.SORTORDER))

                        '### CHECK THE RETURN VALUE
                        If Not saveReturnItem.Success Then

                            '### LOG NON-FORM-VALIDATION ERROR
                            If saveReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(saveReturnItem)

                            '### SAVE FAILURE
                            rowChanged.SetField(Fields.ProductTagItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, saveReturnItem.UserErrorMessage())
                            ' Changed rows send ProductID, ProductTagID and SortOrder. A row whose
                            ' HasChanged is Nothing counts as unchanged and is skipped. A failure
                            ' is recorded the same way as a failed delete.
                            rowChanged.SetField(Fields.ProductTagItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ProductTagItemGrid.ErrorData Is Nothing Then .ProductTagItemGrid.ErrorData = .ProductTagItemGrid.Data.Clone
                            .ProductTagItemGrid.ErrorData.ImportRow(rowChanged)
                            .ProductTagItemGrid.ErrorCount += 1

                        Else

                            '### SAVE SUCCESS
                            .ProductTagItemGrid.SuccessCount += 1

                        End If

                    Next rowChanged

                End If

                ' Returned whether or not the grid was dirty.
                Return .ProductTagItemGrid.IsSuccess
            End With
        End Function

        ''' <summary>
        ''' Perform Save Data: NOT to be called via SaveScreen but only called via the MainForm.SaveControl on asynchronous Grid controls using BulkSave
        ''' </summary>
        Public Function ProductVarietyGrid_Save() As Boolean
            ' Same delete-then-save order and error collection as ProductTagItemGrid_Save. Rows
            ' are keyed by ProductID plus VarietyID, and the save call takes SortOrder before
            ' VarietyID.
            With _cfg.Fields

                '### DOES THE GRID NEED SAVING
                If .ProductVarietyGrid.IsDirty Then

                    '### GRID DELETED ROWS
                    .ProductVarietyGrid.ResetCounts()
                    ' Deletes run first, and a Nothing IsDeleted counts as not deleted. A row
                    ' flagged both deleted and changed is only deleted.
                    For Each rowDeleted As DataRow In (From deletedRow As DataRow In .ProductVarietyGrid.Data Where deletedRow.Field(Of Boolean?)(Fields.ProductVarietyGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() = True Select deletedRow)

                        '### CALL THE STORED PROCEDURE
                        Dim deleteReturnItem As ProcResult = RENNONOR.DataLayer.ProductVariety.Delete(rowDeleted.Field(Of Integer?)(ProductVariety.Fields.PRODUCTID), rowDeleted.Field(Of Integer?)(ProductVariety.Fields.VARIETYID))

                        '### CHECK THE RETURN VALUE
                        If Not deleteReturnItem.Success Then

                            '### LOG NON-FORM-VALIDATION ERROR
                            If deleteReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(deleteReturnItem)

                            '### SAVE FAILURE
                            rowDeleted.SetField(Fields.ProductVarietyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, deleteReturnItem.UserErrorMessage())
                            ' The failure is written onto the grid row before the copy, so the
                            ' flag and message come back after the refresh.
                            rowDeleted.SetField(Fields.ProductVarietyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Created on the first failure only; it stays Nothing when every row
                            ' succeeds.
                            If .ProductVarietyGrid.ErrorData Is Nothing Then .ProductVarietyGrid.ErrorData = .ProductVarietyGrid.Data.Clone
                            .ProductVarietyGrid.ErrorData.ImportRow(rowDeleted)
                            .ProductVarietyGrid.ErrorCount += 1

                        Else

                            '### SAVE SUCCESS
                            .ProductVarietyGrid.SuccessCount += 1

                        End If

                    Next rowDeleted

                    '### GRID INSERT OR UPDATE ROWS
                    For Each rowChanged As DataRow In (From changedRow As DataRow In .ProductVarietyGrid.Data Where (changedRow.Field(Of Boolean?)(Fields.ProductVarietyGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow.Field(Of Boolean?)(Fields.ProductVarietyGrid_Columns.COLUMN_ISDELETED.ColumnName)) Select changedRow)

                        '### CALL THE STORED PROCEDURE
                        Dim saveReturnItem As ProcResult = RENNONOR.DataLayer.ProductVariety.Save(rowChanged.Field(Of Integer?)(ProductVariety.Fields.PRODUCTID), rowChanged.Field(Of Integer?)(ProductVariety.Fields.SORTORDER), rowChanged.Field(Of Integer?)(ProductVariety.Fields.VARIETYID))

                        '### CHECK THE RETURN VALUE
                        If Not saveReturnItem.Success Then

                            '### LOG NON-FORM-VALIDATION ERROR
                            If saveReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(saveReturnItem)

                            '### SAVE FAILURE
                            rowChanged.SetField(Fields.ProductVarietyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, saveReturnItem.UserErrorMessage())
                            ' Same recording as a failed delete; the refresh merges the row back
                            ' by VarietyID.
                            rowChanged.SetField(Fields.ProductVarietyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .ProductVarietyGrid.ErrorData Is Nothing Then .ProductVarietyGrid.ErrorData = .ProductVarietyGrid.Data.Clone
                            .ProductVarietyGrid.ErrorData.ImportRow(rowChanged)
                            .ProductVarietyGrid.ErrorCount += 1

                        Else

                            '### SAVE SUCCESS
                            .ProductVarietyGrid.SuccessCount += 1

                        End If

                    Next rowChanged

                End If

                ' Returned whether or not the grid was dirty.
                Return .ProductVarietyGrid.IsSuccess
            End With
        End Function


#End Region '/ Save Data

#Region " Delete Item "

        ''' <summary>
        ''' Deletes the product by ProductID. On success it returns True with no message and without
        ''' touching IsDirty or the fields; nothing here closes or clears the screen. Failures other
        ''' than validation ones are logged, and every failure is shown to the user.
        ''' </summary>
        Public Function Delete() As Boolean
            With _cfg.Fields

                '### CALL THE STORED PROCEDURE
                Dim deleteReturnItem As ProcResult = RENNONOR.DataLayer.Product.Delete(.ProductID)

                '### CHECK THE RETURN VALUE
                If deleteReturnItem.Success Then

                    '### DELETE SUCCESS
                    Return True

                Else

                    '### LOG NON-FORM-VALIDATION ERROR
                    If deleteReturnItem.IsNotValidation Then MainForm.LogScreenProcResultError(deleteReturnItem)

                    '### DELETE FAILURE
                    MessageBoxHelper.ShowOK(deleteReturnItem.UserErrorMessage())
                    ' False leaves the screen and its values as they were, so the user can retry.
                    Return False

                End If
            End With
        End Function

#End Region '/ Delete Item

#End Region '/ Methods

    End Class

End Namespace
