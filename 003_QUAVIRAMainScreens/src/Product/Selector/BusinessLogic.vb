' Handles user actions on the product selector dialog. Search changes reload the grid through the
' DataBinder. Select, row double-click and clear write ProductID and ProductFullName into the
' shared Fields and set the dialog's result, while cancel only sets the result. The handlers with
' a Try block turn a ScreenDataException or any other exception into the configuration's abort
' state, then report a critical screen error in Finally.
Namespace Product.Selector

Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "Control Events"

#Region "Tab"


#End Region

#End Region

    ''' <summary>
    ''' Wired to both Validated and EnterKeyPressed, and also called by DataBinder.Refresh_Grid with
    ''' Nothing arguments, so it must not use sender or e. Clearing ProductID before the reload
    ''' stops Refresh_Grid from reselecting the old product. A failed search throws out of
    ''' Refresh_Grid and lands in the Catch blocks below, which skips ResetPrevText.
    ''' </summary>
    Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                If .SearchTextBox.HasTextChanged Or .HasFiltersChanged Then
                    .ProductID = Nothing
                    _cfg.DataBinder.Refresh_Grid()
                    .SearchTextBox.ResetPrevText()
                End If
            End With

        Catch e1 As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(e1.ErrorType, e1.Message, , e1.ParameterText, e1.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception,,ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)

        Try

            With _cfg.Fields

                If buttonName = "GRID_SELECTBUTTON" Then
                    ' Both values come from the same row, so ProductID and ProductFullName stay
                    ' paired when the dialog result is set to OK.
                    .ProductID = row.Value(Fields.Grid_Columns.ProductID)
                    .ProductFullName = row.Value(Fields.Grid_Columns.ProductFullName)
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If

            End With

        Catch e1 As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(e1.ErrorType, e1.Message, , e1.ParameterText, e1.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception,,ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Returns OK with both ProductID and ProductFullName set to Nothing, so an OK result can also
    ''' mean the selection was cleared.
    ''' </summary>
    Public Sub ClearButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            .ProductID = Nothing
            .ProductFullName = Nothing
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End With

    End Sub


    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        _cfg.DialogForm.DialogResult = DialogResult.OK

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' A double-click acts as the select button only in two cases: the column's permission is
    ''' FullUse, or it is LimitedUse on a button that is neither a data action nor modal. Any other
    ''' permission makes the double-click do nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)


        With _cfg.Fields

            If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.FullUse Then
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            ElseIf Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.LimitedUse AndAlso Not Fields.Grid_Columns.SelectButton.IsDataAction _
                AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal Then
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If

        End With

    End Sub

    ''' <summary>
    ''' F4 and F11 only highlight the clear and cancel buttons; other keys are ignored here.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        With _cfg

            Select Case e.KeyCode
                Case Keys.F4
                    .Fields.MainClearButton.Highlight()
                Case Keys.F11
                    .Fields.MainCancelButton.Highlight()
            End Select

        End With

    End Sub

End Class

End Namespace
