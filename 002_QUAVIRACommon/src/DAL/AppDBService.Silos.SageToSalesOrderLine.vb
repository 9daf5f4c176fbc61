' Builds and caches one silo API object per data area, covering the Sage50 export, import and
' populate silos and the sales order and sales order line silos, and hands it out through a
' read-only property of AppDBService. Each accessor reads its private WithEvents field and
' constructs the API from DBConnection.AppDbCredentials only while that field is Nothing. It then
' sets a matching IsInstantiated flag and returns the cached object. Most areas also expose that
' flag through a read-only property that never triggers construction. No accessor here calls
' another, so they can be read in any order, and the shown code only ever moves a flag to True.
#Region " Imports "

Imports System.Data.SqlClient

Imports QUAVIRA.Cim
Imports QUAVIRA.Cim.Interfaces
Imports QUAVIRA.Constants
Imports QUAVIRA.Data
Imports QUAVIRA.Data.Interfaces
Imports QUAVIRA.Sage50
Imports QUAVIRA.UK.VAT
Imports QUAVIRA.Results
Imports QUAVIRA.Threading
Imports QUAVIRA.Transactions
Imports QUAVIRA.Validators

Imports QUAVIRA.Validate

Imports QUAVIRA.Data.Utility

#End Region

Namespace DAL
Partial Public Class AppDBService

#Region " Silo Instances "

#Region " Reporting "

#Region " Sage50 "

#Region " Sage_ExportClientReceipt "

    ''' <summary>
    ''' Holds the single export-client-receipt API handed out below; it stays Nothing until the
    ''' first read, and WithEvents lets members of this class bind to its events with Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents _sage_ExportClientReceipt As QUAVIRA.Common.DAL.Silos.Sage_ExportClientReceipt.API
    ''' <summary>
    ''' Every read after the first returns the same object, so any state kept inside that API is
    ''' shared by all callers of this AppDBService instance.
    ''' </summary>
    Public ReadOnly Property Sage_ExportClientReceipt As QUAVIRA.Common.DAL.Silos.Sage_ExportClientReceipt.API
        Get
            ' The Nothing test makes construction happen once per AppDBService: the first read
            ' builds the object, and later reads skip to the flag and return.
            If _sage_ExportClientReceipt Is Nothing Then
                ' The credentials are taken at the moment of first construction, so
                ' DBConnection.AppDbCredentials must already hold the intended values, because
                ' later reads reuse this object instead of building a fresh one.
                _sage_ExportClientReceipt = New QUAVIRA.Common.DAL.Silos.Sage_ExportClientReceipt.API(DBConnection.AppDbCredentials)
            End If
            ' Set on every read, not only when the object is created, so it marks that the
            ' accessor was used at least once; nothing in this code sets it back to False.
            _sage_ExportClientReceipt_IsInstantiated = True
            ' Returns the field itself, so two reads give the same reference and events wired
            ' through WithEvents keep arriving from that one object.
            Return _sage_ExportClientReceipt
        End Get
    End Property

#End Region

#Region " Sage_ExportCustomer "

    ''' <summary>
    ''' Cached customer export API; because it is assigned only while Nothing, WithEvents attaches
    ''' any Handles-based handlers once and never has to move them to a replacement object.
    ''' </summary>
    Private WithEvents _sage_ExportCustomer As QUAVIRA.Common.DAL.Silos.Sage_ExportCustomer.API
    ''' <summary>
    ''' Reads the flag directly, so checking it never constructs the customer export silo; it stays
    ''' False until Sage_ExportCustomer has been read at least once.
    ''' </summary>
    Public ReadOnly Property Sage_ExportCustomer_IsInstantiated As Boolean
        Get
            Return _sage_ExportCustomer_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ExportCustomer As QUAVIRA.Common.DAL.Silos.Sage_ExportCustomer.API
        Get
            ' Lazy creation means an AppDBService that never touches customer export never opens
            ' or configures anything for it.
            If _sage_ExportCustomer Is Nothing Then
                _sage_ExportCustomer = New QUAVIRA.Common.DAL.Silos.Sage_ExportCustomer.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set after the branch, so it becomes True even when the object already
            ' existed.
            _sage_ExportCustomer_IsInstantiated = True
            Return _sage_ExportCustomer
        End Get
    End Property

#End Region

#Region " Sage_ExportErrorClientReceipt "

    ''' <summary>
    ''' Cached API for the export-error client-receipt silo, created on demand by the property
    ''' below.
    ''' </summary>
    Private WithEvents _sage_ExportErrorClientReceipt As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorClientReceipt.API
    ''' <summary>
    ''' Lets callers test whether Sage_ExportErrorClientReceipt was ever read without causing it to
    ''' be built.
    ''' </summary>
    Public ReadOnly Property Sage_ExportErrorClientReceipt_IsInstantiated As Boolean
        Get
            Return _sage_ExportErrorClientReceipt_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ExportErrorClientReceipt As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorClientReceipt.API
        Get
            ' For example, on the first read the field is Nothing, so one API is built, the flag
            ' becomes True and that object is returned; on the second read the field is set,
            ' construction is skipped, the flag is set True again and the same reference comes
            ' back.
            If _sage_ExportErrorClientReceipt Is Nothing Then
                _sage_ExportErrorClientReceipt = New QUAVIRA.Common.DAL.Silos.Sage_ExportErrorClientReceipt.API(DBConnection.AppDbCredentials)
            End If
            _sage_ExportErrorClientReceipt_IsInstantiated = True
            Return _sage_ExportErrorClientReceipt
        End Get
    End Property

#End Region

#Region " Sage_ExportErrorCustomer "

    ''' <summary>
    ''' Cached export-error customer API, shared by every caller of this AppDBService instance.
    ''' </summary>
    Private WithEvents _sage_ExportErrorCustomer As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorCustomer.API
    Public ReadOnly Property Sage_ExportErrorCustomer_IsInstantiated As Boolean
        Get
            Return _sage_ExportErrorCustomer_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern: build from AppDbCredentials on first read, then hand back the stored
    ''' instance.
    ''' </summary>
    Public ReadOnly Property Sage_ExportErrorCustomer As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorCustomer.API
        Get
            If _sage_ExportErrorCustomer Is Nothing Then
                _sage_ExportErrorCustomer = New QUAVIRA.Common.DAL.Silos.Sage_ExportErrorCustomer.API(DBConnection.AppDbCredentials)
            End If
            ' Flag assignment is idempotent; repeated reads leave it True.
            _sage_ExportErrorCustomer_IsInstantiated = True
            Return _sage_ExportErrorCustomer
        End Get
    End Property

