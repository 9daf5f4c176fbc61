' Does the work behind the two action buttons. Each asks for confirmation, queues a WooCommerce
' job through DBSchedule_Immediate, reports that the job was queued and refreshes the screen. The
' full export first checks that the configuration row names the live database. Every path returns
' an ICustomMethodResult (error, validation, cancel or success) that BusinessLogic stores and
' displays when it carries a message.
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos.Config
Imports QUAVIRA.Common.Helpers

Namespace WooCommerceExport.Details
	Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods
        Private _cfg As Configuration

		Friend Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

        Friend Function ExportToWebButton_Click(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                Dim configItem As QUAVIRA.Common.DAL.Silos.Config.CacheItem
                Dim result As ProcResult
                Dim DatabaseID As Integer?

                ' Check if the user is using the live database
                DatabaseID = Nothing
                ' Exactly one configuration row is expected. A failed read, or any result other
                ' than a single row, returns an error result before the user is asked anything.
                configItem = RENNONOR.DataLayer.Config.Get(DatabaseID)
                If Not configItem.Success Then
                    Return New CustomMethodError(configItem, _
                        "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\WooCommerceExport.Details\CustomMethods.vb", _
                        "ExportToWebButton_Click")
                ElseIf Not configItem.IsSingleRow Then
                    Return New CustomMethodSingleRowDataError(configItem, _
                        "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\WooCommerceExport.Details\CustomMethods.vb", _
                        "ExportToWebButton_Click")
                End If

                ' The nullable ID read from the first row is compared with DatabaseType.Live; a
                ' different database ID returns a validation result and nothing is queued.
                DatabaseID = configItem.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Config.Fields.DATABASEID)
                If DatabaseID <> DatabaseType.Live Then
                    Return New CustomMethodValidation("Only the Live QUAVIRA database can Sync with WooCommerce")
                End If

                ' Confirm that they wish to proceed
                If (MessageBoxHelper.ShowYesNo("Are you sure you want to execute the 'WooCommerce Export' process?") <> DialogResult.Yes) Then
                    ' Any answer other than Yes returns a cancel result and queues nothing.
                    Return New CustomMethodCancel()
                End If

                ' This only queues the job for later execution, so success here means the schedule
                ' entry was accepted, not that the export finished.
                result = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(DBScheduleType.WooCommerceFullSync)

                If Not result.Success Then
                    Return New CustomMethodError(result, _
                        "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\WooCommerceExport.Details\CustomMethods.vb", _
                        "ExportToWebButton_Click")
                Else
                    MessageBoxHelper.ShowOK("The 'WooCommerce Export' process has been queued for execution by the Job Manager Service")
                    ' Refresh reloads the event-log grid if its tab is selected, and this happens
                    ' before the success result is returned.
                    _cfg.Refresh()
                    Return New CustomMethodSuccess
                End If

            End With
        End Function

        ''' <summary>
        ''' Unlike the export, the preview skips the live-database check and asks only for
        ''' confirmation before queuing.
        ''' </summary>
        Friend Function SyncPreviewButton_Click(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                Dim result As ProcResult

                ' Confirm that they wish to proceed
                If (MessageBoxHelper.ShowYesNo("Are you sure you want to execute the 'WooCommerce Full Sync Preview' process?") <> DialogResult.Yes) Then
                    Return New CustomMethodCancel()
                End If

                ' The preview job type is queued; a failure returns an error result that carries
                ' the ProcResult.
                result = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(DBScheduleType.WooCommerceFullSyncPreview)

                If Not result.Success Then
                    Return New CustomMethodError(result, _
                        "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\WooCommerceExport.Details\CustomMethods.vb", _
                        "SyncPreviewButton_Click")
                Else
                    MessageBoxHelper.ShowOK("The 'WooCommerce Full Sync Preview' process has been queued for execution by the Job Manager Service")
                    _cfg.Refresh()
                    Return New CustomMethodSuccess
                End If

            End With
        End Function

    End Class
End Namespace
