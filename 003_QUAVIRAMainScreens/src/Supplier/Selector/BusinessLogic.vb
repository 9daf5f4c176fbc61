' Handles user actions in the supplier selection dialog through the Fields shared by the
' Configuration. A search edit clears any chosen supplier and asks the DataBinder to re-query the
' grid. Choosing a row, clearing or cancelling sets the dialog's DialogResult, which closes a
' modal WinForms form and leaves SupplierID and SupplierName for the caller to read. Handlers that
' can fail turn exceptions into the Configuration's abort-and-close state, and the Finally block
' then reports a critical screen error.
Namespace Supplier.Selector

Public Class BusinessLogic

#Region "Cache Relationships"
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Methods - Events - Form"

    Public Sub SearchTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                ' Re-queries only when the text differs from the last searched value or a filter
                ' changed, so leaving the box unchanged does no data work; SupplierID is cleared
                ' first so the new search is not narrowed to a preselected supplier.
                If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged Then
                    .SupplierID = Nothing
                    _cfg.DataBinder.Refresh_Grid()
                    ' Stores the current text as the baseline for the next HasTextChanged check.
                    .SearchTextBox.ResetPrevText()
                End If
            End With
        Catch cdex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(cdex.ErrorType, cdex.Message, Nothing, cdex.ParameterText, cdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
        Try
            With _cfg.Fields
                ' Only the select button acts; any other grid button name is ignored.
                If buttonName = Fields.Grid_Columns.SelectButton.Name Then
                    .SupplierID = row.Value(Fields.Grid_Columns.SupplierID)
                    .SupplierName = row.Value(Fields.Grid_Columns.SupplierName)
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End With
        Catch cdex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(cdex.ErrorType, cdex.Message, Nothing, cdex.ParameterText, cdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub ClearButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            .SupplierID = Nothing
            .SupplierName = Nothing
            ' Returns OK with both values Nothing, so the caller gets an empty choice rather than
            ' a cancel.
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End With
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            ' AndAlso binds tighter than OrElse, so this reads: Modal, or Execute with the button
            ' neither a data action nor modal; only then does a double-click act as select.
            If (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal OrElse Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Execute AndAlso
                Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
                Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
                ' This literal must equal SelectButton.Name for the handler to take the row.
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If
        End With
    End Sub

    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            ' F4 highlights clear and F11 highlights cancel; other keys are ignored.
            If e.KeyCode = Keys.F4 Then
                _cfg.Fields.MainClearButton.Highlight()
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            End If
        End With
    End Sub

#End Region

End Class

End Namespace