#End Region

#Region " Sage_ExportErrorJournal "

    ''' <summary>
    ''' Cached export-error journal API; remains Nothing until Sage_ExportErrorJournal is read.
    ''' </summary>
    Private WithEvents _sage_ExportErrorJournal As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorJournal.API
    ''' <summary>
    ''' A False value here means the journal error silo has not been created through this property.
    ''' </summary>
    Public ReadOnly Property Sage_ExportErrorJournal_IsInstantiated As Boolean
        Get
            Return _sage_ExportErrorJournal_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ExportErrorJournal As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorJournal.API
        Get
            ' Only a Nothing field leads to construction, so replacing the cached object would
            ' require assigning the field directly.
            If _sage_ExportErrorJournal Is Nothing Then
                _sage_ExportErrorJournal = New QUAVIRA.Common.DAL.Silos.Sage_ExportErrorJournal.API(DBConnection.AppDbCredentials)
            End If
            _sage_ExportErrorJournal_IsInstantiated = True
            Return _sage_ExportErrorJournal
        End Get
    End Property

#End Region

#Region " Sage_ExportErrorSalesInvoice "

    ''' <summary>
    ''' Cached export-error sales invoice API, exposed through the accessor below.
    ''' </summary>
    Private WithEvents _sage_ExportErrorSalesInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSalesInvoice.API
    Public ReadOnly Property Sage_ExportErrorSalesInvoice_IsInstantiated As Boolean
        Get
            Return _sage_ExportErrorSalesInvoice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ExportErrorSalesInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSalesInvoice.API
        Get
            ' The check and the assignment are separate steps with no lock around them in this
            ' code.
            If _sage_ExportErrorSalesInvoice Is Nothing Then
                _sage_ExportErrorSalesInvoice = New QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSalesInvoice.API(DBConnection.AppDbCredentials)
            End If
            ' Marks the sales invoice error silo as used; the companion flag property reads this
            ' value.
            _sage_ExportErrorSalesInvoice_IsInstantiated = True
            Return _sage_ExportErrorSalesInvoice
        End Get
    End Property

#End Region

#Region " Sage_ExportErrorSupplier "

    ''' <summary>
    ''' Cached export-error supplier API.
    ''' </summary>
    Private WithEvents _sage_ExportErrorSupplier As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSupplier.API
    Public ReadOnly Property Sage_ExportErrorSupplier_IsInstantiated As Boolean
        Get
            Return _sage_ExportErrorSupplier_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' First read constructs with the application database credentials; later reads return the
    ''' stored object unchanged.
    ''' </summary>
    Public ReadOnly Property Sage_ExportErrorSupplier As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSupplier.API
        Get
            If _sage_ExportErrorSupplier Is Nothing Then
                _sage_ExportErrorSupplier = New QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSupplier.API(DBConnection.AppDbCredentials)
            End If
            _sage_ExportErrorSupplier_IsInstantiated = True
            Return _sage_ExportErrorSupplier
        End Get
    End Property

#End Region

#Region " Sage_ExportErrorSupplierInvoice "

    ''' <summary>
    ''' Cached export-error supplier invoice API; WithEvents makes its events available to Handles
    ''' clauses in this class.
    ''' </summary>
    Private WithEvents _sage_ExportErrorSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSupplierInvoice.API
    ''' <summary>
    ''' Safe to read before first use of the silo because it only returns the flag.
    ''' </summary>
    Public ReadOnly Property Sage_ExportErrorSupplierInvoice_IsInstantiated As Boolean
        Get
            Return _sage_ExportErrorSupplierInvoice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ExportErrorSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSupplierInvoice.API
        Get
            If _sage_ExportErrorSupplierInvoice Is Nothing Then
                ' Construction receives DBConnection.AppDbCredentials as its only argument, as
                ' every silo in this class does.
                _sage_ExportErrorSupplierInvoice = New QUAVIRA.Common.DAL.Silos.Sage_ExportErrorSupplierInvoice.API(DBConnection.AppDbCredentials)
            End If
            _sage_ExportErrorSupplierInvoice_IsInstantiated = True
            Return _sage_ExportErrorSupplierInvoice
        End Get
    End Property

#End Region

#Region " Sage_ExportJournal "

    ''' <summary>
    ''' Cached journal export API.
    ''' </summary>
    Private WithEvents _sage_ExportJournal As QUAVIRA.Common.DAL.Silos.Sage_ExportJournal.API
    Public ReadOnly Property Sage_ExportJournal_IsInstantiated As Boolean
        Get
            Return _sage_ExportJournal_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the one journal export object for this AppDBService, creating it if this is the
    ''' first read.
    ''' </summary>
    Public ReadOnly Property Sage_ExportJournal As QUAVIRA.Common.DAL.Silos.Sage_ExportJournal.API
        Get
            ' Skips construction whenever the field is already set.
            If _sage_ExportJournal Is Nothing Then
                _sage_ExportJournal = New QUAVIRA.Common.DAL.Silos.Sage_ExportJournal.API(DBConnection.AppDbCredentials)
            End If
            _sage_ExportJournal_IsInstantiated = True
            Return _sage_ExportJournal
        End Get
    End Property

#End Region

#Region " Sage_ExportSalesInvoice "

    ''' <summary>
    ''' Cached sales invoice export API.
    ''' </summary>
    Private WithEvents _sage_ExportSalesInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportSalesInvoice.API
    ''' <summary>
    ''' Reports whether Sage_ExportSalesInvoice has been read, without constructing it.
    ''' </summary>
    Public ReadOnly Property Sage_ExportSalesInvoice_IsInstantiated As Boolean
        Get
            Return _sage_ExportSalesInvoice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ExportSalesInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportSalesInvoice.API
        Get
            If _sage_ExportSalesInvoice Is Nothing Then
                _sage_ExportSalesInvoice = New QUAVIRA.Common.DAL.Silos.Sage_ExportSalesInvoice.API(DBConnection.AppDbCredentials)
            End If
            ' True after the first read and on every read after it.
            _sage_ExportSalesInvoice_IsInstantiated = True
            Return _sage_ExportSalesInvoice
        End Get
    End Property

#End Region

