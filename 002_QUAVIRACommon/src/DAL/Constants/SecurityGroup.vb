' Defines string constants whose values are readable labels such as "Stock Control" or "VAT
' Rates", so other code can refer to each label by a checked identifier instead of repeating the
' literal text. The values are compile-time constants, so other assemblies get the text copied in
' when they are built, and a change here reaches them only after they are rebuilt.
Namespace DAL.Constants

    ''' <summary>
    ''' As a module, its constants are shared and can be used without the module name wherever the
    ''' DAL.Constants namespace is imported.
    ''' </summary>
    Public Module SecurityGroup

        ''' <summary>
        ''' Each value keeps its exact spacing and capitals because the text itself is what callers
        ''' receive, so renaming a constant is harmless but editing a value changes the label
        ''' everywhere it is used.
        ''' </summary>
        Public Const ADDRESSES As String = "Addresses"
        Public Const ADMIN As String = "Admin"
        Public Const CLIENT_TYPES As String = "Client Types"
        Public Const CLIENTS As String = "Clients"
        Public Const COLOURS As String = "Colours"
        Public Const CONTACT_LOG As String = "Contact Log"
        Public Const CONTACTS As String = "Contacts"
        Public Const CURRENCIES As String = "Currencies"
        Public Const DELIVERIES As String = "Deliveries"
        Public Const DELIVERY_METHODS As String = "Delivery Methods"
        Public Const DEPOTS As String = "Depots"
        Public Const DISCONTINUE_STOCK As String = "Discontinue Stock"
        Public Const EXCISE_CODES As String = "Excise Codes"
        Public Const GEO_TREE As String = "Geo Tree"
        Public Const INVESTMENT_STOCK As String = "Investment Stock"
        Public Const PICK_LISTS As String = "Pick Lists"
        Public Const PRODUCERS As String = "Producers"
        Public Const PRODUCT_PRICES As String = "Product Prices"
        Public Const PRODUCT_SELECTION As String = "Product Selection"
        Public Const PRODUCT_TAGS As String = "Product Tags"
        Public Const PRODUCT_TYPES As String = "Product Types"
        Public Const PRODUCTS As String = "Products"
        Public Const PURCHASES As String = "Purchases"
        Public Const SAGE_EXPORT As String = "Sage Export"
        Public Const SALES_RECEIPT_DATE As String = "Sales Receipt Date"
        Public Const SALES As String = "Sales"
        Public Const STOCK_CONTROL As String = "Stock Control"
        Public Const STOCK_LOCATIONS As String = "Stock Locations"
        Public Const SUPPLIER_INVOICES As String = "Supplier Invoices"
        Public Const SUPPLIER_PRICES As String = "Supplier Prices"
        Public Const SUPPLIER_TYPES As String = "Supplier Types"
        Public Const SUPPLIERS As String = "Suppliers"
        Public Const SYSTEM As String = "System"
        Public Const TILL_RECONCILIATION As String = "Till Reconciliation"
        Public Const TITLES As String = "Titles"
        Public Const UNIVERSAL_FULL_ACCESS As String = "Universal Full Access"
        Public Const VAT_RATES As String = "VAT Rates"
        Public Const VAT_TYPES As String = "VAT Types"
        Public Const VARIETIES As String = "Varieties"
        Public Const WOOCOMMERCE_SYNC As String = "WooCommerce Sync"

    End Module

End Namespace
