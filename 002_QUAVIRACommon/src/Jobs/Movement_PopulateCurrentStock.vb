' Runs Movement_PopulateCurrentStock with five optional filters (client, location, product,
' purchase order and stock location) plus an IsScheduled flag. Manual runs read all six values
' from the job parameters. Scheduled runs pass Nothing for every filter and True for IsScheduled.
' Each value is logged in SQL-parameter form before the call, and the ProcResult then decides
' between failure and completion.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class Movement_PopulateCurrentStock : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim ClientID As Integer?
      ' Each filter is read from the job parameters only when the run is not scheduled; on a
      ' schedule the local stays unset until the overrides below.
      If Not _jobExecution.IsSchedule Then ClientID = GetParameter(Of Integer?)("ClientID")
      Dim LocationID As Integer?
      If Not _jobExecution.IsSchedule Then LocationID = GetParameter(Of Integer?)("LocationID")
      Dim ProductID As Integer?
      If Not _jobExecution.IsSchedule Then ProductID = GetParameter(Of Integer?)("ProductID")
      Dim PurchaseOrderID As Integer?
      If Not _jobExecution.IsSchedule Then PurchaseOrderID = GetParameter(Of Integer?)("PurchaseOrderID")
      Dim StockLocationID As Integer?
      If Not _jobExecution.IsSchedule Then StockLocationID = GetParameter(Of Integer?)("StockLocationID")
      Dim IsScheduled As Boolean
      ' A manual run that leaves IsScheduled out still needs GetParameter to supply a Boolean,
      ' because the local has no other assignment on that path.
      If Not _jobExecution.IsSchedule Then IsScheduled = GetParameter(Of Boolean)("IsScheduled")
      ' On a schedule, all five filters are Nothing and IsScheduled is True, so the routine always
      ' receives an unfiltered, scheduled call.
      If _jobExecution.IsSchedule Then ClientID = Nothing
      If _jobExecution.IsSchedule Then LocationID = Nothing
      If _jobExecution.IsSchedule Then ProductID = Nothing
      If _jobExecution.IsSchedule Then PurchaseOrderID = Nothing
      If _jobExecution.IsSchedule Then StockLocationID = Nothing
      If _jobExecution.IsSchedule Then IsScheduled = True
      Dim procResult As ProcResult

#Region " ProcessMovement_PopulateCurrentStock "

      AddInfo("EXEC usp_ProcessMovement_PopulateCurrentStock")
      ' A filter that is Nothing logs as NULL; for example, ProductID 15 logs "@ProductID = 15"
      ' after the GeneralHelpers.Space(3) prefix.
      AddInfo(String.Format("{0}@ClientID = {1}", GeneralHelpers.Space(3), If(ClientID?.ToString, "NULL")))
      AddInfo(String.Format("{0}@LocationID = {1}", GeneralHelpers.Space(3), If(LocationID?.ToString, "NULL")))
      AddInfo(String.Format("{0}@ProductID = {1}", GeneralHelpers.Space(3), If(ProductID?.ToString, "NULL")))
      AddInfo(String.Format("{0}@PurchaseOrderID = {1}", GeneralHelpers.Space(3), If(PurchaseOrderID?.ToString, "NULL")))
      AddInfo(String.Format("{0}@StockLocationID = {1}", GeneralHelpers.Space(3), If(StockLocationID?.ToString, "NULL")))
      ' IsScheduled is not nullable, so it is formatted directly as True or False rather than
      ' NULL.
      AddInfo(String.Format("{0}@IsScheduled = {1}", GeneralHelpers.Space(3), IsScheduled))

      ' The arguments are passed in the same order as they are logged, so the log lines mirror the
      ' call.
      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(ClientID, LocationID, ProductID, PurchaseOrderID, StockLocationID, IsScheduled)
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