#Region " Sage_ExportSupplier "

    ''' <summary>
    ''' Cached supplier export API.
    ''' </summary>
    Private WithEvents _sage_ExportSupplier As QUAVIRA.Common.DAL.Silos.Sage_ExportSupplier.API
    Public ReadOnly Property Sage_ExportSupplier_IsInstantiated As Boolean
        Get
            Return _sage_ExportSupplier_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built on first read; the same instance serves all later callers.
    ''' </summary>
    Public ReadOnly Property Sage_ExportSupplier As QUAVIRA.Common.DAL.Silos.Sage_ExportSupplier.API
        Get
            If _sage_ExportSupplier Is Nothing Then
                _sage_ExportSupplier = New QUAVIRA.Common.DAL.Silos.Sage_ExportSupplier.API(DBConnection.AppDbCredentials)
            End If
            _sage_ExportSupplier_IsInstantiated = True
            Return _sage_ExportSupplier
        End Get
    End Property

#End Region

#Region " Sage_ExportSupplierInvoice "

    ''' <summary>
    ''' Cached supplier invoice export API.
    ''' </summary>
    Private WithEvents _sage_ExportSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportSupplierInvoice.API
    Public ReadOnly Property Sage_ExportSupplierInvoice_IsInstantiated As Boolean
        Get
            Return _sage_ExportSupplierInvoice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ExportSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_ExportSupplierInvoice.API
        Get
            ' A non-Nothing field means an earlier read already built the object with the
            ' credentials current at that time.
            If _sage_ExportSupplierInvoice Is Nothing Then
                _sage_ExportSupplierInvoice = New QUAVIRA.Common.DAL.Silos.Sage_ExportSupplierInvoice.API(DBConnection.AppDbCredentials)
            End If
            _sage_ExportSupplierInvoice_IsInstantiated = True
            Return _sage_ExportSupplierInvoice
        End Get
    End Property

#End Region

#Region " Sage_ImportClearTables "

    ''' <summary>
    ''' Cached API for the Sage_ImportClearTables silo.
    ''' </summary>
    Private WithEvents _sage_ImportClearTables As QUAVIRA.Common.DAL.Silos.Sage_ImportClearTables.API
    Public ReadOnly Property Sage_ImportClearTables_IsInstantiated As Boolean
        Get
            Return _sage_ImportClearTables_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading this property has no effect beyond building or returning the API object; whatever
    ''' that silo does happens only when its own members are called.
    ''' </summary>
    Public ReadOnly Property Sage_ImportClearTables As QUAVIRA.Common.DAL.Silos.Sage_ImportClearTables.API
        Get
            If _sage_ImportClearTables Is Nothing Then
                _sage_ImportClearTables = New QUAVIRA.Common.DAL.Silos.Sage_ImportClearTables.API(DBConnection.AppDbCredentials)
            End If
            ' The flag becomes True as soon as the property is read, even if none of the API's
            ' members are then called.
            _sage_ImportClearTables_IsInstantiated = True
            Return _sage_ImportClearTables
        End Get
    End Property

#End Region

#Region " Sage_ImportCustomer "

    ''' <summary>
    ''' Cached customer import API.
    ''' </summary>
    Private WithEvents _sage_ImportCustomer As QUAVIRA.Common.DAL.Silos.Sage_ImportCustomer.API
    Public ReadOnly Property Sage_ImportCustomer_IsInstantiated As Boolean
        Get
            Return _sage_ImportCustomer_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built from AppDbCredentials when first read, then reused.
    ''' </summary>
    Public ReadOnly Property Sage_ImportCustomer As QUAVIRA.Common.DAL.Silos.Sage_ImportCustomer.API
        Get
            If _sage_ImportCustomer Is Nothing Then
                _sage_ImportCustomer = New QUAVIRA.Common.DAL.Silos.Sage_ImportCustomer.API(DBConnection.AppDbCredentials)
            End If
            _sage_ImportCustomer_IsInstantiated = True
            Return _sage_ImportCustomer
        End Get
    End Property

#End Region

#Region " Sage_ImportSupplier "

    ''' <summary>
    ''' Cached supplier import API.
    ''' </summary>
    Private WithEvents _sage_ImportSupplier As QUAVIRA.Common.DAL.Silos.Sage_ImportSupplier.API
    ''' <summary>
    ''' Reading this flag never triggers creation of the supplier import silo.
    ''' </summary>
    Public ReadOnly Property Sage_ImportSupplier_IsInstantiated As Boolean
        Get
            Return _sage_ImportSupplier_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ImportSupplier As QUAVIRA.Common.DAL.Silos.Sage_ImportSupplier.API
        Get
            If _sage_ImportSupplier Is Nothing Then
                _sage_ImportSupplier = New QUAVIRA.Common.DAL.Silos.Sage_ImportSupplier.API(DBConnection.AppDbCredentials)
            End If
            _sage_ImportSupplier_IsInstantiated = True
            Return _sage_ImportSupplier
        End Get
    End Property

#End Region

#Region " Sage_ImportTransaction "

    ''' <summary>
    ''' Cached transaction import API.
    ''' </summary>
    Private WithEvents _sage_ImportTransaction As QUAVIRA.Common.DAL.Silos.Sage_ImportTransaction.API
    Public ReadOnly Property Sage_ImportTransaction_IsInstantiated As Boolean
        Get
            Return _sage_ImportTransaction_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_ImportTransaction As QUAVIRA.Common.DAL.Silos.Sage_ImportTransaction.API
        Get
            ' Construction happens only on the first read; a second read goes straight to the flag
            ' and return.
            If _sage_ImportTransaction Is Nothing Then
                _sage_ImportTransaction = New QUAVIRA.Common.DAL.Silos.Sage_ImportTransaction.API(DBConnection.AppDbCredentials)
            End If
            _sage_ImportTransaction_IsInstantiated = True
            Return _sage_ImportTransaction
        End Get
    End Property

#End Region

#Region " Sage_PopulateExportClientReceipt "

    ''' <summary>
    ''' Cached API for the populate-export client-receipt silo.
    ''' </summary>
    Private WithEvents _sage_PopulateExportClientReceipt As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportClientReceipt.API
    Public ReadOnly Property Sage_PopulateExportClientReceipt_IsInstantiated As Boolean
        Get
            Return _sage_PopulateExportClientReceipt_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared instance, creating it from AppDbCredentials if the field is still
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Sage_PopulateExportClientReceipt As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportClientReceipt.API
        Get
            If _sage_PopulateExportClientReceipt Is Nothing Then
                _sage_PopulateExportClientReceipt = New QUAVIRA.Common.DAL.Silos.Sage_PopulateExportClientReceipt.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateExportClientReceipt_IsInstantiated = True
            Return _sage_PopulateExportClientReceipt
        End Get
    End Property

#End Region

