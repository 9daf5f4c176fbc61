' Keeps cached-data state for the Sage export grids and the Sage event log grid, along with shared
' grid column handles and spawn flags. Each grid module holds one shared CacheItem. Callers assign
' it, and IsValid checks it before reuse: the data layer must still report the cache and the item
' must not have expired. A failed check clears the item, so later calls return False straight away
' until a new item is assigned.
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.DAL.Framework

Namespace SageExport.Details
  Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' All members are Shared, so each column handle exists once for the whole application, not
    ''' once per structure value. Each one is Nothing until other code assigns it.
    ''' </summary>
    Friend Structure EventLog_SageGrid_Columns
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      Public Shared Property EventLogID As GridColumn
      Public Shared Property IsNotQueued As GridColumn
      Public Shared Property TrafficLightID As GridColumn
      Public Shared Property JobDisplayName As GridColumn
      Public Shared Property StartLocalDateTime As GridColumn
      Public Shared Property EndLocalDateTime As GridColumn
      Public Shared Property EventSeconds As GridColumn
      Public Shared Property CompositeEventStatusName As GridColumn
      Public Shared Property UserName As GridColumn
      Public Shared Property ScheduleName As GridColumn
      Public Shared Property ScheduleDateTime As GridColumn
      Public Shared Property SchedulerName As GridColumn
      Public Shared Property EditEventLogButton As GridColumn
    End Structure

  End Class

#Region " Sage_ExportJournalGrid "

  Friend Module Sage_ExportCustomerGrid_DATA

    ''' <summary>
    ''' Module members are shared project-wide, so only one cached item exists for this grid kind at
    ''' any time.
    ''' </summary>
    Public Property CacheItem() As CacheItem

    ''' <summary>
    ''' The item counts as expired when ExpiryDateTime equals Date.Now exactly, because the test is
    ''' &lt;=. Because Or does not short-circuit, CacheExists is still called when the item has
    ''' already expired.
    ''' </summary>
    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportCustomer.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then

        ' Clearing the item makes later calls stop at the Nothing check and skip the data-layer
        ' lookup.
        CacheItem = Nothing
        Return False

      End If

      Return True

    End Function

  End Module

  ''' <summary>
  ''' Same rule as the customer module, checked against the supplier cache.
  ''' </summary>
  Friend Module Sage_ExportSupplierGrid_DATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSupplier.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then

        CacheItem = Nothing
        Return False

      End If

      Return True

    End Function

  End Module

  ''' <summary>
  ''' Same rule, checked against the sales invoice cache.
  ''' </summary>
  Friend Module Sage_ExportSalesInvoiceGrid_DATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSalesInvoice.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then

        CacheItem = Nothing
        Return False

      End If

      Return True

    End Function

  End Module

  ''' <summary>
  ''' Same rule, checked against the client receipt cache.
  ''' </summary>
  Friend Module Sage_ExportClientReceiptGrid_DATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportClientReceipt.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then

        CacheItem = Nothing
        Return False

      End If

      Return True

    End Function

  End Module

  ''' <summary>
  ''' Same rule, checked against the supplier invoice cache.
  ''' </summary>
  Friend Module Sage_ExportSupplierInvoiceGrid_DATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSupplierInvoice.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then

        CacheItem = Nothing
        Return False

      End If

      Return True

    End Function

  End Module

  ''' <summary>
  ''' Same rule, checked against the journal cache.
  ''' </summary>
  Friend Module Sage_ExportJournalGrid_DATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportJournal.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then

        CacheItem = Nothing
        Return False

      End If

      Return True

    End Function

  End Module

#End Region

#Region " EventLog_SageGrid "

  ''' <summary>
  ''' Same rule, checked against the EventLog_Sage cache. An expired or missing item is cleared here
  ''' in the same way.
  ''' </summary>
  Friend Module EventLog_SageGrid_DATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_Sage.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then

        CacheItem = Nothing
        Return False

      End If

      Return True

    End Function

  End Module

#End Region

  ''' <summary>
  ''' Carries two interface flags, both False unless the caller sets them.
  ''' </summary>
  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region " Properties "

    Public Property HasSpawnCallValue() As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

  End Class


End Namespace
