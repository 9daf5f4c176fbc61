' Handles the events of a client-picker dialog. A changed search clears the chosen client and
' reloads the grid. The grid's select button, or a permitted double-click, copies the row's
' ClientID and ClientName into Fields and closes the dialog with OK. Clear closes with OK and both
' values set to Nothing, and Cancel closes with Cancel. The add-client button hands off to
' CustomMethods. Guarded handlers pass ScreenDataException details, or code 19 for any other
' exception, to SetAbortAndClose, and their Finally block calls ScreenCriticalError when the abort
' flag is set.
Imports CloudStreet.WinForms.Controls.Grids

Namespace Client_WithAdd.Selector

  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub SearchTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg

          With _cfg.Fields

            ' The grid reloads only when the search text or the filters have changed. ClientID is
            ' cleared first so that an earlier pick does not survive the new result set.
            If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged Then
              .ClientID = Nothing
              _cfg.DataBinder.Refresh_Grid()
              ' The previous text is reset after the refresh, so a later validation with no edits
              ' skips the reload.
              .SearchTextBox.ResetPrevText()
            End If

          End With

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        ' ScreenDataException is caught before Exception so that its own error type and user
        ' message reach SetAbortAndClose instead of code 19.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        ' Finally runs on success as well, so any abort flag that is set at this point triggers
        ' the critical-error handling.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      Try
        With _cfg

          With _cfg.Fields
            ' Any other button name matches no Case and is ignored.
            Select Case buttonName
              Case Fields.Grid_Columns.SelectButton.Name
                ' The row values are cast directly, so ClientID becomes a nullable Integer.
                .ClientID = CType(row.Value(Fields.Grid_Columns.ClientID), Integer?)
                .ClientName = CType(row.Value(Fields.Grid_Columns.ClientName), String)
                _cfg.DialogForm.DialogResult = DialogResult.OK

            End Select
          End With

        End With
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub Main_AddClientButton_Click(sender As Object, e As EventArgs)
      Try
        ' The result is stored on _cfg before it is checked, and a user message is shown only when
        ' the result has one.
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddClientButton_Click(sender, e)
        If _cfg.CustomMethodResult.HasMessage Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        End If
      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Clear also returns OK, so a caller that gets OK can still find ClientID set to Nothing.
    ''' </summary>
    Public Sub ClearButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      With _cfg.Fields
        .ClientID = Nothing
        .ClientName = Nothing
        _cfg.DialogForm.DialogResult = DialogResult.OK
      End With

    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      ' Save returns OK without touching Fields, so whatever ClientID and ClientName were last set
      ' are kept.
      _cfg.DialogForm.DialogResult = DialogResult.OK

    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      _cfg.DialogForm.DialogResult = DialogResult.Cancel

    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        ' A double-click acts as a select under InsertUpdateDelete permission. Under View
        ' permission it does so only when the select button is neither a data action nor modal.
        If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.InsertUpdateDelete OrElse _
           (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.View AndAlso Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
          ' This literal must equal SelectButton.Name for Grid_ButtonClick to reach its Case.
          Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
        End If
      End With
    End Sub

    Public Sub KeyDown(ByVal e As KeyEventArgs)

      With _cfg
        ' F4 and F11 only highlight the Clear and Cancel buttons, and every other key is ignored.
        If e.KeyCode = Keys.F4 Then
          _cfg.Fields.MainClearButton.Highlight()
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        End If
      End With


    End Sub

  End Class

End Namespace