#Region " Sage_PopulateExportCustomer "

    ''' <summary>
    ''' Cached populate-export customer API.
    ''' </summary>
    Private WithEvents _sage_PopulateExportCustomer As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportCustomer.API
    Public ReadOnly Property Sage_PopulateExportCustomer_IsInstantiated As Boolean
        Get
            Return _sage_PopulateExportCustomer_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Each AppDBService instance owns its own cached copy, so two services never share this object
    ''' through this field.
    ''' </summary>
    Public ReadOnly Property Sage_PopulateExportCustomer As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportCustomer.API
        Get
            If _sage_PopulateExportCustomer Is Nothing Then
                _sage_PopulateExportCustomer = New QUAVIRA.Common.DAL.Silos.Sage_PopulateExportCustomer.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateExportCustomer_IsInstantiated = True
            Return _sage_PopulateExportCustomer
        End Get
    End Property

#End Region

#Region " Sage_PopulateExportJournal "

    ''' <summary>
    ''' Cached populate-export journal API.
    ''' </summary>
    Private WithEvents _sage_PopulateExportJournal As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportJournal.API
    Public ReadOnly Property Sage_PopulateExportJournal_IsInstantiated As Boolean
        Get
            Return _sage_PopulateExportJournal_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_PopulateExportJournal As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportJournal.API
        Get
            ' Lazy check; no work is done for this silo until this property is first read.
            If _sage_PopulateExportJournal Is Nothing Then
                _sage_PopulateExportJournal = New QUAVIRA.Common.DAL.Silos.Sage_PopulateExportJournal.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateExportJournal_IsInstantiated = True
            Return _sage_PopulateExportJournal
        End Get
    End Property

#End Region

#Region " Sage_PopulateExportSalesInvoice "

    ''' <summary>
    ''' Cached populate-export sales invoice API.
    ''' </summary>
    Private WithEvents _sage_PopulateExportSalesInvoice As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSalesInvoice.API
    Public ReadOnly Property Sage_PopulateExportSalesInvoice_IsInstantiated As Boolean
        Get
            Return _sage_PopulateExportSalesInvoice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_PopulateExportSalesInvoice As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSalesInvoice.API
        Get
            If _sage_PopulateExportSalesInvoice Is Nothing Then
                _sage_PopulateExportSalesInvoice = New QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSalesInvoice.API(DBConnection.AppDbCredentials)
            End If
            ' Marks the silo as used on every read.
            _sage_PopulateExportSalesInvoice_IsInstantiated = True
            Return _sage_PopulateExportSalesInvoice
        End Get
    End Property

#End Region

#Region " Sage_PopulateExportSupplier "

    ''' <summary>
    ''' Cached populate-export supplier API.
    ''' </summary>
    Private WithEvents _sage_PopulateExportSupplier As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSupplier.API
    Public ReadOnly Property Sage_PopulateExportSupplier_IsInstantiated As Boolean
        Get
            Return _sage_PopulateExportSupplier_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' First read builds the object and later reads return it.
    ''' </summary>
    Public ReadOnly Property Sage_PopulateExportSupplier As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSupplier.API
        Get
            If _sage_PopulateExportSupplier Is Nothing Then
                _sage_PopulateExportSupplier = New QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSupplier.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateExportSupplier_IsInstantiated = True
            Return _sage_PopulateExportSupplier
        End Get
    End Property

#End Region

#Region " Sage_PopulateExportSupplierInvoice "

    ''' <summary>
    ''' Cached populate-export supplier invoice API.
    ''' </summary>
    Private WithEvents _sage_PopulateExportSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSupplierInvoice.API
    ''' <summary>
    ''' False until Sage_PopulateExportSupplierInvoice is read at least once.
    ''' </summary>
    Public ReadOnly Property Sage_PopulateExportSupplierInvoice_IsInstantiated As Boolean
        Get
            Return _sage_PopulateExportSupplierInvoice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_PopulateExportSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSupplierInvoice.API
        Get
            If _sage_PopulateExportSupplierInvoice Is Nothing Then
                _sage_PopulateExportSupplierInvoice = New QUAVIRA.Common.DAL.Silos.Sage_PopulateExportSupplierInvoice.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateExportSupplierInvoice_IsInstantiated = True
            Return _sage_PopulateExportSupplierInvoice
        End Get
    End Property

#End Region

#Region " Sage_PopulateImportCustomer "

    ''' <summary>
    ''' Cached populate-import customer API.
    ''' </summary>
    Private WithEvents _sage_PopulateImportCustomer As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportCustomer.API
    Public ReadOnly Property Sage_PopulateImportCustomer_IsInstantiated As Boolean
        Get
            Return _sage_PopulateImportCustomer_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_PopulateImportCustomer As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportCustomer.API
        Get
            ' Construct-once guard shared by every accessor in this class.
            If _sage_PopulateImportCustomer Is Nothing Then
                _sage_PopulateImportCustomer = New QUAVIRA.Common.DAL.Silos.Sage_PopulateImportCustomer.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateImportCustomer_IsInstantiated = True
            Return _sage_PopulateImportCustomer
        End Get
    End Property

#End Region

#Region " Sage_PopulateImportJournal "

    ''' <summary>
    ''' Cached populate-import journal API.
    ''' </summary>
    Private WithEvents _sage_PopulateImportJournal As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportJournal.API
    Public ReadOnly Property Sage_PopulateImportJournal_IsInstantiated As Boolean
        Get
            Return _sage_PopulateImportJournal_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the single journal import-populate object held by this service.
    ''' </summary>
    Public ReadOnly Property Sage_PopulateImportJournal As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportJournal.API
        Get
            If _sage_PopulateImportJournal Is Nothing Then
                _sage_PopulateImportJournal = New QUAVIRA.Common.DAL.Silos.Sage_PopulateImportJournal.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateImportJournal_IsInstantiated = True
            Return _sage_PopulateImportJournal
        End Get
    End Property

#End Region

