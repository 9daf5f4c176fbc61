' Runs a short Sage job that validates the local machine and then populates the export tables. It
' opens no connection and sends nothing itself, so it keeps the helper in a local variable and
' does not override Finalise.
Imports QUAVIRA.Common.Jobs.Models
Imports QUAVIRA.Common.Sage
Imports QUAVIRA.Common.Structures

Namespace Jobs

Public Class SageQuickSync
    Inherits BaseJob

#Region " Constructor "

    Public Sub New(ByVal jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

#End Region

#Region " Overrides "

    Public Overrides Function Execute() As JobExecutionResult

        ' A local variable is enough here because no later Finalise step needs this helper.
        Dim sageHelper As SageHelper = New SageHelper

        Dim jhr As JobHelperResult
        jhr = sageHelper.ValidateLocalMachine
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        AddInfo("Populating Export tables ...", True)
        jhr = sageHelper.PopulateExportTables
        If jhr.IsCriticalError Then
            Return Me(jhr)
        End If

        Return JobCompletionResult

    End Function

#End Region

End Class

End Namespace
