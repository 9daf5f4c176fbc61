' Runs a fixed sequence of Sage steps: validate the local machine, connect, send customers,
' populate the customer import table, and then do the same for suppliers. It then sends
' transactions and populates the export tables. Each step is checked at once, and the first
' critical error or failed procedure returns from Execute, so no later step runs. The helper is
' kept in a field so Finalise can close the connection that Execute opened.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Sage
Imports QUAVIRA.Common.Structures

Namespace Jobs

Public Class SageExport
    Inherits BaseJob

#Region " Private Properties "

    ''' <summary>
    ''' Created at the start of Execute and used by Finalise to close the Sage connection.
    ''' </summary>
    Private _sageHelper As SageHelper

#End Region

#Region " Constructor "
    Public Sub New(ByVal jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub
#End Region

#Region " Overrides "

    Public Overrides Function Execute() As JobExecutionResult

        _sageHelper = New SageHelper

        Dim jhr As JobHelperResult
        jhr = _sageHelper.ValidateLocalMachine
        If jhr.IsCriticalError Then
            ' An early return here and after each later step means that any failure skips
            ' everything after it.
            Return Me(jhr)
        End If

        AddInfo("Connecting to Sage", True)
        jhr = _sageHelper.OpenConnection
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Sending Customers to Sage ...", True)
        ' The lambda lets the helper report progress through this job's AddInfo while it sends.
        jhr = _sageHelper.SendCustomersToSage(Sub(m, r) AddInfo(m, r))
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Customer Import table ...", True)
        Dim procResult As DAL.Framework.ProcResult
        ' Runs only after customers have been sent without a critical error.
        procResult = RENNONOR.DataLayer.Sage_PopulateImportCustomer.Execute
        If Not procResult.Success Then
            Return Me(procResult)
        End If

        AddInfo("Sending Suppliers to Sage ...", True)
        jhr = _sageHelper.SendSuppliersToSage(Sub(m, r) AddInfo(m, r))
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Supplier Import table ...", True)
        procResult = RENNONOR.DataLayer.Sage_PopulateImportSupplier.Execute
        If Not procResult.Success Then
            Return Me(procResult)
        End If

        AddInfo("Sending Transactions to Sage ...", True)
        ' Unlike the other steps, the transaction send also receives AddError as a callback.
        jhr = _sageHelper.SendTransactionsToSage(Sub(m) AddError(m), Sub(m, r) AddInfo(m, r))
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Export tables ...", True)
        jhr = _sageHelper.PopulateExportTables
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        ' Reached only when every step above passed its check.
        Return JobCompletionResult

    End Function

    Friend Overrides Sub Finalise()
        _sageHelper.CloseConnection()
    End Sub

#End Region

End Class

End Namespace