#Region " Sage_PopulateImportSupplier "

    ''' <summary>
    ''' Cached populate-import supplier API.
    ''' </summary>
    Private WithEvents _sage_PopulateImportSupplier As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportSupplier.API
    Public ReadOnly Property Sage_PopulateImportSupplier_IsInstantiated As Boolean
        Get
            Return _sage_PopulateImportSupplier_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_PopulateImportSupplier As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportSupplier.API
        Get
            ' The object is created here only; no other member in this code assigns the field.
            If _sage_PopulateImportSupplier Is Nothing Then
                _sage_PopulateImportSupplier = New QUAVIRA.Common.DAL.Silos.Sage_PopulateImportSupplier.API(DBConnection.AppDbCredentials)
            End If
            _sage_PopulateImportSupplier_IsInstantiated = True
            Return _sage_PopulateImportSupplier
        End Get
    End Property

#End Region

#Region " Sage_PopulateImportSupplierInvoice "

    ''' <summary>
    ''' Cached populate-import supplier invoice API.
    ''' </summary>
    Private WithEvents _sage_PopulateImportSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportSupplierInvoice.API
    Public ReadOnly Property Sage_PopulateImportSupplierInvoice_IsInstantiated As Boolean
        Get
            Return _sage_PopulateImportSupplierInvoice_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Sage_PopulateImportSupplierInvoice As QUAVIRA.Common.DAL.Silos.Sage_PopulateImportSupplierInvoice.API
        Get
            If _sage_PopulateImportSupplierInvoice Is Nothing Then
                _sage_PopulateImportSupplierInvoice = New QUAVIRA.Common.DAL.Silos.Sage_PopulateImportSupplierInvoice.API(DBConnection.AppDbCredentials)
            End If
            ' Records that this silo has been reached through its accessor.
            _sage_PopulateImportSupplierInvoice_IsInstantiated = True
            Return _sage_PopulateImportSupplierInvoice
        End Get
    End Property

#End Region

#Region " Sage_RecordCount "

    ''' <summary>
    ''' Cached API for the Sage_RecordCount silo.
    ''' </summary>
    Private WithEvents _sage_RecordCount As QUAVIRA.Common.DAL.Silos.Sage_RecordCount.API
    Public ReadOnly Property Sage_RecordCount_IsInstantiated As Boolean
        Get
            Return _sage_RecordCount_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read from AppDbCredentials and reused for every later read.
    ''' </summary>
    Public ReadOnly Property Sage_RecordCount As QUAVIRA.Common.DAL.Silos.Sage_RecordCount.API
        Get
            If _sage_RecordCount Is Nothing Then
                _sage_RecordCount = New QUAVIRA.Common.DAL.Silos.Sage_RecordCount.API(DBConnection.AppDbCredentials)
            End If
            _sage_RecordCount_IsInstantiated = True
            Return _sage_RecordCount
        End Get
    End Property

#End Region

#End Region

#Region " SalesOrder "

#Region " SalesOrder "

    ''' <summary>
    ''' Cached sales order API; WithEvents allows this class to handle its events with Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents _salesOrder As QUAVIRA.Common.DAL.Silos.SalesOrder.API
    ''' <summary>
    ''' Reports whether SalesOrder was read, without creating the object.
    ''' </summary>
    Public ReadOnly Property SalesOrder_IsInstantiated As Boolean
        Get
            Return _salesOrder_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the single SalesOrder API for this service, creating it on the first read.
    ''' </summary>
    Public ReadOnly Property SalesOrder As QUAVIRA.Common.DAL.Silos.SalesOrder.API
        Get
            If _salesOrder Is Nothing Then
                ' The credentials are passed in at creation only, so they must be set before the
                ' first read of SalesOrder.
                _salesOrder = New QUAVIRA.Common.DAL.Silos.SalesOrder.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_IsInstantiated = True
            Return _salesOrder
        End Get
    End Property

#End Region

#Region " SalesOrder_AddFromClientPrice "

    ''' <summary>
    ''' Cached API for SalesOrder_AddFromClientPrice.
    ''' </summary>
    Private WithEvents _salesOrder_AddFromClientPrice As QUAVIRA.Common.DAL.Silos.SalesOrder_AddFromClientPrice.API
    Public ReadOnly Property SalesOrder_AddFromClientPrice_IsInstantiated As Boolean
        Get
            Return _salesOrder_AddFromClientPrice_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor: the field is filled once and returned on each read.
    ''' </summary>
    Public ReadOnly Property SalesOrder_AddFromClientPrice As QUAVIRA.Common.DAL.Silos.SalesOrder_AddFromClientPrice.API
        Get
            If _salesOrder_AddFromClientPrice Is Nothing Then
                _salesOrder_AddFromClientPrice = New QUAVIRA.Common.DAL.Silos.SalesOrder_AddFromClientPrice.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_AddFromClientPrice_IsInstantiated = True
            Return _salesOrder_AddFromClientPrice
        End Get
    End Property

#End Region

#Region " SalesOrder_AddToClientInvoiceSummary "

    ''' <summary>
    ''' Cached API for SalesOrder_AddToClientInvoiceSummary.
    ''' </summary>
    Private WithEvents _salesOrder_AddToClientInvoiceSummary As QUAVIRA.Common.DAL.Silos.SalesOrder_AddToClientInvoiceSummary.API
    Public ReadOnly Property SalesOrder_AddToClientInvoiceSummary_IsInstantiated As Boolean
        Get
            Return _salesOrder_AddToClientInvoiceSummary_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_AddToClientInvoiceSummary As QUAVIRA.Common.DAL.Silos.SalesOrder_AddToClientInvoiceSummary.API
        Get
            ' Construction is skipped once the field holds an object.
            If _salesOrder_AddToClientInvoiceSummary Is Nothing Then
                _salesOrder_AddToClientInvoiceSummary = New QUAVIRA.Common.DAL.Silos.SalesOrder_AddToClientInvoiceSummary.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_AddToClientInvoiceSummary_IsInstantiated = True
            Return _salesOrder_AddToClientInvoiceSummary
        End Get
    End Property

#End Region

#Region " SalesOrder_CalcTotals "

    ''' <summary>
    ''' Cached sales order totals API.
    ''' </summary>
    Private WithEvents _salesOrder_CalcTotals As QUAVIRA.Common.DAL.Silos.SalesOrder_CalcTotals.API
    Public ReadOnly Property SalesOrder_CalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrder_CalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_CalcTotals As QUAVIRA.Common.DAL.Silos.SalesOrder_CalcTotals.API
        Get
            If _salesOrder_CalcTotals Is Nothing Then
                _salesOrder_CalcTotals = New QUAVIRA.Common.DAL.Silos.SalesOrder_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            ' Set True on each read, including reads after the first.
            _salesOrder_CalcTotals_IsInstantiated = True
            Return _salesOrder_CalcTotals
        End Get
    End Property

#End Region

#Region " SalesOrder_Cancel "

    ''' <summary>
    ''' Cached sales order cancel API.
    ''' </summary>
    Private WithEvents _salesOrder_Cancel As QUAVIRA.Common.DAL.Silos.SalesOrder_Cancel.API
    Public ReadOnly Property SalesOrder_Cancel_IsInstantiated As Boolean
        Get
            Return _salesOrder_Cancel_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds on first read and returns the shared instance after that.
    ''' </summary>
    Public ReadOnly Property SalesOrder_Cancel As QUAVIRA.Common.DAL.Silos.SalesOrder_Cancel.API
        Get
            If _salesOrder_Cancel Is Nothing Then
                _salesOrder_Cancel = New QUAVIRA.Common.DAL.Silos.SalesOrder_Cancel.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_Cancel_IsInstantiated = True
            Return _salesOrder_Cancel
        End Get
    End Property

