' Runs Product_CalcAvgCostPrice with an optional ProductID and an IsOvernight flag. Manual runs
' read both from the job parameters. On a schedule, ProductID keeps its default of Nothing and
' IsOvernight is forced True. Both values are logged before the call, and the ProcResult then
' decides the outcome.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class Product_CalcAvgCostPrice : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim ProductID As Integer?
      ' On a schedule this line is skipped and no later line assigns ProductID, so the nullable
      ' local stays Nothing and the routine receives NULL.
      If Not _jobExecution.IsSchedule Then ProductID = GetParameter(Of Integer?)("ProductID")
      Dim IsOvernight As Boolean
      If Not _jobExecution.IsSchedule Then IsOvernight = GetParameter(Of Boolean)("IsOvernight")
      ' A schedule overrides the flag to True whatever the parameters say; on manual runs it is
      ' whatever GetParameter returns.
      If _jobExecution.IsSchedule Then IsOvernight = True
      Dim procResult As ProcResult

#Region " ProcessProduct_CalcAvgCostPrice "

      AddInfo("EXEC usp_ProcessProduct_CalcAvgCostPrice")
      AddInfo(String.Format("{0}@ProductID = {1}", GeneralHelpers.Space(3), If(ProductID?.ToString, "NULL")))
      ' The Boolean formats as True or False; unlike ProductID, it never logs as NULL.
      AddInfo(String.Format("{0}@IsOvernight = {1}", GeneralHelpers.Space(3), IsOvernight))

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_CalcAvgCostPrice.Execute(ProductID, IsOvernight)
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
