' A module that holds state shared across the whole process. It stores the data-access service,
' the application's display and build settings, the images used for reports, and the callbacks
' that the host application assigns so shared code can show busy indicators, report errors, react
' to result sets that hit the maximum row count, and ask for database credentials. Most members
' only store a value. The alert e-mail and server-time properties query DataLayer on every read,
' so DataLayer must be assigned before any of them is read; otherwise the read throws a
' NullReferenceException.
Imports System.Drawing
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace Helpers
Public Module RENNONOR

  ''' <summary>
  ''' The single data-access service used by AlertEmailAddress, SysDate, SysDateTime and
  ''' LocalDateTime. Nothing in this module assigns it, so the host has to set it at startup.
  ''' </summary>
  Public Property DataLayer As AppDBService
    Get
      Return _DataLayer
    End Get
    Set(value As AppDBService)
      _DataLayer = value
    End Set
  End Property
  Private _DataLayer As AppDBService

  ''' <summary>
  ''' These three names have defaults that apply until the host overwrites them; the other settings
  ''' start as Nothing, False or the default Date.
  ''' </summary>
  Public Property AppNamespace As String = "QUAVIRA"

  Public Property AppDisplayName As String = "Vinotek"

  Public Property AuthenticatorAppName As String = "Google Authenticator"

  Public Property ApplicationImage As Bitmap
    Get
      Return _ApplicationImage
    End Get
    Set(value As Bitmap)
      _ApplicationImage = value
    End Set
  End Property
  Private _ApplicationImage As Bitmap

  Public Property ReportImage As Bitmap
    Get
      Return _ReportImage
    End Get
    Set(value As Bitmap)
      _ReportImage = value
    End Set
  End Property
  Private _ReportImage As Bitmap

  Public Property AdditionalReportImage As Bitmap
    Get
      Return _AdditionalReportImage
    End Get
    Set(value As Bitmap)
      _AdditionalReportImage = value
    End Set
  End Property
  Private _AdditionalReportImage As Bitmap

  ''' <summary>
  ''' Set by the host application; nothing in this module reads it, so its meaning is decided
  ''' entirely by callers elsewhere.
  ''' </summary>
  Public Property IsWeb As Boolean
    Get
      Return _IsWeb
    End Get
    Set(value As Boolean)
      _IsWeb = value
    End Set
  End Property
  Private _IsWeb As Boolean

  Public Property HasChangeLog As Boolean
    Get
      Return _HasChangeLog
    End Get
    Set(value As Boolean)
      _HasChangeLog = value
    End Set
  End Property
  Private _HasChangeLog As Boolean

  Public Property IsLiveBuild As Boolean
    Get
      Return _IsLiveBuild
    End Get
    Set(value As Boolean)
      _IsLiveBuild = value
    End Set
  End Property
  Private _IsLiveBuild As Boolean

  Public Property LastDatabaseServer As String
    Get
      Return _LastDatabaseServer
    End Get
    Set(value As String)
      _LastDatabaseServer = value
    End Set
  End Property
  Private _LastDatabaseServer As String

  ''' <summary>
  ''' Plain storage only; this module never updates it, so it holds whatever a caller last wrote.
  ''' </summary>
  Public Property LastActivityDateTime As Date
    Get
      Return _LastActivityDateTime
    End Get
    Set(value As Date)
      _LastActivityDateTime = value
    End Set
  End Property
  Private _LastActivityDateTime As Date

  Public Property IsRefreshMenuCount As Boolean
    Get
      Return _IsRefreshMenuCount
    End Get
    Set(value As Boolean)
      _IsRefreshMenuCount = value
    End Set
  End Property
  Private _IsRefreshMenuCount As Boolean

  Public Property MainToolStripStatusSuffix As String
    Get
      Return _MainToolStripStatusSuffix
    End Get
    Set(value As String)
      _MainToolStripStatusSuffix = value
    End Set
  End Property
  Private _MainToolStripStatusSuffix As String

  Public Property AssemblyName As String
    Get
      Return _AssemblyName
    End Get
    Set(value As String)
      _AssemblyName = value
    End Set
  End Property
  Private _AssemblyName As String

#Region "Site Config"

  ''' <summary>
  ''' Keeps the last address that was read successfully, so a later failed or ambiguous lookup still
  ''' returns it. It is Nothing until the first good read.
  ''' </summary>
  Private _alertEmailAddress As String
  Public ReadOnly Property AlertEmailAddress As String
    Get
      ' The config silo is queried on every read of this property, with Nothing as its argument.
      Dim result As CacheItem = DataLayer.Config.Get(Nothing)
      ' The field is only updated when the call succeeds and returns exactly one row. For example,
      ' if the first read finds one row, that address is stored; if a second read then fails or
      ' finds two rows, the first address is still returned.
      If result.Success AndAlso IsSingleRow(result.Data) Then
        _alertEmailAddress = result.Data.Rows(0).Field(Of String)(Config.Fields.ALERTEMAILADDRESS)
      End If
      Return _alertEmailAddress
    End Get
  End Property

#End Region

#Region "Server Date"

  ''' <summary>
  ''' Returns Nothing when the query fails, when it does not return exactly one row, or when the
  ''' column holds DBNull, which Field(Of Date?) turns into Nothing. On success the column is read a
  ''' second time for the return value.
  ''' </summary>
  Public ReadOnly Property SysDate As Date?
    Get
      Dim result As CacheItem = DataLayer.SysDate.Get
      If result.Success AndAlso IsSingleRow(result.Data) AndAlso
       result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE).HasValue Then
        Return result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE)
      Else
        Return Nothing
      End If
    End Get
  End Property

  ''' <summary>
  ''' Follows the same rules as SysDate, but queries the SysDateTime silo and column; this value is
  ''' not cached between reads.
  ''' </summary>
  Public ReadOnly Property SysDateTime As Date?
    Get
      Dim result As CacheItem = DataLayer.SysDateTime.Get
      If result.Success AndAlso IsSingleRow(result.Data) AndAlso
       result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME).HasValue Then
        Return result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME)
      Else
        Return Nothing
      End If
    End Get
  End Property

  ''' <summary>
  ''' Follows the same rules as SysDate, but queries the LocalDateTime silo and column, so it also
  ''' returns Nothing on failure, on a row count other than one, or on a null value.
  ''' </summary>
  Public ReadOnly Property LocalDateTime As Date?
    Get
      Dim result As CacheItem = DataLayer.LocalDateTime.Get
      If result.Success AndAlso IsSingleRow(result.Data) AndAlso
       result.Data.Rows(0).Field(Of Date?)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME).HasValue Then
        Return result.Data.Rows(0).Field(Of Date?)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME)
      Else
        Return Nothing
      End If
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Callbacks from here down are only stored, never invoked, by this module. Each one stays
  ''' Nothing until the host assigns it, so any caller must check it before invoking it.
  ''' </summary>
  Public Property ShowDALHourGlass As ShowDALHourGlassDelegate
    Get
      Return _ShowDALHourGlass
    End Get
    Set(value As ShowDALHourGlassDelegate)
      _ShowDALHourGlass = value
    End Set
  End Property
  Private _ShowDALHourGlass As ShowDALHourGlassDelegate

  Public Property HideDALHourGlass As HideDALHourGlassDelegate
    Get
      Return _HideDALHourGlass
    End Get
    Set(value As HideDALHourGlassDelegate)
      _HideDALHourGlass = value
    End Set
  End Property
  Private _HideDALHourGlass As HideDALHourGlassDelegate

  Public Property ShowProcessHourGlass As ShowProcessHourGlassDelegate
    Get
      Return _ShowProcessHourGlass
    End Get
    Set(value As ShowProcessHourGlassDelegate)
      _ShowProcessHourGlass = value
    End Set
  End Property
  Private _ShowProcessHourGlass As ShowProcessHourGlassDelegate

  Public Property HideProcessHourGlass As HideProcessHourGlassDelegate
    Get
      Return _HideProcessHourGlass
    End Get
    Set(value As HideProcessHourGlassDelegate)
      _HideProcessHourGlass = value
    End Set
  End Property
  Private _HideProcessHourGlass As HideProcessHourGlassDelegate

  Public Property ShowEmailHourGlass As ShowEmailHourGlassDelegate
    Get
      Return _ShowEmailHourGlass
    End Get
    Set(value As ShowEmailHourGlassDelegate)
      _ShowEmailHourGlass = value
    End Set
  End Property
  Private _ShowEmailHourGlass As ShowEmailHourGlassDelegate

  Public Property HideEmailHourGlass As HideEmailHourGlassDelegate
    Get
      Return _HideEmailHourGlass
    End Get
    Set(value As HideEmailHourGlassDelegate)
      _HideEmailHourGlass = value
    End Set
  End Property
  Private _HideEmailHourGlass As HideEmailHourGlassDelegate

  ''' <summary>
  ''' Receives a message string; how the error is shown or logged depends on the delegate the host
  ''' supplies.
  ''' </summary>
  Public Property HandleError As HandleErrorDelegate
    Get
      Return _HandleError
    End Get
    Set(value As HandleErrorDelegate)
      _HandleError = value
    End Set
  End Property
  Private _HandleError As HandleErrorDelegate

  ''' <summary>
  ''' Receives the whole CacheItem so the handler can inspect the result that reached the row limit.
  ''' </summary>
  Public Property HandleDALIsMaxRows As HandleDALIsMaxRowsDelegate
    Get
      Return _HandleDALIsMaxRows
    End Get
    Set(value As HandleDALIsMaxRowsDelegate)
      _HandleDALIsMaxRows = value
    End Set
  End Property
  Private _HandleDALIsMaxRows As HandleDALIsMaxRowsDelegate

  ''' <summary>
  ''' Called with the application namespace, server and database, and expected to return the
  ''' credentials used to connect.
  ''' </summary>
  Public Property GetCredentials As GetCredentialsDelegate
    Get
      Return _GetCredentials
    End Get
    Set(value As GetCredentialsDelegate)
      _GetCredentials = value
    End Set
  End Property
  Private _GetCredentials As GetCredentialsDelegate

  ''' <summary>
  ''' The credential callback takes the same namespace value that AppNamespace stores, so the host
  ''' can separate stored credentials per application.
  ''' </summary>
  Public Delegate Function GetCredentialsDelegate(appNamespace As String, server As String, database As String) As AppDBCredentials
  Public Delegate Sub HandleDALIsMaxRowsDelegate(result As CacheItem)
  Public Delegate Sub HandleErrorDelegate(errorMessage As String)
  Public Delegate Sub HideDALHourGlassDelegate()
  Public Delegate Sub HideEmailHourGlassDelegate()
  Public Delegate Sub HideProcessHourGlassDelegate()
  Public Delegate Sub ShowDALHourGlassDelegate()
  Public Delegate Sub ShowEmailHourGlassDelegate()
  Public Delegate Sub ShowProcessHourGlassDelegate()

End Module
End Namespace
