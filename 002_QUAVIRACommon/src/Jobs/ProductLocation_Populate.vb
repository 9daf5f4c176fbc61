' Runs ProductLocation_Populate for an optional product. Manual runs read ProductID from the job
' parameters, and scheduled runs pass Nothing. The call and its parameter are logged, and the
' ProcResult decides the job outcome.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Jobs
  Public Class ProductLocation_Populate : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim ProductID As Integer?
      ' Outside a schedule the ID comes from the parameters; a schedule then forces Nothing, so
      ' scheduled runs always pass NULL.
      If Not _jobExecution.IsSchedule Then ProductID = GetParameter(Of Integer?)("ProductID")
      If _jobExecution.IsSchedule Then ProductID = Nothing
      Dim procResult As ProcResult

#Region " ProcessProductLocation_Populate "

      AddInfo("EXEC usp_ProcessProductLocation_Populate")
      ' Nothing logs "@ProductID = NULL" and 12 logs "@ProductID = 12", after the
      ' GeneralHelpers.Space(3) prefix.
      AddInfo(String.Format("{0}@ProductID = {1}", GeneralHelpers.Space(3), If(ProductID?.ToString, "NULL")))

      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductLocation_Populate.Execute(ProductID)
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
