' Hooks for the Sage export details screen, all working through the Configuration passed to the
' constructor. After a refresh, PostRefresh writes record counts into the tab captions and then
' copies two event-log flags into the screen fields. Each of the three buttons follows the same
' path: ask for confirmation, switch to the EventLog tab, lock the screen, run a numbered local
' job, refresh, report success and unlock. The buttons differ only in the job number and the
' message text.
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace SageExport.Details

    Public Class CustomMethods

        Inherits CloudStreet.WinForms.Base.CustomMethods

#Region "Fields"
        
        ''' <summary>
        ''' Set once by the constructor; every hook reads Fields, Refresh or BusinessLogic through
        ''' it.
        ''' </summary>
        Private _cfg As Configuration

#End Region

#Region "Properties"

#End Region

#Region "Construction"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "User Hooks"

        ''' <summary>
        ''' The tab counts are applied first. If that fails, the error is returned before the flags
        ''' are touched, so they keep their previous values.
        ''' </summary>
        Friend Function PostRefresh() As ICustomMethodResult

            Dim fields = _cfg.Fields

            'Refresh the tab record counts
            Dim customTabCountResult = Me.ApplyCustomTabCount()
            If Not customTabCountResult.Success Then
                Return customTabCountResult
            End If
            ' Both flags are reset before the event log is read, so an empty result leaves them
            ' False rather than stale from the last refresh.
            fields.IsCriticalError = False
            fields.IsAllPending = False

            Dim item As CacheItem = DataLayer.EventLog_Sage.Get()
            If Not item.Success Then
                Return New CustomMethodError(item)
            End If

            ' Only the first row of the result is read; any further rows are ignored.
            If Not item.IsEmpty Then
                fields.IsCriticalError = Data.DataRowExtensions.Field(Of Boolean)(item.Data.Rows(0), EventLog_Sage.Fields.IsCriticalError)
                fields.IsAllPending = Data.DataRowExtensions.Field(Of Boolean)(item.Data.Rows(0), EventLog_Sage.Fields.IsAllPending)
            End If

            'Return the success code
            Return New CustomMethodSuccess()

        End Function

        ''' <summary>
        ''' The Quick Sync button runs local job 33. Answering anything other than Yes returns a
        ''' cancel result before the tab switch or the lock happen.
        ''' </summary>
        Friend Function QuickSyncButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            Dim fields = _cfg.Fields
            If MessageBoxHelper.ShowYesNo("Are you sure you want to run the 'Sage Quick Sync' process?") <> DialogResult.Yes Then
                'If they cancel, then we obviously don't want to execute the process
                Return New CustomMethodCancel()
            End If

            ' The EventLog tab is selected before the job runs, so it is the visible tab when the
            ' refresh that follows the job completes.
            fields.Tabs.SelectTab("EventLog")

            'Execute the Job
            Me.LockScreen()
            ' Refresh runs whatever the job returns, so the screen shows what the job left behind.
            ' A False result only suppresses the completion message, and the method still returns
            ' success.
            Dim result As Boolean = MainFormHelpers.ExecuteLocalJob(33, Nothing)
            _cfg.Refresh()
            If result Then
                Call MessageBoxHelper.ShowOK("The 'Sage Quick Sync' process has completed successfully")
            End If
            Me.UnlockScreen()

            Return New CustomMethodSuccess()

        End Function

        ''' <summary>
        ''' The Full Sync button runs local job 32; otherwise it is identical to the Quick Sync
        ''' handler.
        ''' </summary>
        Friend Function FullSyncButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            Dim fields = _cfg.Fields

            'Prompt the User before executing this
            If MessageBoxHelper.ShowYesNo("Are you sure you want to run the 'Sage Full Sync' process?") <> DialogResult.Yes Then
                'If they cancel, then we obviously don't want to execute the process
                Return New CustomMethodCancel()
            End If

            fields.Tabs.SelectTab("EventLog")

            'Execute the Job
            Me.LockScreen()
            Dim result As Boolean = MainFormHelpers.ExecuteLocalJob(32, Nothing)
            _cfg.Refresh()
            If result Then
                Call MessageBoxHelper.ShowOK("The 'Sage Full Sync' process has completed successfully")
            End If
            Me.UnlockScreen()

            Return New CustomMethodSuccess()

        End Function

        ''' <summary>
        ''' The Sage Export button runs local job 31; otherwise it is identical to the other two
        ''' button handlers.
        ''' </summary>
        Friend Function ExportToSageButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

            Dim fields = _cfg.Fields

            'Prompt the User before executing this
            If MessageBoxHelper.ShowYesNo("Are you sure you want to run the 'Sage Export' process?") <> DialogResult.Yes Then
                'If they cancel, then we obviously don't want to execute the process
                Return New CustomMethodCancel()
            End If

            fields.Tabs.SelectTab("EventLog")

            'Execute the Job
            Me.LockScreen()
            Dim result As Boolean = MainFormHelpers.ExecuteLocalJob(31, Nothing)
            _cfg.Refresh()
            If result Then
                Call MessageBoxHelper.ShowOK("The 'Sage Export' process has completed successfully")
            End If
            Me.UnlockScreen()

            Return New CustomMethodSuccess()

        End Function

        ''' <summary>
        ''' Builds six tab captions from the first row of Sage_RecordCount. For example, a
        ''' CustomerCount of 12 gives "Customers (12)". Each caption pairs a fixed tab name with its
        ''' own count column.
        ''' </summary>
        Private Function ApplyCustomTabCount() As ICustomMethodResult

            Dim fields = _cfg.Fields

            Dim item As CacheItem = DataLayer.Sage_RecordCount.Get()
            If Not item.Success Then
                Return New CustomMethodError(item)
            End If

            If Not item.IsEmpty Then
                Dim row As Data.DataRow = item.Data.Rows(0)
                fields.Tabs.SetCaption("Sage_ExportCustomer", "Customers (" & Data.DataRowExtensions.Field(Of Integer)(row, Sage_RecordCount.Fields.CustomerCount).ToString() & ")")
                fields.Tabs.SetCaption("Sage_ExportSupplier", "Suppliers (" & Data.DataRowExtensions.Field(Of Integer)(row, Sage_RecordCount.Fields.SupplierCount).ToString() & ")")
                fields.Tabs.SetCaption("Sage_ExportSalesInvoice", "Sales (" & Data.DataRowExtensions.Field(Of Integer)(row, Sage_RecordCount.Fields.SalesInvoiceCount).ToString() & ")")
                fields.Tabs.SetCaption("Sage_ExportClientReceipt", "Receipts (" & Data.DataRowExtensions.Field(Of Integer)(row, Sage_RecordCount.Fields.ClientReceiptCount).ToString() & ")")
                fields.Tabs.SetCaption("Sage_ExportSupplierInvoice", "Purchases (" & Data.DataRowExtensions.Field(Of Integer)(row, Sage_RecordCount.Fields.SupplierInvoiceCount).ToString() & ")")
                fields.Tabs.SetCaption("Sage_ExportJournal", "Journal Entries (" & Data.DataRowExtensions.Field(Of Integer)(row, Sage_RecordCount.Fields.JournalCount).ToString() & ")")
            Else
                fields.Tabs.SetCaption("Sage_ExportCustomer", "Customers")
                fields.Tabs.SetCaption("Sage_ExportSupplier", "Suppliers")
                fields.Tabs.SetCaption("Sage_ExportSalesInvoice", "Sales")
                fields.Tabs.SetCaption("Sage_ExportClientReceipt", "Receipts")
                fields.Tabs.SetCaption("Sage_ExportSupplierInvoice", "Purchases")
                fields.Tabs.SetCaption("Sage_ExportJournal", "Journal Entries")
            End If

            Return New CustomMethodSuccess()

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Marks the main form as locked, then has the event log re-evaluate its control
        ''' permissions so its controls pick up the new lock state.
        ''' </summary>
        Private Sub LockScreen()
            MainForm.IsLocked = True
            _cfg.BusinessLogic.EventLog_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.View)
        End Sub

        ''' <summary>
        ''' Mirrors LockScreen: the flag is cleared before permissions are re-evaluated, so the
        ''' event log controls see the unlocked state.
        ''' </summary>
        Private Sub UnlockScreen()
            MainForm.IsLocked = False
            _cfg.BusinessLogic.EventLog_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.View)
        End Sub

#End Region

    End Class

End Namespace