#End Region

#Region " SalesOrder_CancelConfirmedSalesOrder "

    ''' <summary>
    ''' Cached API for SalesOrder_CancelConfirmedSalesOrder, kept apart from the SalesOrder_Cancel
    ''' instance.
    ''' </summary>
    Private WithEvents _salesOrder_CancelConfirmedSalesOrder As QUAVIRA.Common.DAL.Silos.SalesOrder_CancelConfirmedSalesOrder.API
    Public ReadOnly Property SalesOrder_CancelConfirmedSalesOrder_IsInstantiated As Boolean
        Get
            Return _salesOrder_CancelConfirmedSalesOrder_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_CancelConfirmedSalesOrder As QUAVIRA.Common.DAL.Silos.SalesOrder_CancelConfirmedSalesOrder.API
        Get
            ' Both cancel accessors check only their own field, so reading one never creates the
            ' other.
            If _salesOrder_CancelConfirmedSalesOrder Is Nothing Then
                _salesOrder_CancelConfirmedSalesOrder = New QUAVIRA.Common.DAL.Silos.SalesOrder_CancelConfirmedSalesOrder.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_CancelConfirmedSalesOrder_IsInstantiated = True
            Return _salesOrder_CancelConfirmedSalesOrder
        End Get
    End Property

#End Region

#Region " SalesOrder_ClientInvoiceSummaryList "

    ''' <summary>
    ''' Cached client invoice summary list API.
    ''' </summary>
    Private WithEvents _salesOrder_ClientInvoiceSummaryList As QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.API
    Public ReadOnly Property SalesOrder_ClientInvoiceSummaryList_IsInstantiated As Boolean
        Get
            Return _salesOrder_ClientInvoiceSummaryList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the same instance for every caller once the first read has built it.
    ''' </summary>
    Public ReadOnly Property SalesOrder_ClientInvoiceSummaryList As QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.API
        Get
            If _salesOrder_ClientInvoiceSummaryList Is Nothing Then
                _salesOrder_ClientInvoiceSummaryList = New QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_ClientInvoiceSummaryList_IsInstantiated = True
            Return _salesOrder_ClientInvoiceSummaryList
        End Get
    End Property

#End Region

#Region " SalesOrder_ClientInvoiceSummaryReport "

    ''' <summary>
    ''' Cached client invoice summary report API.
    ''' </summary>
    Private WithEvents _salesOrder_ClientInvoiceSummaryReport As QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryReport.API
    ''' <summary>
    ''' Checking this flag does not create the report silo.
    ''' </summary>
    Public ReadOnly Property SalesOrder_ClientInvoiceSummaryReport_IsInstantiated As Boolean
        Get
            Return _salesOrder_ClientInvoiceSummaryReport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_ClientInvoiceSummaryReport As QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryReport.API
        Get
            If _salesOrder_ClientInvoiceSummaryReport Is Nothing Then
                _salesOrder_ClientInvoiceSummaryReport = New QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryReport.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_ClientInvoiceSummaryReport_IsInstantiated = True
            Return _salesOrder_ClientInvoiceSummaryReport
        End Get
    End Property

#End Region

#Region " SalesOrder_Confirm "

    ''' <summary>
    ''' Cached sales order confirm API.
    ''' </summary>
    Private WithEvents _salesOrder_Confirm As QUAVIRA.Common.DAL.Silos.SalesOrder_Confirm.API
    Public ReadOnly Property SalesOrder_Confirm_IsInstantiated As Boolean
        Get
            Return _salesOrder_Confirm_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Confirm As QUAVIRA.Common.DAL.Silos.SalesOrder_Confirm.API
        Get
            ' First read constructs; later reads reuse the stored object.
            If _salesOrder_Confirm Is Nothing Then
                _salesOrder_Confirm = New QUAVIRA.Common.DAL.Silos.SalesOrder_Confirm.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_Confirm_IsInstantiated = True
            Return _salesOrder_Confirm
        End Get
    End Property

#End Region

#Region " SalesOrder_Delivery "

    ''' <summary>
    ''' Cached sales order delivery API.
    ''' </summary>
    Private WithEvents _salesOrder_Delivery As QUAVIRA.Common.DAL.Silos.SalesOrder_Delivery.API
    Public ReadOnly Property SalesOrder_Delivery_IsInstantiated As Boolean
        Get
            Return _salesOrder_Delivery_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Delivery As QUAVIRA.Common.DAL.Silos.SalesOrder_Delivery.API
        Get
            If _salesOrder_Delivery Is Nothing Then
                _salesOrder_Delivery = New QUAVIRA.Common.DAL.Silos.SalesOrder_Delivery.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_Delivery_IsInstantiated = True
            Return _salesOrder_Delivery
        End Get
    End Property

#End Region

#Region " SalesOrder_DeliveryAddress "

    ''' <summary>
    ''' Cached delivery address API, held apart from the invoice address instance.
    ''' </summary>
    Private WithEvents _salesOrder_DeliveryAddress As QUAVIRA.Common.DAL.Silos.SalesOrder_DeliveryAddress.API
    Public ReadOnly Property SalesOrder_DeliveryAddress_IsInstantiated As Boolean
        Get
            Return _salesOrder_DeliveryAddress_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created from AppDbCredentials and then reused.
    ''' </summary>
    Public ReadOnly Property SalesOrder_DeliveryAddress As QUAVIRA.Common.DAL.Silos.SalesOrder_DeliveryAddress.API
        Get
            If _salesOrder_DeliveryAddress Is Nothing Then
                _salesOrder_DeliveryAddress = New QUAVIRA.Common.DAL.Silos.SalesOrder_DeliveryAddress.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_DeliveryAddress_IsInstantiated = True
            Return _salesOrder_DeliveryAddress
        End Get
    End Property

#End Region

