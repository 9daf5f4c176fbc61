Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures

Namespace Jobs
  ''' <summary>
  ''' Brings the SQL Server logins, users, roles and permissions in line with DBUser, sends the
  ''' pending password-reset and two-factor setup emails, and then clears the Config flag that asks
  ''' for a security refresh.
  ''' </summary>
  Public Class SecurityRefresh : Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim jobHelperResult As JobHelperResult
      Dim procResult As ProcResult

#Region " ProcessAllSecurity "

      jobHelperResult = SecurityHelper.ProcessAllSecurity(_toAppDbService, AddressOf AddInfo, AddressOf AddWarning, AddressOf AddError)
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

#End Region

#Region " ProcessConfig_ClearSecurityRefresh "

      AddInfo("EXEC usp_Permissions_ProcessConfig_ClearSecurityRefresh")

      procResult = _toAppDbService.Config_ClearSecurityRefresh.Execute
      If Not procResult.Success Then Return Result(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

#End Region

      ' return results
      Return JobCompletionResult
    End Function
  End Class

End Namespace
