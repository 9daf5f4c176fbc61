' Handles the selector dialog's user actions: reloading the grid when the search changes, choosing
' a purchase order line from a grid button or a double-click, clearing the choice, and cancelling.
' Each handler writes the chosen values into Fields before it sets the dialog result, so the
' values are in place when the dialog closes. Errors become an abort on the Configuration. The
' Finally blocks report any abort that is flagged, whether it was raised here or earlier.
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrderLine.Selector

    ''' <summary>
    ''' Event handlers for the selector dialog. Setting DialogForm.DialogResult is what closes the
    ''' dialog; the caller reads PurchaseOrderLineID and PurchaseOrderLineNoText afterwards.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Wired to both Validated and EnterKeyPressed, so pressing Enter reloads the grid without
        ''' leaving the box. Nothing is fetched unless the text or a filter has changed.
        ''' </summary>
        Public Sub SearchTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If (.SearchTextBox.HasTextChanged OrElse .HasFiltersChanged) Then
                        ' Clearing the chosen line first makes Refresh_Grid search by text and
                        ' filters only. It also skips the Refresh_Grid step that reselects the
                        ' spawned line.
                        .PurchaseOrderLineID = Nothing

                        _cfg.DataBinder.Refresh_Grid()
                        .SearchTextBox.ResetPrevText()
                    End If
                End With

            Catch ex1 As ScreenDataException
                ' A ScreenDataException keeps its own error type and user message; any other
                ' exception is recorded as a code exception.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MainForm.ErrorTypeEnum.CodeException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            Try
                With _cfg.Fields
                    ' Only the select button acts; clicks on other grid buttons are ignored.
                    Select Case buttonName
                        Case "GRID_SELECTBUTTON"
                            .PurchaseOrderLineID = DirectCast(row.Value(Fields.Grid_Columns.PurchaseOrderLineID), Integer?)
                            .PurchaseOrderLineNoText = CType(row.Value(Fields.Grid_Columns.PurchaseOrderLineNoText), String)

                            ' OK closes the dialog with both values taken from the clicked row.
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    End Select
                End With

            Catch ex1 As ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, , ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MainForm.ErrorTypeEnum.CodeException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Returns OK with both values Nothing. The caller can tell this "no line" result apart
        ''' from Cancel, which leaves the values untouched.
        ''' </summary>
        Public Sub ClearButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                .PurchaseOrderLineID = Nothing
                .PurchaseOrderLineNoText = Nothing

                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
            End With
        End Sub

        ''' <summary>
        ''' Returns OK with the values as they currently stand, unlike Clear, which empties them
        ''' first.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub


        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click stands in for the select button when that button is Enabled, or
                ' when it is Visible and is neither a data action nor modal. For example, a
                ' Visible, modal button makes the double-click do nothing.
                If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse
                  (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible AndAlso
                   Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
                   Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
                End If
            End With
        End Sub

        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            With _cfg

                ' F4 and F11 only highlight the Clear and Cancel buttons; no other key is handled
                ' here.
                If (e.KeyCode = Windows.Forms.Keys.F4) Then
                    _cfg.Fields.MainClearButton.Highlight()
                ElseIf (e.KeyCode = Windows.Forms.Keys.F11) Then
                    _cfg.Fields.MainCancelButton.Highlight()
                End If

            End With

        End Sub

    End Class

End Namespace
