' Runs one database-scheduled job, either on demand or from a scheduler, and returns its outcome.
' Execute loads the job's DBScheduleJob row and the main email remote server record, and stops
' with a critical-error result if either lookup fails or does not yield a single row. Otherwise it
' applies the caller's user and parameter overrides to the row, picks an event type and saves an
' event log entry. It then builds the job class that matches the row's operation subtype and
' JobID, and runs it. Every path, including the early failures, ends in CompleteJob, which
' receives the remote server lookup and the job's custom name, before the JobExecutionResult is
' returned.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos

Namespace Jobs
''' <summary>
''' Has no instance state; callers use only the shared Execute, and the only state kept outside a
''' call is the shared remote server lookup below.
''' </summary>
Public Class JobManager

#Region " Private Variables "

  ''' <summary>
  ''' Shared by all calls and reassigned at the start of each Execute with the main email remote
  ''' server lookup; later in the same call it is checked before the job row and then handed to
  ''' CompleteJob.
  ''' </summary>
  Private Shared _remoteServerCacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

#End Region

#Region " Methods "

  ''' <summary>
  ''' For executing any job from within internal Enterprise systems.
  ''' Only 1 combination of (JobID, JobDefID, ScheduleID, SchedulerID) is allowed.
  ''' </summary>
  Public Shared Function Execute( _
   Optional ByVal jobID As Integer? = Nothing, _
   Optional ByVal jobDefID As Integer? = Nothing, _
   Optional ByVal scheduleID As Integer? = Nothing, _
   Optional ByVal schedulerID As Integer? = Nothing, _
   Optional ByVal scheduleDateTime As Date? = Nothing, _
   Optional ByVal schedulerName As String = Nothing, _
   Optional ByVal scheduleName As String = Nothing, _
   Optional ByVal parameterText As String = Nothing, _
   Optional ByVal localUserID As Integer? = Nothing) _
   As Models.JobExecutionResult

    ' Stays Nothing unless one of the Select Case branches below matches a job class; later steps
    ' use Nothing to skip TryExecute and ClearAppDbService and to pass no custom job name to
    ' CompleteJob.
    Dim oJob As BaseJob = Nothing

    ' Instantiate the JobExecution but skip saving the EventLog 
    ' record until we have determined whether the job is a custom job
    ' or is from the normal database.
    ' For database jobs we may be able to get a slightly different EventLogType.
    Dim oJobExecution As New JobExecution(jobID, jobDefID)

    ' Load the appropriate (job) DBScheduleJob record.
    ' It will contain all the information required to configure and execute 
    ' the job, specifying the DB proc/custom job to be run with all
    ' its parameters.
    Dim oICJobs As QUAVIRA.Common.DAL.Framework.CacheItem
    ' The JobExecution just built from the bare IDs is what any failure before the row is loaded
    ' reports on and completes. JobID takes precedence here: when both IDs are passed, the lookup
    ' uses JobID alone and JobDefID plays no part in the query.
    If Not jobID.HasValue Then
      ' We probably need to load a NON-SCHEDULE-SPECIFIC job.
      ' There should only be one record for the job in question.
      oICJobs = RENNONOR.DataLayer.DBScheduleJob.Get(False, jobDefID, Nothing, Nothing)
    Else
      ' Note that Schedule Manager always supplies JobID not JobDefID.
      ' Also note that JobID is actually the PK for the Job table
      ' (not JobDefID like in StockControlBase).
      oICJobs = RENNONOR.DataLayer.DBScheduleJob.Get(False, Nothing, jobID, Nothing)
    End If
    ' Looked up on every call, before the job row is examined, so a failed or missing email server
    ' record aborts the run whichever job was requested.
    _remoteServerCacheItem = RENNONOR.DataLayer.RemoteServer.Get(DAL.Constants.Enums.RemoteServer.MainEmail, Nothing)

    ' The checks run in a fixed order and the first failure wins: server lookup error, server row
    ' count, job lookup error, job row count. Each failure leaves oJob as Nothing, skips
    ' SaveEventLog and goes straight to CompleteJob with the first JobExecution.
    If Not _remoteServerCacheItem.Success Then
      oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
      oJobExecution.JobExecutionResult.JobErrorMessage = _remoteServerCacheItem.ExtendedErrorMessage
    ElseIf Not _remoteServerCacheItem.IsSingleRow Then
      oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
      oJobExecution.JobExecutionResult.JobErrorMessage = "The Email Remote Server record could not be found"
    ElseIf Not oICJobs.Success Then
      ' A failed job lookup is reported only when both server checks pass, so a server problem
      ' hides any problem with the job row.
      oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
      oJobExecution.JobExecutionResult.JobErrorMessage = oICJobs.ExtendedErrorMessage
    ElseIf Not oICJobs.IsSingleRow Then
      oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
      ' The message names JobDefID whenever one was passed, otherwise JobID, followed by the
      ' upper-cased app database name; e.g. jobDefID = 12 on a database named abc gives "The
      ' DBScheduleJob record for JobDefID = 12 could not be found, please deploy ABC Schedules".
      oJobExecution.JobExecutionResult.JobErrorMessage = String.Format("The DBScheduleJob record for {0} could not be found, please deploy {1} Schedules", _
       If(jobDefID.HasValue, String.Format("JobDefID = {0}", jobDefID), _
       String.Format("JobID = {0}", jobID)), RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database.ToUpper())
    Else

      ' IsSingleRow has been confirmed above, so row 0 is the only job record. Data is a copy on
      ' each read, so the one row read here is the one the overrides go into and the job is built from.
      Dim jobRow As DataRow = oICJobs.Data.Rows(0)
      ' Inside this block the leading-dot calls read and write jobRow, so the overrides below
      ' change the row that is later handed to the second JobExecution and read for job selection.
      With jobRow

        ' Replace requestedbyuid?
        If localUserID.HasValue Then
          ' Changes only the in-memory row, before the event type is chosen and before the row
          ' reaches JobExecution, so the logged entry and the job see the caller's user ID rather
          ' than the stored one.
          .SetField(Of Integer?)(DBScheduleJob.Fields.REQUESTEDBYUID, localUserID)
        End If

        ' Replace parametertext?
        If parameterText IsNot Nothing Then
          ' Only Nothing keeps the stored text; an empty string still replaces it.
          .SetField(Of String)(DBScheduleJob.Fields.PARAMETERTEXT, parameterText)
        End If

        ' We know that the job is from the central database, try to guess the EventType,
        ' which is needed to do the correct updating of DBScheduleJob and saving of LastRunDateTime
        Dim oEventType As DAL.Constants.Enums.EventType
        ' The column must hold a value, because Field(Of Boolean) throws on DBNull, and this read
        ' sits before the Try below, so such an exception is not caught here.
        Dim bIsImmediate As Boolean = .Field(Of Boolean)(DBScheduleJob.Fields.ISIMMEDIATE)
        ' NB: Assume that a flagged job can be run using exactly the same method as if it
        ' were run automatically. This allows any Scheduler such as Schedule Manager to control
        ' the running using the DBScheduleJob.IsImmediate field, incrementing the LastRunDateTime or
        ' not as appropriate.
        If scheduleID.HasValue Then
          ' The precedence is scheduleID, then IsImmediate, then localUserID, then Flagged. For
          ' example, no scheduleID with IsImmediate True and localUserID 7 gives Immediate, not
          ' Local; with nothing set and IsImmediate False the run counts as Flagged.
          oEventType = DAL.Constants.Enums.EventType.Schedule
        ElseIf bIsImmediate Then
          oEventType = DAL.Constants.Enums.EventType.Immediate
        ElseIf localUserID.HasValue Then
          oEventType = DAL.Constants.Enums.EventType.Local
        Else
          oEventType = DAL.Constants.Enums.EventType.Flagged
        End If

        ' Save the EventLog record of the job being executed.
        oJobExecution = New JobExecution(oEventType, scheduleID, jobRow, _
         scheduleDateTime, schedulerName, scheduleName, schedulerID)
        ' The second JobExecution replaces the first and carries the event type, schedule details
        ' and overridden row. If its event log entry cannot be saved, no job is built and the
        ' result names the row's JobID.
        If Not oJobExecution.SaveEventLog Then
          oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
          oJobExecution.JobExecutionResult.JobErrorMessage = String.Format("{0} creating the Event Log record for JobID = {1}", _
           AN_ERROR_OCCURRED_WHILE, .Field(Of Integer?)(DBScheduleJob.Fields.JOBID))
        Else

        ' Covers both building the job object and running it, so an exception from either becomes
        ' a critical-error result instead of leaving Execute, and CompleteJob still runs
        ' afterwards.
        Try

          ' Dispatch has two levels. The operation subtype alone fixes the class for the four
          ' maintenance jobs, while ExecProc and Custom rows must also have their JobID matched
          ' against the known constants.
          Select Case .Field(Of Integer?)(DBScheduleJob.Fields.OPERATIONSUBTYPEID)
            Case DAL.Constants.Enums.DBOperationSubType.BackupDatabase
              oJob = New BakBackup(oJobExecution)
            Case DAL.Constants.Enums.DBOperationSubType.ManageBackups
              oJob = New ManageBackups(oJobExecution)
            Case DAL.Constants.Enums.DBOperationSubType.SecurityRefresh
              oJob = New SecurityRefresh(oJobExecution)
            Case DAL.Constants.Enums.DBOperationSubType.SQLTimeoutAlert
              oJob = New SQLTimeoutAlert(oJobExecution)
            Case DAL.Constants.Enums.DBOperationSubType.ExecProc
              ' Each procedure job has three JobID constants, in the jhzx0qn7udWW, WWQA and WWTEST
              ' sets, and all three map to the same class. A new procedure job needs a Case in
              ' every set, or that database's row falls to Case Else.
              Select Case .Field(Of Integer?)(DBScheduleJob.Fields.JOBID)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcAddressDeleteOrphansjhzx0qn7udWW
                  oJob = New Address_DeleteOrphans(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcBondedStockSaleSummaryPopulatejhzx0qn7udWW
                  oJob = New BondedStockSaleSummary_Populate(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcBrokingBondedStockCalcStockQtyjhzx0qn7udWW
                  oJob = New BrokingBondedStock_CalcStockQty(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcClientCalcBalancejhzx0qn7udWW
                  oJob = New Client_CalcBalance(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcClientPriceDaysSinceLastSalejhzx0qn7udWW
                  oJob = New ClientPrice_DaysSinceLastSale(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcDBUserDeleteIsNotVerifiedjhzx0qn7udWW
                  oJob = New DBUser_DeleteIsNotVerified(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcErrorLogOvernightjhzx0qn7udWW
                  oJob = New ErrorLog_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcErrorLogRetryjhzx0qn7udWW
                  oJob = New ErrorLog_Retry(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcEventLogOvernightjhzx0qn7udWW
                  oJob = New EventLog_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcLoginSessionOvernightjhzx0qn7udWW
                  oJob = New LoginSession_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcMovementCalcIsCurrentjhzx0qn7udWW
                  oJob = New Movement_CalcIsCurrent(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcMovementPopulateCurrentStockjhzx0qn7udWW
                  oJob = New Movement_PopulateCurrentStock(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcOvernightjhzx0qn7udWW
                  oJob = New Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcProductCalcAvgCostPricejhzx0qn7udWW
                  oJob = New Product_CalcAvgCostPrice(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcProductLocationPopulatejhzx0qn7udWW
                  oJob = New ProductLocation_Populate(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcRefreshIndexesjhzx0qn7udWW
                  oJob = New RefreshIndexes(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcSalesOrderLineTotalPopulatejhzx0qn7udWW
                  oJob = New SalesOrderLineTotal_Populate(oJobExecution)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Supplement to cover the scenario where the JobID for the newly
                ' cloned database is different to the live database.
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcAddressDeleteOrphansWWQA
                  oJob = New Address_DeleteOrphans(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcBondedStockSaleSummaryPopulateWWQA
                  oJob = New BondedStockSaleSummary_Populate(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcBrokingBondedStockCalcStockQtyWWQA
                  oJob = New BrokingBondedStock_CalcStockQty(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcClientCalcBalanceWWQA
                  oJob = New Client_CalcBalance(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcClientPriceDaysSinceLastSaleWWQA
                  oJob = New ClientPrice_DaysSinceLastSale(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcDBUserDeleteIsNotVerifiedWWQA
                  oJob = New DBUser_DeleteIsNotVerified(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcErrorLogOvernightWWQA
                  oJob = New ErrorLog_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcErrorLogRetryWWQA
                  oJob = New ErrorLog_Retry(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcEventLogOvernightWWQA
                  oJob = New EventLog_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcLoginSessionOvernightWWQA
                  oJob = New LoginSession_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcMovementCalcIsCurrentWWQA
                  oJob = New Movement_CalcIsCurrent(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcMovementPopulateCurrentStockWWQA
                  oJob = New Movement_PopulateCurrentStock(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcOvernightWWQA
                  oJob = New Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcProductCalcAvgCostPriceWWQA
                  oJob = New Product_CalcAvgCostPrice(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcProductLocationPopulateWWQA
                  oJob = New ProductLocation_Populate(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcRefreshIndexesWWQA
                  oJob = New RefreshIndexes(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcSalesOrderLineTotalPopulateWWQA
                  oJob = New SalesOrderLineTotal_Populate(oJobExecution)
                ' The WWTEST set repeats the jhzx0qn7udWW and WWQA mapping one for one, in the
                ' same order.
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcAddressDeleteOrphansWWTEST
                  oJob = New Address_DeleteOrphans(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcBondedStockSaleSummaryPopulateWWTEST
                  oJob = New BondedStockSaleSummary_Populate(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcBrokingBondedStockCalcStockQtyWWTEST
                  oJob = New BrokingBondedStock_CalcStockQty(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcClientCalcBalanceWWTEST
                  oJob = New Client_CalcBalance(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcClientPriceDaysSinceLastSaleWWTEST
                  oJob = New ClientPrice_DaysSinceLastSale(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcDBUserDeleteIsNotVerifiedWWTEST
                  oJob = New DBUser_DeleteIsNotVerified(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcErrorLogOvernightWWTEST
                  oJob = New ErrorLog_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcErrorLogRetryWWTEST
                  oJob = New ErrorLog_Retry(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcEventLogOvernightWWTEST
                  oJob = New EventLog_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcLoginSessionOvernightWWTEST
                  oJob = New LoginSession_Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcMovementCalcIsCurrentWWTEST
                  oJob = New Movement_CalcIsCurrent(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcMovementPopulateCurrentStockWWTEST
                  oJob = New Movement_PopulateCurrentStock(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcOvernightWWTEST
                  oJob = New Overnight(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcProductCalcAvgCostPriceWWTEST
                  oJob = New Product_CalcAvgCostPrice(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcProductLocationPopulateWWTEST
                  oJob = New ProductLocation_Populate(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcRefreshIndexesWWTEST
                  oJob = New RefreshIndexes(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.ExecProcSalesOrderLineTotalPopulateWWTEST
                  oJob = New SalesOrderLineTotal_Populate(oJobExecution)
                ' An unmatched JobID leaves oJob as Nothing, so the message set here is what the
                ' result carries. The row's job name is used because there is no class to ask for
                ' one.
                Case Else
                  oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
                  oJobExecution.JobExecutionResult.JobErrorMessage = String.Format("The Exec Proc Job '{0}' was not recognised by the Job Manager", _
                   .Field(Of String)(DBScheduleJob.Fields.JOBNAME))
              End Select
            ' Custom jobs use the same three-set JobID scheme as the ExecProc branch, with their
            ' own Case Else.
            Case DAL.Constants.Enums.DBOperationSubType.Custom
              Select Case .Field(Of Integer?)(DBScheduleJob.Fields.JOBID)
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageExportjhzx0qn7udWW
                  oJob = New SageExport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageImportjhzx0qn7udWW
                  oJob = New SageImport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageQuickSyncjhzx0qn7udWW
                  oJob = New SageQuickSync(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportjhzx0qn7udWW
                  oJob = New WooCommerceExport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportFullSyncjhzx0qn7udWW
                  oJob = New WooCommerceExportFullSync(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportFullSyncPreviewjhzx0qn7udWW
                  oJob = New WooCommerceExportFullSyncPreview(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceSalesOrderImportjhzx0qn7udWW
                  oJob = New WooCommerceSalesOrderImport(oJobExecution)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Supplement to cover the scenario where the JobID for the newly
                ' cloned database is different to the live database.
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageExportWWQA
                  oJob = New SageExport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageImportWWQA
                  oJob = New SageImport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageQuickSyncWWQA
                  oJob = New SageQuickSync(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportWWQA
                  oJob = New WooCommerceExport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportFullSyncWWQA
                  oJob = New WooCommerceExportFullSync(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportFullSyncPreviewWWQA
                  oJob = New WooCommerceExportFullSyncPreview(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceSalesOrderImportWWQA
                  oJob = New WooCommerceSalesOrderImport(oJobExecution)
                ' The WWTEST set for custom jobs, with one Case per class as in the two sets
                ' above.
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageExportWWTEST
                  oJob = New SageExport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageImportWWTEST
                  oJob = New SageImport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomSageQuickSyncWWTEST
                  oJob = New SageQuickSync(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportWWTEST
                  oJob = New WooCommerceExport(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportFullSyncWWTEST
                  oJob = New WooCommerceExportFullSync(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceExportFullSyncPreviewWWTEST
                  oJob = New WooCommerceExportFullSyncPreview(oJobExecution)
                Case DAL.Constants.Enums.DBScheduleJob.CustomWooCommerceSalesOrderImportWWTEST
                  oJob = New WooCommerceSalesOrderImport(oJobExecution)
                Case Else
                  oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
                  oJobExecution.JobExecutionResult.JobErrorMessage = String.Format("The Custom Job '{0}' was not recognised by the Job Manager", _
                   .Field(Of String)(DBScheduleJob.Fields.JOBNAME))
              End Select
            ' Any subtype not listed above is aborted with the row's job name, and no job object
            ' is built.
            Case Else
              oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
              oJobExecution.JobExecutionResult.JobErrorMessage = String.Format("The Job '{0}' was not recognised by the Job Manager", .Field(Of String)(DBScheduleJob.Fields.JOBNAME))
          End Select

          ' Reached with oJob still Nothing when a Case Else fired; the result then already holds
          ' the error set there.
          If oJob IsNot Nothing Then
            ' TryExecute replaces the whole result object rather than updating it, so any Result
            ' or message set earlier on oJobExecution.JobExecutionResult is discarded. It receives
            ' the EventLogID produced by SaveEventLog above.
            oJobExecution.JobExecutionResult = oJob.TryExecute(oJobExecution.EventLogID)
          End If

        Catch ex As Exception
          ' An exception inside TryExecute prevents its assignment, so the result updated here is
          ' the one oJobExecution held before the run. The message joins the shared error prefix,
          ' two new lines and the exception text.
          oJobExecution.JobExecutionResult.Result = DAL.Constants.Enums.EventStatus.AbortedWithCriticalError
          oJobExecution.JobExecutionResult.JobErrorMessage = String.Format("{0} executing the Job:{1}{2}{3}", _
           AN_ERROR_OCCURRED_WHILE, vbNewLine, vbNewLine, ex.Message)
        Finally
          ' Clear the DB access objects that get set up to be used by the job
          ' to avoid data leaking between jobs & datasets.
          ' NB. this has to be done before CompleteJob() is called because that
          ' is where oIC.LastRunDateTime is saved into the DB!
          If oJob IsNot Nothing Then
            ' Runs whether the job finished, failed or threw, but only for a built job, and
            ' CompleteJob below always comes after this Finally.
            oJob.ClearAppDbService()
          End If
        End Try

        End If
      End With
    End If

    ' Complete the job & save the EventLog record
    oJobExecution.CompleteJob(_remoteServerCacheItem, If(oJob Is Nothing, Nothing, oJob.CustomJobName))

    ' The job is no longer required, so release it as the job execution
    ' could be tied up for a while.
    oJob = Nothing

    ' Returns the result from TryExecute when the job ran, otherwise the abort result set on
    ' whichever JobExecution was current; CompleteJob has already been called on every path that
    ' reaches this line.
    Return oJobExecution.JobExecutionResult

  End Function

#End Region

End Class
End Namespace
