Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Sage
Imports QUAVIRA.Common.Structures

Namespace Jobs

''' <summary>
''' Rebuilds the import tables from Sage: it clears them first, then fills customers, suppliers and
''' transactions, and finally the export tables.
''' </summary>
Public Class SageImport
    Inherits BaseJob

#Region " Private Properties "

    ''' <summary>
    ''' Created in Execute and used again by Finalise to close the connection.
    ''' </summary>
    Private _sageHelper As SageHelper

#End Region

#Region " Constructor "

    Public Sub New(ByVal jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Runs the steps in order and returns at the first critical error or failed clear; results
    ''' that are not critical let the job go on.
    ''' </summary>
    Public Overrides Function Execute() As JobExecutionResult
        _sageHelper = New SageHelper

        Dim jhr As JobHelperResult
        ' The machine check runs before any table is touched, so failing it leaves the existing
        ' import data in place.
        jhr = _sageHelper.ValidateLocalMachine

        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        ' Cleared before connecting, so a failed connection leaves the import tables empty.
        AddInfo("Clearing Import tables ...", True)
        Dim procResult As DAL.Framework.ProcResult
        procResult = RENNONOR.DataLayer.Sage_ImportClearTables.Execute
        If Not procResult.Success Then
            Return Me(procResult)
        End If

        AddInfo("Connecting to Sage", True)
        jhr = _sageHelper.OpenConnection
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Customers from Sage ...", True)
        ' The lambda forwards each progress message and its flag from the helper to the job log.
        jhr = _sageHelper.PopulateCustomersFromSage(Sub(m, r) AddInfo(m, r))
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Suppliers from Sage ...", True)
        jhr = _sageHelper.PopulateSuppliersFromSage(Sub(m, r) AddInfo(m, r))
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Transactions from Sage ...", True)
        ' Runs after customers and suppliers have been loaded.
        jhr = _sageHelper.PopulateTransactionsFromSage(Sub(m, r) AddInfo(m, r))
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Export tables ...", True)
        ' The export tables are filled only after customers, suppliers and transactions have all
        ' loaded.
        jhr = _sageHelper.PopulateExportTables
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        ' Reached only when no step returned a critical error.
        Return JobCompletionResult

    End Function

    Friend Overrides Sub Finalise()
        ' Closes the Sage connection that OpenConnection opened during Execute.
        _sageHelper.CloseConnection()
    End Sub

#End Region

End Class

End Namespace
