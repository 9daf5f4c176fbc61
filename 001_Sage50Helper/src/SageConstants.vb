''' <summary>
''' Gathers the fixed strings the helper uses to reach and address accounting data: the service
''' endpoint, a workspace name, record type names, and field names for customers, suppliers,
''' transactions and four kinds of exported record, plus a numbered enum of those four kinds. Many
''' groups repeat the same text under different constant names, such as ACCOUNT_REF in six of them.
''' Changing one constant therefore leaves its look-alikes in the other groups untouched.
''' </summary>
Public Module SageConstants

    ''' <summary>
    ''' The net.tcp scheme addresses a service on the local machine at port 5000, so the service
    ''' must run on the same host unless this value changes. Being a Const, it is copied into any
    ''' assembly compiled against it, and that assembly must be rebuilt to pick up a new address.
    ''' </summary>
    Public Const API_ADDRESS As String = "net.tcp://localhost:5000/Sage50API"
    Public Const WORKSPACE_NAME As String = "Example"
    Public Const RECORD_TRANSACTIONPOST As String = "TransactionPost"
    Public Const RECORD_SPLITDATA As String = "SplitData"
    Public Const RECORD_HEADERDATA As String = "HeaderData"
    Public Const RECORD_SALES As String = "SalesRecord"
    Public Const RECORD_PURCHASE As String = "PurchaseRecord"
    ''' <summary>
    ''' NET_AMOUNT and FOREIGN_NET_AMOUNT have the same text as the like-named export constants
    ''' below. FIRST_SPLIT matches TRANSACTION_FIELD_FIRST_SPLIT, so either name gives an identical
    ''' string.
    ''' </summary>
    Public Const NET_AMOUNT As String = "NET_AMOUNT"
    Public Const FOREIGN_NET_AMOUNT As String = "FOREIGN_NET_AMOUNT"
    Public Const FIRST_SPLIT As String = "FIRST_SPLIT"

    ''' <summary>
    ''' Customer account fields, twenty-four in all. The supplier group below repeats every one of
    ''' them with the same text.
    ''' </summary>
    Public Const CUSTOMER_FIELD_ACCOUNT_REF As String = "ACCOUNT_REF"
    Public Const CUSTOMER_FIELD_ADDRESS_1 As String = "ADDRESS_1"
    Public Const CUSTOMER_FIELD_ADDRESS_2 As String = "ADDRESS_2"
    Public Const CUSTOMER_FIELD_ADDRESS_3 As String = "ADDRESS_3"
    Public Const CUSTOMER_FIELD_ADDRESS_4 As String = "ADDRESS_4"
    Public Const CUSTOMER_FIELD_ADDRESS_5 As String = "ADDRESS_5"
    Public Const CUSTOMER_FIELD_BANK_ACCOUNT_NAME As String = "BANK_ACCOUNT_NAME"
    Public Const CUSTOMER_FIELD_BANK_ACCOUNT_NUMBER As String = "BANK_ACCOUNT_NUMBER"
    Public Const CUSTOMER_FIELD_BANK_ADDRESS_1 As String = "BANK_ADDRESS_1"
    Public Const CUSTOMER_FIELD_BANK_NAME As String = "BANK_NAME"
    Public Const CUSTOMER_FIELD_BANK_SORT_CODE As String = "BANK_SORT_CODE"
    Public Const CUSTOMER_FIELD_CONTACT_NAME As String = "CONTACT_NAME"
    Public Const CUSTOMER_FIELD_COUNTRY_CODE As String = "COUNTRY_CODE"
    Public Const CUSTOMER_FIELD_CREDIT_LIMIT As String = "CREDIT_LIMIT"
    Public Const CUSTOMER_FIELD_CURRENCY As String = "CURRENCY"
    Public Const CUSTOMER_FIELD_DEF_NOM_CODE As String = "DEF_NOM_CODE"
    Public Const CUSTOMER_FIELD_DEF_TAX_CODE As String = "DEF_TAX_CODE"
    Public Const CUSTOMER_FIELD_DEPT_NUMBER As String = "DEPT_NUMBER"
    Public Const CUSTOMER_FIELD_FAX As String = "FAX"
    Public Const CUSTOMER_FIELD_NAME As String = "NAME"
    Public Const CUSTOMER_FIELD_TELEPHONE As String = "TELEPHONE"
    Public Const CUSTOMER_FIELD_TELEPHONE_2 As String = "TELEPHONE_2"
    Public Const CUSTOMER_FIELD_TERMS_AGREED_FLAG As String = "TERMS_AGREED_FLAG"
    Public Const CUSTOMER_FIELD_VAT_REG_NUMBER As String = "VAT_REG_NUMBER"

    ''' <summary>
    ''' Supplier fields: the customer list plus TERMS, which has no customer counterpart, so code
    ''' shared by both account kinds cannot look it up through a customer constant.
    ''' </summary>
    Public Const SUPPLIER_FIELD_ACCOUNT_REF As String = "ACCOUNT_REF"
    Public Const SUPPLIER_FIELD_ADDRESS_1 As String = "ADDRESS_1"
    Public Const SUPPLIER_FIELD_ADDRESS_2 As String = "ADDRESS_2"
    Public Const SUPPLIER_FIELD_ADDRESS_3 As String = "ADDRESS_3"
    Public Const SUPPLIER_FIELD_ADDRESS_4 As String = "ADDRESS_4"
    Public Const SUPPLIER_FIELD_ADDRESS_5 As String = "ADDRESS_5"
    Public Const SUPPLIER_FIELD_BANK_ACCOUNT_NAME As String = "BANK_ACCOUNT_NAME"
    Public Const SUPPLIER_FIELD_BANK_ACCOUNT_NUMBER As String = "BANK_ACCOUNT_NUMBER"
    Public Const SUPPLIER_FIELD_BANK_ADDRESS_1 As String = "BANK_ADDRESS_1"
    Public Const SUPPLIER_FIELD_BANK_NAME As String = "BANK_NAME"
    Public Const SUPPLIER_FIELD_BANK_SORT_CODE As String = "BANK_SORT_CODE"
    Public Const SUPPLIER_FIELD_CONTACT_NAME As String = "CONTACT_NAME"
    Public Const SUPPLIER_FIELD_COUNTRY_CODE As String = "COUNTRY_CODE"
    Public Const SUPPLIER_FIELD_CREDIT_LIMIT As String = "CREDIT_LIMIT"
    Public Const SUPPLIER_FIELD_CURRENCY As String = "CURRENCY"
    Public Const SUPPLIER_FIELD_DEF_NOM_CODE As String = "DEF_NOM_CODE"
    Public Const SUPPLIER_FIELD_DEF_TAX_CODE As String = "DEF_TAX_CODE"
    Public Const SUPPLIER_FIELD_DEPT_NUMBER As String = "DEPT_NUMBER"
    Public Const SUPPLIER_FIELD_FAX As String = "FAX"
    Public Const SUPPLIER_FIELD_NAME As String = "NAME"
    Public Const SUPPLIER_FIELD_TELEPHONE As String = "TELEPHONE"
    Public Const SUPPLIER_FIELD_TELEPHONE_2 As String = "TELEPHONE_2"
    Public Const SUPPLIER_FIELD_TERMS As String = "TERMS"
    Public Const SUPPLIER_FIELD_TERMS_AGREED_FLAG As String = "TERMS_AGREED_FLAG"
    Public Const SUPPLIER_FIELD_VAT_REG_NUMBER As String = "VAT_REG_NUMBER"

    ''' <summary>
    ''' Seven names, one for each property of SageAPIResult.Transaction. They pair TYPE with Type,
    ''' ACCOUNT_REF with AccountRef, INTERNAL_REF with InternalRef, INV_REF with InvRef, DETAILS
    ''' with Details, RECORDNUMBER with RecordNumber and FIRST_SPLIT with FirstSplit.
    ''' </summary>
    Public Const TRANSACTION_FIELD_TYPE As String = "TYPE"
    Public Const TRANSACTION_FIELD_ACCOUNT_REF As String = "ACCOUNT_REF"
    Public Const TRANSACTION_FIELD_INTERNAL_REF As String = "INTERNAL_REF"
    Public Const TRANSACTION_FIELD_INV_REF As String = "INV_REF"
    Public Const TRANSACTION_FIELD_DETAILS As String = "DETAILS"
    Public Const TRANSACTION_FIELD_RECORDNUMBER As String = "RECORDNUMBER"
    Public Const TRANSACTION_FIELD_FIRST_SPLIT As String = "FIRST_SPLIT"

    ''' <summary>
    ''' The values are explicit, so an integer held for a category keeps its meaning only while
    ''' these numbers stay fixed. For example, 2 always reads back as SupplierInvoice, and a new
    ''' member given 4 leaves the existing four intact.
    ''' </summary>
    Public Enum TransactionCategory
        SalesInvoice = 0
        ClientReceipt = 1
        SupplierInvoice = 2
        Journal = 3
    End Enum

    ''' <summary>
    ''' Contains various sales invoice fields
    ''' </summary>
    Public Const Sage_ExportSalesInvoice_ACCOUNT_REF As String = "ACCOUNT_REF"
    ''' <summary>
    ''' Sales invoice rows carry both DATE and SALEDATE. Unlike the other three export groups, they
    ''' have no ERRORTEXT or ISFAILED names.
    ''' </summary>
    Public Const Sage_ExportSalesInvoice_DATE As String = "DATE"
    Public Const Sage_ExportSalesInvoice_DEPT_NUMBER As String = "DEPT_NUMBER"
    Public Const Sage_ExportSalesInvoice_DETAILS As String = "DETAILS"
    Public Const Sage_ExportSalesInvoice_ID As String = "ID"
    Public Const Sage_ExportSalesInvoice_INTERNAL_REF As String = "INTERNAL_REF"
    Public Const Sage_ExportSalesInvoice_INV_REF As String = "INV_REF"
    Public Const Sage_ExportSalesInvoice_NET_AMOUNT As String = "NET_AMOUNT"
    Public Const Sage_ExportSalesInvoice_NOMINAL_CODE As String = "NOMINAL_CODE"
    Public Const Sage_ExportSalesInvoice_SALEDATE As String = "SALEDATE"
    Public Const Sage_ExportSalesInvoice_TAX_AMOUNT As String = "TAX_AMOUNT"
    Public Const Sage_ExportSalesInvoice_TAX_CODE As String = "TAX_CODE"
    Public Const Sage_ExportSalesInvoice_TYPE As String = "TYPE"

    '''<Summary>
    ''' Contains fields for client receipts that will be sent.
    ''' </Summary>
    Public Const Sage_ExportClientReceipt_ACCOUNT_REF As String = "ACCOUNT_REF"
    ''' <summary>
    ''' Receipts name a BANK_CODE and a RECEIPTDATE beside DATE, and list TAX_CODE but no tax
    ''' amount. ERRORTEXT and ISFAILED here have the same text as in the supplier invoice and
    ''' journal groups.
    ''' </summary>
    Public Const Sage_ExportClientReceipt_BANK_CODE As String = "BANK_CODE"
    Public Const Sage_ExportClientReceipt_DATE As String = "DATE"
    Public Const Sage_ExportClientReceipt_DEPT_NUMBER As String = "DEPT_NUMBER"
    Public Const Sage_ExportClientReceipt_DETAILS As String = "DETAILS"
    Public Const Sage_ExportClientReceipt_ERRORTEXT As String = "ERRORTEXT"
    Public Const Sage_ExportClientReceipt_ID As String = "ID"
    Public Const Sage_ExportClientReceipt_INTERNAL_REF As String = "INTERNAL_REF"
    Public Const Sage_ExportClientReceipt_INV_REF As String = "INV_REF"
    Public Const Sage_ExportClientReceipt_ISFAILED As String = "ISFAILED"
    Public Const Sage_ExportClientReceipt_NET_AMOUNT As String = "NET_AMOUNT"
    Public Const Sage_ExportClientReceipt_NOMINAL_CODE As String = "NOMINAL_CODE"
    Public Const Sage_ExportClientReceipt_RECEIPTDATE As String = "RECEIPTDATE"
    Public Const Sage_ExportClientReceipt_TAX_CODE As String = "TAX_CODE"
    Public Const Sage_ExportClientReceipt_TYPE As String = "TYPE"

    ''' <summary>
    ''' Contains fields for supplier invoices that will be sent.
    ''' </summary>
    Public Const Sage_ExportSupplierInvoice_ACCOUNT_REF As String = "ACCOUNT_REF"
    Public Const Sage_ExportSupplierInvoice_CURRENCY As String = "CURRENCY"
    Public Const Sage_ExportSupplierInvoice_DATE As String = "DATE"
    Public Const Sage_ExportSupplierInvoice_DETAILS As String = "DETAILS"
    Public Const Sage_ExportSupplierInvoice_ERRORTEXT As String = "ERRORTEXT"
    ''' <summary>
    ''' Supplier invoices are the only export group with currency fields. CURRENCY, FOREIGN_RATE and
    ''' foreign net and tax amounts sit beside the plain NET_AMOUNT and TAX_AMOUNT, and the group
    ''' has no INTERNAL_REF or DEPT_NUMBER.
    ''' </summary>
    Public Const Sage_ExportSupplierInvoice_FOREIGN_NET_AMOUNT As String = "FOREIGN_NET_AMOUNT"
    Public Const Sage_ExportSupplierInvoice_FOREIGN_RATE As String = "FOREIGN_RATE"
    Public Const Sage_ExportSupplierInvoice_FOREIGN_TAX_AMOUNT As String = "FOREIGN_TAX_AMOUNT"
    Public Const Sage_ExportSupplierInvoice_ID As String = "ID"
    Public Const Sage_ExportSupplierInvoice_INV_REF As String = "INV_REF"
    Public Const Sage_ExportSupplierInvoice_INVOICEDATE As String = "INVOICEDATE"
    Public Const Sage_ExportSupplierInvoice_ISFAILED As String = "ISFAILED"
    Public Const Sage_ExportSupplierInvoice_NET_AMOUNT As String = "NET_AMOUNT"
    Public Const Sage_ExportSupplierInvoice_NOMINAL_CODE As String = "NOMINAL_CODE"
    Public Const Sage_ExportSupplierInvoice_TAX_AMOUNT As String = "TAX_AMOUNT"
    Public Const Sage_ExportSupplierInvoice_TAX_CODE As String = "TAX_CODE"
    Public Const Sage_ExportSupplierInvoice_TYPE As String = "TYPE"

    ''' <summary>
    ''' Contains fields for Journals that will be sent.
    ''' </summary>
    Public Const Sage_ExportJournal_BANK_CODE As String = "BANK_CODE"
    Public Const Sage_ExportJournal_DATE As String = "DATE"
    Public Const Sage_ExportJournal_DETAILS As String = "DETAILS"
    Public Const Sage_ExportJournal_ERRORTEXT As String = "ERRORTEXT"
    Public Const Sage_ExportJournal_ID As String = "ID"
    Public Const Sage_ExportJournal_INV_REF As String = "INV_REF"
    Public Const Sage_ExportJournal_ISFAILED As String = "ISFAILED"
    Public Const Sage_ExportJournal_JOURNALDATE As String = "JOURNALDATE"
    Public Const Sage_ExportJournal_NET_AMOUNT As String = "NET_AMOUNT"
    Public Const Sage_ExportJournal_NOMINAL_CODE As String = "NOMINAL_CODE"
    Public Const Sage_ExportJournal_POSTED_DATE As String = "POSTED_DATE"
    Public Const Sage_ExportJournal_TAX_AMOUNT As String = "TAX_AMOUNT"
    Public Const Sage_ExportJournal_TAX_CODE As String = "TAX_CODE"
    Public Const Sage_ExportJournal_TYPE As String = "TYPE"
End Module
