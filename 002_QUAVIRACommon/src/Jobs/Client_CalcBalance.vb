' Runs Client_CalcBalance for an optional client. Manual runs read ClientID from the job
' parameters, and scheduled runs send Nothing. The call and its parameter are logged, and the
' ProcResult decides whether the job fails or completes.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class Client_CalcBalance : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim ClientID As Integer?
      ' The parameter lookup happens only outside a schedule, and a schedule overrides ClientID to
      ' Nothing, so scheduled runs pass NULL.
      If Not _jobExecution.IsSchedule Then ClientID = GetParameter(Of Integer?)("ClientID")
      If _jobExecution.IsSchedule Then ClientID = Nothing
      Dim procResult As ProcResult

#Region " ProcessClient_CalcBalance "

      AddInfo("EXEC usp_ProcessClient_CalcBalance")
      ' A missing ClientID logs "@ClientID = NULL" and 7 logs "@ClientID = 7", after the
      ' GeneralHelpers.Space(3) prefix.
      AddInfo(String.Format("{0}@ClientID = {1}", GeneralHelpers.Space(3), If(ClientID?.ToString, "NULL")))

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute(ClientID)
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
