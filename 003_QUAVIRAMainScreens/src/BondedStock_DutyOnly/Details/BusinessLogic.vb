' Handles user actions for the bonded stock duty details screen through the Configuration it is
' given. Configuration forwards key presses here and calls the main-tab grid refresh. Controller
' wires grid button clicks to the button handler, which opens purchase order screens or the line
' editor for the clicked row.
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures

Namespace BondedStock_DutyOnly.Details
	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			Me._cfg = config
		End Sub


        Public Sub KeyDown(e As KeyEventArgs)

            ' Only F11 and Alt+C are singled out, and both just return early. A
            ' ScreenDataException keeps its own error type and messages, any other error becomes
            ' UnexpectedError, and the Finally shows the critical error once the abort flag is
            ' set.
            Try

                With Me._cfg

                    ' Disable function key hotkeys
                    '
                    If e.KeyCode = Keys.F11 Then Exit Sub

                    ' Disable the Alt+C (Cancel) shortcut.  This is because the main
                    ' "row maintenance form" operates in its own self-contained Edit
                    ' mode, within individual validated grid views, and this could be
                    ' quite confusing if partially validated in-place was removed,
                    ' and Alt+C caused the whole form to close.
                    '
                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                End With

            Catch ex As ScreenDataException
                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ErrorTypeCodes.UnexpectedError, , ex)
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub

		''' <summary>
		''' Called from Configuration.Refresh with null arguments when the Main tab is selected.
		''' Reloading is skipped only when the screen is initialised, the grid has no pending
		''' changes and the cached grid data is valid. Because IsInitialised is still False on the
		''' first show, that show always loads the grid.
		''' </summary>
		Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

			With Me._cfg

				If .Fields.Grid.IsInitialised = False Then .Fields.Grid.Initialise()
				If .IsInitialised = True AndAlso .Fields.Grid.IsDirty = False AndAlso Grid_DATA.IsValid = True Then Exit Sub

				.DataBinder.Refresh_Grid()
				.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Available

			End With

		End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With Me._cfg.Fields
                Select Case buttonName

                    ' Rows lacking a purchase order line ID are ignored; otherwise the row's
                    ' purchase order opens in its details screen.
                    Case "GRID_EDITPURCHASEORDERBUTTON"
                        If row(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = row(Fields.Grid_Columns.PurchaseOrderID)})
                    Case "GRID_EDITPURCHASEORDERLINEBUTTON"
                        If row(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        Dim e = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(PurchaseOrderLine.Editor.Configuration), New PurchaseOrderLine.Editor.SpawnParameters With {.PurchaseOrderLineID = row(Fields.Grid_Columns.PurchaseOrderLineID)})
                        ' The editor dialog is waited on, and the screen refreshes unless the user
                        ' cancelled. It also refreshes after a cancel when row version validation
                        ' was reported.
                        If e.Result <> System.Windows.Forms.DialogResult.Cancel OrElse e.HasRowVersionValidation Then
                            Me._cfg.Refresh()
                        End If

                    ' The duty buttons repeat the two actions above.
                    Case "GRID_EDITDUTYPURCHASEORDERBUTTON"
                        If row(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = row(Fields.Grid_Columns.PurchaseOrderID)})
                    Case "GRID_EDITDUTYPURCHASEORDERLINEBUTTON"
                        If row(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                        Dim e = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(PurchaseOrderLine.Editor.Configuration), New PurchaseOrderLine.Editor.SpawnParameters With {.PurchaseOrderLineID = row(Fields.Grid_Columns.PurchaseOrderLineID)})
                        If e.Result <> System.Windows.Forms.DialogResult.Cancel OrElse e.HasRowVersionValidation Then
                            Me._cfg.Refresh()
                        End If


                End Select

            End With

        End Sub

    End Class
End Namespace
