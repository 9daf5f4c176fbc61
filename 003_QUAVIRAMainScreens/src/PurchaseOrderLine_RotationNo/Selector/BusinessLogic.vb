' Handles the events of the rotation-number selector dialog and writes the user's choice into the
' shared Fields that the caller reads. A change to the search text or filters clears any chosen
' line ID and asks the DataBinder to requery the grid. Selecting a row, by button or by a
' permitted double-click, stores that row's line ID and rotation number and closes the dialog with
' OK. Clear also closes with OK, but with both values set to Nothing, while Cancel returns Cancel.
' Errors in the search and grid handlers are recorded on the configuration and then reported as a
' critical screen error.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security

Namespace PurchaseOrderLine_RotationNo.Selector

Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, set once in the constructor, which gives access to Fields, the
    ''' DataBinder and the dialog form.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The Controller wires this to both Validated and the Enter key, so either one can trigger the
    ''' requery.
    ''' </summary>
    Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                '-- If the value of the controls have changed, redisplay the screen content.
                If (.SearchTextBox.HasTextChanged OrElse .HasFiltersChanged) Then
                    ' The chosen line ID is cleared first because Refresh_Grid passes it to the
                    ' search, where it would narrow the results to the previously chosen line.
                    .PurchaseOrderLineID = Nothing
                    _cfg.DataBinder.Refresh_Grid()
                    ' The current text becomes the new baseline, so validating the same text again
                    ' does not requery.
                    .SearchTextBox.ResetPrevText()
                End If
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' which are passed on to the abort record.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            ' Finally runs on every path, so an abort flag set here or earlier still leads to the
            ' critical-error report.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Only "GRID_SELECTBUTTON" is acted on, and any other button name is ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As Grids.GridRow)
        Try
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_SELECTBUTTON"
                        '-- Set the screen data to the selected row only if we have selected a record.
                        .PurchaseOrderLineID = CType(row.Value(Fields.Grid_Columns.PurchaseOrderLineID), Integer?)
                        .RotationNo = CStr(row.Value(Fields.Grid_Columns.RotationNo))
                        ' Setting DialogResult on the modal form closes it, and the caller then
                        ' reads PurchaseOrderLineID and RotationNo from Fields.
                        DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                End Select
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub ClearButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Clear returns OK with both values Nothing, which lets the caller tell "no rotation
            ' number" apart from Cancel.
            .PurchaseOrderLineID = Nothing
            .RotationNo = Nothing
            DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
        End With
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' A double-click reuses the select path only if the select button is Editable, or Viewable and
    ''' neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As Grids.GridRow)
        With _cfg.Fields
            '-- Perform the Grid Row Default Action.
            '-- This will occur if the buttonName passed in matches the permission Group Right.
            If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse
               (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Viewable AndAlso
                Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
                Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If
        End With
    End Sub


    ''' <summary>
    ''' F4 and F11 each highlight a button and return, and all other keys are ignored.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg
            '-- Process the keys and call the necessary button processes.
            If e.KeyCode = Keys.F4 Then
                _cfg.Fields.MainClearButton.Highlight()
                Return
            End If
            If e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
                Return
            End If
        End With
    End Sub

End Class

End Namespace
