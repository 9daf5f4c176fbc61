' Runs BrokingBondedStock_CalcStockQty for one optional sales order line. Manual runs take
' SalesOrderLineID from the job parameters, while scheduled runs pass Nothing. The job logs the
' call and its parameter, then maps the ProcResult to the job outcome.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class BrokingBondedStock_CalcStockQty : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim SalesOrderLineID As Integer?
      ' The parameter is read only on manual runs, and a schedule then forces Nothing, so a
      ' scheduled run never targets a single line.
      If Not _jobExecution.IsSchedule Then SalesOrderLineID = GetParameter(Of Integer?)("SalesOrderLineID")
      If _jobExecution.IsSchedule Then SalesOrderLineID = Nothing
      Dim procResult As ProcResult

#Region " ProcessBrokingBondedStock_CalcStockQty "

      AddInfo("EXEC usp_ProcessBrokingBondedStock_CalcStockQty")
      ' Nothing makes ?.ToString yield Nothing, so If substitutes "NULL"; a value of 42 logs
      ' "@SalesOrderLineID = 42" after the GeneralHelpers.Space(3) prefix.
      AddInfo(String.Format("{0}@SalesOrderLineID = {1}", GeneralHelpers.Space(3), If(SalesOrderLineID?.ToString, "NULL")))

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock_CalcStockQty.Execute(SalesOrderLineID)
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