#Region " SalesOrder_DispatchList "

    ''' <summary>
    ''' Cached sales order dispatch list API.
    ''' </summary>
    Private WithEvents _salesOrder_DispatchList As QUAVIRA.Common.DAL.Silos.SalesOrder_DispatchList.API
    Public ReadOnly Property SalesOrder_DispatchList_IsInstantiated As Boolean
        Get
            Return _salesOrder_DispatchList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_DispatchList As QUAVIRA.Common.DAL.Silos.SalesOrder_DispatchList.API
        Get
            ' Construct-once guard for the dispatch list silo.
            If _salesOrder_DispatchList Is Nothing Then
                _salesOrder_DispatchList = New QUAVIRA.Common.DAL.Silos.SalesOrder_DispatchList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_DispatchList_IsInstantiated = True
            Return _salesOrder_DispatchList
        End Get
    End Property

#End Region

#Region " SalesOrder_Editor "

    ''' <summary>
    ''' Cached sales order editor API.
    ''' </summary>
    Private WithEvents _salesOrder_Editor As QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.API
    Public ReadOnly Property SalesOrder_Editor_IsInstantiated As Boolean
        Get
            Return _salesOrder_Editor_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' All callers share one editor API instance per AppDBService.
    ''' </summary>
    Public ReadOnly Property SalesOrder_Editor As QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.API
        Get
            If _salesOrder_Editor Is Nothing Then
                _salesOrder_Editor = New QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_Editor_IsInstantiated = True
            Return _salesOrder_Editor
        End Get
    End Property

#End Region

#Region " SalesOrder_InvoiceAddress "

    ''' <summary>
    ''' Cached invoice address API.
    ''' </summary>
    Private WithEvents _salesOrder_InvoiceAddress As QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceAddress.API
    Public ReadOnly Property SalesOrder_InvoiceAddress_IsInstantiated As Boolean
        Get
            Return _salesOrder_InvoiceAddress_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_InvoiceAddress As QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceAddress.API
        Get
            If _salesOrder_InvoiceAddress Is Nothing Then
                _salesOrder_InvoiceAddress = New QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceAddress.API(DBConnection.AppDbCredentials)
            End If
            ' Marks the invoice address silo as used.
            _salesOrder_InvoiceAddress_IsInstantiated = True
            Return _salesOrder_InvoiceAddress
        End Get
    End Property

#End Region

#Region " SalesOrder_InvoiceReport "

    ''' <summary>
    ''' Cached invoice report API.
    ''' </summary>
    Private WithEvents _salesOrder_InvoiceReport As QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceReport.API
    Public ReadOnly Property SalesOrder_InvoiceReport_IsInstantiated As Boolean
        Get
            Return _salesOrder_InvoiceReport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_InvoiceReport As QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceReport.API
        Get
            ' Skips construction whenever an earlier read has already built the object.
            If _salesOrder_InvoiceReport Is Nothing Then
                _salesOrder_InvoiceReport = New QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceReport.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_InvoiceReport_IsInstantiated = True
            Return _salesOrder_InvoiceReport
        End Get
    End Property

#End Region

#Region " SalesOrder_List "

    ''' <summary>
    ''' Cached sales order list API.
    ''' </summary>
    Private WithEvents _salesOrder_List As QUAVIRA.Common.DAL.Silos.SalesOrder_List.API
    Public ReadOnly Property SalesOrder_List_IsInstantiated As Boolean
        Get
            Return _salesOrder_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built on first read and reused afterwards.
    ''' </summary>
    Public ReadOnly Property SalesOrder_List As QUAVIRA.Common.DAL.Silos.SalesOrder_List.API
        Get
            If _salesOrder_List Is Nothing Then
                _salesOrder_List = New QUAVIRA.Common.DAL.Silos.SalesOrder_List.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_List_IsInstantiated = True
            Return _salesOrder_List
        End Get
    End Property

#End Region

#Region " SalesOrder_ReOpen "

    ''' <summary>
    ''' Cached sales order reopen API.
    ''' </summary>
    Private WithEvents _salesOrder_ReOpen As QUAVIRA.Common.DAL.Silos.SalesOrder_ReOpen.API
    ''' <summary>
    ''' False until SalesOrder_ReOpen has been read at least once.
    ''' </summary>
    Public ReadOnly Property SalesOrder_ReOpen_IsInstantiated As Boolean
        Get
            Return _salesOrder_ReOpen_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_ReOpen As QUAVIRA.Common.DAL.Silos.SalesOrder_ReOpen.API
        Get
            If _salesOrder_ReOpen Is Nothing Then
                _salesOrder_ReOpen = New QUAVIRA.Common.DAL.Silos.SalesOrder_ReOpen.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_ReOpen_IsInstantiated = True
            Return _salesOrder_ReOpen
        End Get
    End Property

#End Region

#Region " SalesOrder_Report "

    ''' <summary>
    ''' Cached sales order report API.
    ''' </summary>
    Private WithEvents _salesOrder_Report As QUAVIRA.Common.DAL.Silos.SalesOrder_Report.API
    Public ReadOnly Property SalesOrder_Report_IsInstantiated As Boolean
        Get
            Return _salesOrder_Report_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Report As QUAVIRA.Common.DAL.Silos.SalesOrder_Report.API
        Get
            ' Only the first read pays the cost of construction.
            If _salesOrder_Report Is Nothing Then
                _salesOrder_Report = New QUAVIRA.Common.DAL.Silos.SalesOrder_Report.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_Report_IsInstantiated = True
            Return _salesOrder_Report
        End Get
    End Property

#End Region

#Region " SalesOrder_TastingNotes "

    ''' <summary>
    ''' Cached tasting notes API.
    ''' </summary>
    Private WithEvents _salesOrder_TastingNotes As QUAVIRA.Common.DAL.Silos.SalesOrder_TastingNotes.API
    Public ReadOnly Property SalesOrder_TastingNotes_IsInstantiated As Boolean
        Get
            Return _salesOrder_TastingNotes_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared tasting notes instance, creating it on the first read.
    ''' </summary>
    Public ReadOnly Property SalesOrder_TastingNotes As QUAVIRA.Common.DAL.Silos.SalesOrder_TastingNotes.API
        Get
            If _salesOrder_TastingNotes Is Nothing Then
                _salesOrder_TastingNotes = New QUAVIRA.Common.DAL.Silos.SalesOrder_TastingNotes.API(DBConnection.AppDbCredentials)
            End If
            _salesOrder_TastingNotes_IsInstantiated = True
            Return _salesOrder_TastingNotes
        End Get
    End Property

#End Region

