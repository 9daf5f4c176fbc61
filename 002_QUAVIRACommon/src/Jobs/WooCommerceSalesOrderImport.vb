' Imports WooCommerce sales orders through a WooCommerceHelper that logs through this job's
' AddInfo and AddError, with preview mode off. After Initialise, it runs the retry import before
' the fresh import, and a critical error at any step ends the job.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Helpers.WooCommerce
Imports QUAVIRA.Common.Jobs
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Structures


Namespace Jobs
  Public Class WooCommerceSalesOrderImport : Inherits BaseJob

    Private _wooCommerceHelper As WooCommerceHelper


    Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult
      Dim jobHelperResult As JobHelperResult

      ' False turns preview off, unlike the export preview job.
      _wooCommerceHelper = New WooCommerceHelper(AddressOf AddInfo, AddressOf AddError, False)

      jobHelperResult = _wooCommerceHelper.Initialise
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

      ' Retries run first, so a critical error there stops the new-order import from running at
      ' all.
      jobHelperResult = _wooCommerceHelper.ImportSalesOrders_Retry
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

      jobHelperResult = _wooCommerceHelper.ImportSalesOrders
      If jobHelperResult.IsCriticalError Then Return Result(jobHelperResult)

      Return JobCompletionResult
    End Function

  End Class
End Namespace
