' Synchronises with WooCommerce through a WooCommerceHelper that logs through this job's AddInfo
' and AddError. In a full sync, tags, categories and products are imported first. Every run then
' refreshes and recalculates exports in the data layer and checks the full-sync event log. A
' missing row or a critical-error flag stops the run and asks for a full sync. Otherwise tags,
' categories (by level) and products are exported. The two subclasses only preset the flags that
' Execute reads.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Helpers.WooCommerce
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Structures


Namespace Jobs
  Public Class WooCommerceExport : Inherits BaseJob

    ''' <summary>
    ''' Category export runs one pass per level from 1 up to this value in ascending order, so
    ''' categories at a deeper level are never exported.
    ''' </summary>
    Private Const MAXCATEGORYLEVELNO As Integer = 7

    ''' <summary>
    ''' Set only by subclass constructors, which run before Execute; True adds the import phase
    ''' ahead of the export.
    ''' </summary>
    Friend _isFullSync As Boolean = False
    ''' <summary>
    ''' Handed to the WooCommerceHelper constructor; only the preview subclass sets it.
    ''' </summary>
    Friend _isExportPreview As Boolean = False
    Private _wooCommerceHelper As WooCommerceHelper


    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim jobHelperResult As JobHelperResult

      ' A new helper is built on every Execute, so no helper state carries over between runs.
      _wooCommerceHelper = New WooCommerceHelper(AddressOf AddInfo, AddressOf AddError, _isExportPreview)

      jobHelperResult = _wooCommerceHelper.Initialise
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

      ' Imports run in the order tags, categories, products, and any critical error stops the job
      ' before later steps.
      If _isFullSync Then

        jobHelperResult = _wooCommerceHelper.ImportTags
        If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

        jobHelperResult = _wooCommerceHelper.ImportCategories
        If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

        jobHelperResult = _wooCommerceHelper.ImportProducts
        If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

      End If

      ' refresh exports
      Dim procResult1 As ProcResult = RENNONOR.DataLayer.WooCommerceExport_Refresh.Execute
      ' Refresh must succeed before Calc runs, and both run on every execution, full sync or not.
      If Not procResult1.Success Then Return Result(procResult1)

      procResult1 = RENNONOR.DataLayer.WooCommerceExport_Calc.Execute
      If Not procResult1.Success Then Return Result(procResult1)

      ' check if a critical error has occurred through importing
      Dim cacheItem As CacheItem
      cacheItem = RENNONOR.DataLayer.EventLog_WooCommerceFullSync.Get()
      If Not cacheItem.Success Then Return Result(cacheItem, False, False)
      ' Only the first row's ISCRITICALERROR is read; empty data or a True flag stops the job
      ' before any export call.
      If GeneralHelpers.IsEmpty(cacheItem.Data) OrElse cacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.EventLog_WooCommerceFullSync.Fields.ISCRITICALERROR) Then
        Return Result("A 'Full Sync' is required")
      End If

      ' export data
      jobHelperResult = _wooCommerceHelper.ExportTags
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

      Dim categoryLevel As Integer
      ' Levels are exported in order 1 through 7, and a critical error at any level aborts the
      ' remaining levels and the product export.
      For categoryLevel = 1 To MAXCATEGORYLEVELNO
        jobHelperResult = _wooCommerceHelper.ExportCategories(categoryLevel)
        If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)
      Next

      jobHelperResult = _wooCommerceHelper.ExportProducts
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

      ' return results
      Return JobCompletionResult

    End Function

  End Class


#Region " FullSync "

  ''' <summary>
  ''' Same Execute with _isFullSync set, so the import phase runs before the exports.
  ''' </summary>
  Public Class WooCommerceExportFullSync : Inherits WooCommerceExport

    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
      _isFullSync = True
    End Sub

  End Class

#End Region

#Region " Preview "

  ''' <summary>
  ''' Full sync that also passes preview mode to the helper.
  ''' </summary>
  Public Class WooCommerceExportFullSyncPreview : Inherits WooCommerceExport

    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
      _isFullSync = True
      _isExportPreview = True
    End Sub

  End Class

#End Region

End Namespace