#Region " SalesOrder_Unallocated "

    ''' <summary>
    ''' Cached unallocated sales order API.
    ''' </summary>
    Private WithEvents _salesOrder_Unallocated As QUAVIRA.Common.DAL.Silos.SalesOrder_Unallocated.API
    Public ReadOnly Property SalesOrder_Unallocated_IsInstantiated As Boolean
        Get
            Return _salesOrder_Unallocated_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Unallocated As QUAVIRA.Common.DAL.Silos.SalesOrder_Unallocated.API
        Get
            If _salesOrder_Unallocated Is Nothing Then
                _salesOrder_Unallocated = New QUAVIRA.Common.DAL.Silos.SalesOrder_Unallocated.API(DBConnection.AppDbCredentials)
            End If
            ' The flag stays True after the first read.
            _salesOrder_Unallocated_IsInstantiated = True
            Return _salesOrder_Unallocated
        End Get
    End Property

#End Region

#Region " SalesOrderCreditLine "

    ''' <summary>
    ''' Cached sales order credit line API.
    ''' </summary>
    Private WithEvents _salesOrderCreditLine As QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine.API
    Public ReadOnly Property SalesOrderCreditLine_IsInstantiated As Boolean
        Get
            Return _salesOrderCreditLine_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built from AppDbCredentials on first read and returned unchanged after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderCreditLine As QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine.API
        Get
            If _salesOrderCreditLine Is Nothing Then
                _salesOrderCreditLine = New QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderCreditLine_IsInstantiated = True
            Return _salesOrderCreditLine
        End Get
    End Property

#End Region

#Region " SalesOrderCreditLine_GridLIst "

    ''' <summary>
    ''' Cached API for SalesOrderCreditLine_GridLIst, held apart from the SalesOrderCreditLine
    ''' instance.
    ''' </summary>
    Private WithEvents _salesOrderCreditLine_GridLIst As QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.API
    Public ReadOnly Property SalesOrderCreditLine_GridLIst_IsInstantiated As Boolean
        Get
            Return _salesOrderCreditLine_GridLIst_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderCreditLine_GridLIst As QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.API
        Get
            ' Separate field and guard, so reading the grid list never creates the credit line
            ' silo and the reverse also holds.
            If _salesOrderCreditLine_GridLIst Is Nothing Then
                _salesOrderCreditLine_GridLIst = New QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderCreditLine_GridLIst_IsInstantiated = True
            Return _salesOrderCreditLine_GridLIst
        End Get
    End Property

#End Region

#Region " SalesOrderLine "

    ''' <summary>
    ''' Cached sales order line API.
    ''' </summary>
    Private WithEvents _salesOrderLine As QUAVIRA.Common.DAL.Silos.SalesOrderLine.API
    Public ReadOnly Property SalesOrderLine_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the single line API for this service, building it lazily.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine As QUAVIRA.Common.DAL.Silos.SalesOrderLine.API
        Get
            If _salesOrderLine Is Nothing Then
                _salesOrderLine = New QUAVIRA.Common.DAL.Silos.SalesOrderLine.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_IsInstantiated = True
            Return _salesOrderLine
        End Get
    End Property

#End Region

#Region " SalesOrderLine_Bonded "

    ''' <summary>
    ''' Cached bonded sales order line API.
    ''' </summary>
    Private WithEvents _salesOrderLine_Bonded As QUAVIRA.Common.DAL.Silos.SalesOrderLine_Bonded.API
    Public ReadOnly Property SalesOrderLine_Bonded_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Bonded_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_Bonded As QUAVIRA.Common.DAL.Silos.SalesOrderLine_Bonded.API
        Get
            ' First read constructs and later reads reuse the object.
            If _salesOrderLine_Bonded Is Nothing Then
                _salesOrderLine_Bonded = New QUAVIRA.Common.DAL.Silos.SalesOrderLine_Bonded.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Bonded_IsInstantiated = True
            Return _salesOrderLine_Bonded
        End Get
    End Property

#End Region

#Region " SalesOrderLine_Broking "

    ''' <summary>
    ''' Cached broking sales order line API.
    ''' </summary>
    Private WithEvents _salesOrderLine_Broking As QUAVIRA.Common.DAL.Silos.SalesOrderLine_Broking.API
    Public ReadOnly Property SalesOrderLine_Broking_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Broking_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on demand and shared by all callers.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Broking As QUAVIRA.Common.DAL.Silos.SalesOrderLine_Broking.API
        Get
            If _salesOrderLine_Broking Is Nothing Then
                _salesOrderLine_Broking = New QUAVIRA.Common.DAL.Silos.SalesOrderLine_Broking.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Broking_IsInstantiated = True
            Return _salesOrderLine_Broking
        End Get
    End Property

#End Region

#Region " SalesOrderLine_CalcTotals "

    ''' <summary>
    ''' Cached line totals API, held apart from the order-level SalesOrder_CalcTotals instance.
    ''' </summary>
    Private WithEvents _salesOrderLine_CalcTotals As QUAVIRA.Common.DAL.Silos.SalesOrderLine_CalcTotals.API
    Public ReadOnly Property SalesOrderLine_CalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_CalcTotals As QUAVIRA.Common.DAL.Silos.SalesOrderLine_CalcTotals.API
        Get
            ' Only this field is checked, so the order-level totals silo is unaffected by reading
            ' this property.
            If _salesOrderLine_CalcTotals Is Nothing Then
                _salesOrderLine_CalcTotals = New QUAVIRA.Common.DAL.Silos.SalesOrderLine_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CalcTotals_IsInstantiated = True
            Return _salesOrderLine_CalcTotals
        End Get
    End Property

#End Region

#Region " SalesOrderLine_DispatchList "

    ''' <summary>
    ''' Cached line dispatch list API, held apart from SalesOrder_DispatchList.
    ''' </summary>
    Private WithEvents _salesOrderLine_DispatchList As QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.API
    Public ReadOnly Property SalesOrderLine_DispatchList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_DispatchList As QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.API
        Get
            If _salesOrderLine_DispatchList Is Nothing Then
                _salesOrderLine_DispatchList = New QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList.API(DBConnection.AppDbCredentials)
            End If
            ' Marks the line dispatch list silo as used on each read.
            _salesOrderLine_DispatchList_IsInstantiated = True
            Return _salesOrderLine_DispatchList
        End Get
    End Property

#End Region

#Region " SalesOrderLine_DutyPaid "

    ''' <summary>
    ''' Field for the duty-paid sales order line API; it stays Nothing until something assigns it,
    ''' and WithEvents would route its events to Handles clauses in this class.
    ''' </summary>
    Private WithEvents _salesOrderLine_DutyPaid As QUAVIRA.Common.DAL.Silos.SalesOrderLine_DutyPaid.API
    ''' <summary>
    ''' Returns only the private flag and never touches the duty-paid field, so reading it never
    ''' creates anything.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DutyPaid_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DutyPaid_IsInstantiated
        End Get
    End Property

#End Region

#End Region

#End Region

#End Region


End Class
End Namespace
