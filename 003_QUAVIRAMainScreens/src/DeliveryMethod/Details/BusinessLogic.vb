' Runs the delivery method details screen. It reacts to key presses, field edits, grid edits and
' button clicks, and keeps each control's permission in step with three things: whether the data
' is dirty, whether it is valid, and which delivery cost type is selected. All work goes through
' the shared _cfg configuration: its Fields expose the controls, and its DataBinder loads, saves,
' deletes and holds the main dirty flag. An edit marks the binder or a grid dirty, and then the
' tab's RefreshControlPermissions method locks or frees the rest of the application and enables
' save and cancel. RefreshState separately derives a State from the record and its cost type and
' sets read-only or locked state permissions on fields and tabs. Several handlers send failures to
' SetAbortAndClose, and a Finally block then reports a critical screen error to the main form.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace DeliveryMethod.Details
    ''' <summary>
    ''' Holds no screen data of its own beyond the last computed State and three per-tab dirty
    ''' markers; everything else is read from or written to _cfg on each call.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Screen configuration supplied by the constructor. Every control, the data binder, the
        ''' cache refresh and the abort flag are reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last State computed by RefreshState. Nothing else in this class assigns it, so
        ''' CurrentState only reflects the screen after RefreshState has run.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration. Permissions, state and grids are set up later by the
        ''' event handlers and refresh calls.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Any tab switch triggers a full _cfg.Refresh, not just a reload of the newly shown tab's
        ''' grid.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub

#Region "Key Presses"

        ''' <summary>
        ''' Maps function keys and Alt combinations to navigation, focus, save and cancel. Each
        ''' branch ends with Exit Sub, so a single key press fires at most one action.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg


                    ' F7 and F8 both move focus from the screen's active control through
                    ' SelectNextControl, with False and True respectively as the second argument.
                    If e.KeyCode = Keys.F7 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                        Exit Sub

                    End If

                    If e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                        Exit Sub

                    End If

                    If e.KeyCode = Keys.F12 Then

                        ' Shortcut key so select themain save button
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
                        ' F12 only moves focus to the save button of the visible tab and does not
                        ' save. The tab names compared here must match the tab keys; if another
                        ' tab is selected, nothing is focused.
                        If .Fields.Tabs.SelectedTab = "DeliveryItemCost" Then _cfg.Fields.DeliveryItemCostSaveButton.Select()
                        If .Fields.Tabs.SelectedTab = "DeliveryBandCost" Then _cfg.Fields.DeliveryBandCostSaveButton.Select()

                        Exit Sub

                    End If

                    ' Alt+S saves only when the visible tab's save button has Full permission. The
                    ' button is selected first so focus leaves the field being edited, and then
                    ' the click handler runs with Nothing arguments, which it ignores.
                    If e.Alt And e.KeyCode = Keys.S Then

                        ' Quick save any changes on pressing control s
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                        If .Fields.DeliveryItemCostSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "DeliveryItemCost" Then
                            .Fields.DeliveryItemCostSaveButton.Select()
                            .BusinessLogic.DeliveryItemCostSaveButton_Click(Nothing, Nothing)
                        End If

                        If .Fields.DeliveryBandCostSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "DeliveryBandCost" Then
                            .Fields.DeliveryBandCostSaveButton.Select()
                            .BusinessLogic.DeliveryBandCostSaveButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub

                    End If

                    ' F11 mirrors F12 but focuses the cancel button of the visible tab.
                    If e.KeyCode = Keys.F11 Then

                        ' Shortcut key so select the cancel button
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "DeliveryItemCost" Then _cfg.Fields.DeliveryItemCostCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "DeliveryBandCost" Then _cfg.Fields.DeliveryBandCostCancelButton.Select()
                        Exit Sub

                    End If

                    ' Alt+C runs the same CancelButton_Click for all three tabs. Its effect
                    ' depends on whether the record exists, not on which tab is showing.
                    If e.Alt And e.KeyCode = Keys.C Then

                        ' Quick cancel any changes on presing control c
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                        If .Fields.DeliveryItemCostCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "DeliveryItemCost" Then
                            .Fields.DeliveryItemCostCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                        If .Fields.DeliveryBandCostCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "DeliveryBandCost" Then
                            .Fields.DeliveryBandCostCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub

                    End If

                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, and all of these are passed on unchanged.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded under the fixed code 19 with the exception
                ' itself attached.
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                ' Running in Finally means the critical error is raised whenever the abort flag is
                ' set, including when code called inside the Try set it without throwing.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Grid Data Bindings"

        ''' <summary>
        ''' Initialises the grid on first use. The rebind is skipped only when the screen is
        ''' initialised, the grid is not dirty and the cached grid data reports valid. Otherwise the
        ''' grid is rebound from the data binder and given Full dependency permission. For example,
        ''' returning to the tab with a dirty grid does not take the early exit, so
        ''' Refresh_DeliveryItemCostGrid runs.
        ''' </summary>
        Public Sub RefreshGrids_DeliveryItemCostTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.DeliveryItemCostGrid.IsInitialised Then _cfg.Fields.DeliveryItemCostGrid.Initialise()

            If _cfg.IsInitialised AndAlso Not _cfg.Fields.DeliveryItemCostGrid.IsDirty AndAlso DeliveryItemCostGrid_DATA.IsValid() Then Exit Sub

            _cfg.DataBinder.Refresh_DeliveryItemCostGrid()
            _cfg.Fields.DeliveryItemCostGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

        End Sub

        ''' <summary>
        ''' Same load-or-skip rule as the item-cost tab, applied to the band-cost grid and its
        ''' cached data.
        ''' </summary>
        Public Sub RefreshGrids_DeliveryBandCostTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.DeliveryBandCostGrid.IsInitialised Then _cfg.Fields.DeliveryBandCostGrid.Initialise()

            If _cfg.IsInitialised AndAlso Not _cfg.Fields.DeliveryBandCostGrid.IsDirty AndAlso DeliveryBandCostGrid_DATA.IsValid() Then Exit Sub

            _cfg.DataBinder.Refresh_DeliveryBandCostGrid()
            _cfg.Fields.DeliveryBandCostGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

        End Sub

#End Region

#Region "Grid Changed"

        ''' <summary>
        ''' Writes the row's own validity into its ISVALID column so that
        ''' DeliveryItemCostGrid_IsValid can find invalid rows by scanning the data table. If row is
        ''' Nothing, that step is skipped but the tab's permissions are still refreshed.
        ''' </summary>
        Public Sub DeliveryItemCostGrid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then row.Value(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISVALID) = DeliveryItemCostGrid_RowIsValid(row)
            DeliveryItemCost_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.CellChanged, _cfg.Fields.DeliveryItemCostGrid.Name)
        End Sub

        ''' <summary>
        ''' Band-cost version of the item-cost grid change handler: it stores row validity in
        ''' ISVALID and then refreshes the band tab's save and cancel permissions.
        ''' </summary>
        Public Sub DeliveryBandCostGrid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then row.Value(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISVALID) = DeliveryBandCostGrid_RowIsValid(row)
            DeliveryBandCost_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.CellChanged, _cfg.Fields.DeliveryBandCostGrid.Name)
        End Sub

#End Region

#Region "Grid Cell Editor Initialised"

        ''' <summary>
        ''' When an editor opens on a row that has no DeliveryItemCostID yet, meaning a row not
        ''' stored, the current DeliveryMethodID is stamped into it so the new row belongs to this
        ''' method. Rows that are already stored, or that already carry a method ID, are left alone.
        ''' </summary>
        Public Sub DeliveryItemCostGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If row.Value(Fields.DeliveryItemCostGrid_Columns.DeliveryItemCostID) Is Nothing Then
                    If row.Value(Fields.DeliveryItemCostGrid_Columns.DeliveryMethodID) Is Nothing Then
                        row.Value(Fields.DeliveryItemCostGrid_Columns.DeliveryMethodID) = .DeliveryMethodID
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Band-cost version of the item-cost editor setup: an unsaved row with no DeliveryMethodID
        ''' gets the screen's current method ID.
        ''' </summary>
        Public Sub DeliveryBandCostGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If row.Value(Fields.DeliveryBandCostGrid_Columns.DeliveryBandCostID) Is Nothing Then
                    If row.Value(Fields.DeliveryBandCostGrid_Columns.DeliveryMethodID) Is Nothing Then
                        row.Value(Fields.DeliveryBandCostGrid_Columns.DeliveryMethodID) = .DeliveryMethodID
                    End If

                End If
            End With
        End Sub

#End Region

#Region "Grid Button Click"

        ''' <summary>
        ''' Only the delete button name is handled; any other button name falls through the Select
        ''' Case and does nothing. The handler acts on the grid's CurrentRow, not on the row
        ''' argument.
        ''' </summary>
        Public Sub DeliveryItemCostGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields

                Select Case buttonName

                    Case "DELIVERYITEMCOSTGRID_DELETEBUTTON"

                        ' A row that was not added in this session but has no ID cannot be matched
                        ' to a stored record, so the user is told and nothing changes.
                        If Not .DeliveryItemCostGrid.CurrentRow.IsAdded Then
                            If .DeliveryItemCostGrid.CurrentRow.Value(Fields.DeliveryItemCostGrid_Columns.DeliveryItemCostID) Is Nothing Then
                                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                                Exit Sub
                            End If
                        End If

                        ' A row with no ID (Nothing or DBNull) is removed outright. A stored row
                        ' only has its ISDELETED flag flipped, so a second click restores it
                        ' before saving.
                        If .DeliveryItemCostGrid.CurrentRow.Value(Fields.DeliveryItemCostGrid_Columns.DeliveryItemCostID) Is Nothing OrElse .DeliveryItemCostGrid.CurrentRow.Value(Fields.DeliveryItemCostGrid_Columns.DeliveryItemCostID) Is System.DBNull.Value Then
                            .DeliveryItemCostGrid.DeleteCurrentRow()
                        Else
                            .DeliveryItemCostGrid.CurrentRow.Value(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISDELETED) = Not .DeliveryItemCostGrid.CurrentRow.Value(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISDELETED)
                        End If

                        ' Marking the grid dirty and rerunning GridChanged revalidates the row and
                        ' updates save and cancel. A row flagged deleted always counts as valid,
                        ' so deleting a bad row can unlock save.
                        .DeliveryItemCostGrid.RepaintCurrentRow()
                        .DeliveryItemCostGrid.IsDirty = True
                        DeliveryItemCostGrid_GridChanged(.DeliveryItemCostGrid, .DeliveryItemCostGrid.CurrentRow)

                End Select

            End With
        End Sub

        ''' <summary>
        ''' Band-cost delete button handling: the same remove-or-toggle rule as the item-cost grid,
        ''' keyed on DeliveryBandCostID.
        ''' </summary>
        Public Sub DeliveryBandCostGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields

                Select Case buttonName

                    Case "DELIVERYBANDCOSTGRID_DELETEBUTTON"

                        ' A row that was not newly added yet has no DeliveryBandCostID is refused
                        ' with a message instead of being removed or flagged.
                        If Not .DeliveryBandCostGrid.CurrentRow.IsAdded Then
                            If .DeliveryBandCostGrid.CurrentRow.Value(Fields.DeliveryBandCostGrid_Columns.DeliveryBandCostID) Is Nothing Then
                                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                                Exit Sub
                            End If
                        End If

                        ' An unsaved band row disappears at once. A stored one toggles ISDELETED,
                        ' so clicking delete again on it undoes the pending delete.
                        If .DeliveryBandCostGrid.CurrentRow.Value(Fields.DeliveryBandCostGrid_Columns.DeliveryBandCostID) Is Nothing OrElse .DeliveryBandCostGrid.CurrentRow.Value(Fields.DeliveryBandCostGrid_Columns.DeliveryBandCostID) Is System.DBNull.Value Then
                            .DeliveryBandCostGrid.DeleteCurrentRow()
                        Else
                            .DeliveryBandCostGrid.CurrentRow.Value(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISDELETED) = Not .DeliveryBandCostGrid.CurrentRow.Value(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISDELETED)
                        End If

                        ' Repaint shows the new deleted look, IsDirty makes the tab count as
                        ' dirty, and GridChanged recomputes ISVALID and the tab's button
                        ' permissions.
                        .DeliveryBandCostGrid.RepaintCurrentRow()
                        .DeliveryBandCostGrid.IsDirty = True
                        DeliveryBandCostGrid_GridChanged(.DeliveryBandCostGrid, .DeliveryBandCostGrid.CurrentRow)

                End Select

            End With
        End Sub

#End Region

#Region "Grid Row Click"

        ''' <summary>
        ''' Clicking the error button column shows the error stored on that row, but only when the
        ''' row's error flag is set. Clicks on other columns do nothing.
        ''' </summary>
        Friend Sub DeliveryItemCostGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields


                If column.Equals(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORFLAG)) Then
                    ' When the row's error text is empty, a generic message is shown instead of a
                    ' blank box.
                    If row.Value(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(Fields.DeliveryItemCostGrid_Columns.COLUMN_ERRORTEXT), String))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If

                End If

            End With
        End Sub

        ''' <summary>
        ''' Band-cost version of the error popup: only a click on the error button column of a
        ''' flagged row shows a message.
        ''' </summary>
        Friend Sub DeliveryBandCostGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields


                If column.Equals(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(Fields.DeliveryBandCostGrid_Columns.COLUMN_ERRORTEXT), String))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If

                End If

            End With
        End Sub

#End Region

#Region "Fields Changed"

        ''' <summary>
        ''' Changing the cost type clears every flat, packing and shipping cost field, whether or
        ''' not a type is now selected, so amounts entered for the previous type do not carry over.
        ''' The screen is then marked dirty and its permissions and state are recomputed.
        ''' </summary>
        Public Sub DeliveryCostTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .FlatCostTextBox.Value = Nothing
                    If .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .FlatCostTextBox.Value = Nothing
                    If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo12ItemTextBox.Value = Nothing
                    If .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo12ItemTextBox.Value = Nothing
                    If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo1ItemTextBox.Value = Nothing
                    If .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo1ItemTextBox.Value = Nothing
                    If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo3ItemTextBox.Value = Nothing
                    If .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo3ItemTextBox.Value = Nothing
                    If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo6ItemTextBox.Value = Nothing
                    If .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .PackingCostUpTo6ItemTextBox.Value = Nothing
                    If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .ShippingCostFirstBatchTextBox.Value = Nothing
                    If .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .ShippingCostFirstBatchTextBox.Value = Nothing
                    If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .ShippingCostSubsequentBatchTextBox.Value = Nothing
                    If .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then .ShippingCostSubsequentBatchTextBox.Value = Nothing

                    ' Dirty is set after the fields are cleared, so the Main tab's save and cancel
                    ' reflect the cleared values.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                    ' RefreshState runs last so the cost fields become read-only or editable to
                    ' match the newly chosen type.
                    RefreshState()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Any edit of the name marks the binder dirty and re-evaluates the Main tab's permissions.
        ''' The first edit after a clean state switches the application into its modal, locked mode.
        ''' </summary>
        Public Sub DeliveryMethodNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Main_IsValid checks this name for a value, so each keystroke can lock or
                    ' unlock the save button.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Flat cost edits only mark the screen dirty. The flat cost value itself plays no part in
        ''' Main_IsValid.
        ''' </summary>
        Public Sub FlatCostTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' A checkbox toggle is reported as a TextChanged interaction.
        ''' Main_RefreshControlPermissions does not read the interaction type, so the label has no
        ''' effect there.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Each packing and shipping cost box below repeats the same dirty-and-refresh pattern as
        ''' the name box, each with its own error handling.
        ''' </summary>
        Public Sub PackingCostUpTo12ItemTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub PackingCostUpTo1ItemTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub PackingCostUpTo3ItemTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub PackingCostUpTo6ItemTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ShippingCostFirstBatchTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern as the other cost boxes. These batch fields are only editable when
        ''' RefreshState leaves them writable for a batch cost type.
        ''' </summary>
        Public Sub ShippingCostSubsequentBatchTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TextChanged)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Refresh Control Permissions"

        ''' <summary>
        ''' Dirty value the Main tab last applied. Modal locking changes only when the current dirty
        ''' value differs from this one, which avoids resetting menus and windows on every
        ''' keystroke.
        ''' </summary>
        Dim _wasDirty As Boolean
        ''' <summary>
        ''' Reads dirty from the data binder and validity from Main_IsValid. On a change of dirty
        ''' state, it sets MainForm.IsModal and the permissions of other windows, menus, other tabs
        ''' and the delete button. It then sets save and cancel on every call. The
        ''' userInteractionType and gridName parameters are not read here.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                ' Only modify the permissions if the data have changed!!
                Dim isValid As Boolean = True
                If Not Main_IsValid() Then isValid = False

                ' If we went from a clean to a dirty state then change all readonly/locked screen controls
                If isDirty <> _wasDirty Then

                    ' The marker is updated before the controls are changed, so a later call with
                    ' the same dirty value skips this block.
                    _wasDirty = isDirty
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isDirty

                    ' Alter modal permissiontype
                    Dim permission As CloudStreet.WinForms.Security.PermissionType
                    Dim deletePermission As CloudStreet.WinForms.Security.PermissionType
                    If isDirty Then
                        ' While dirty, the rest of the application becomes read-only and the
                        ' delete button is locked, which keeps the user on this screen until they
                        ' save or cancel. Going clean restores Full to all of them.
                        permission = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Locked
                    Else
                        permission = CloudStreet.WinForms.Security.PermissionType.Full
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Full
                    End If
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(permission)

                    ' Main Menu, Top Menu & Tab Change are restricted by modal permission
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permission
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permission
                    ' Every tab except Main gets the modal permission, so the tab being edited
                    ' stays usable while the user is kept from switching away.
                    SetScreenTabModalPermissionType("Main", permission)

                    ' Alter the modal permissions for all the controls not included in the data binding - as they form part of the datafields
                    .DeleteButton.ControlPermissions.ModalPermissionType = deletePermission

                End If

                ' Save is Full only when the data is both dirty and valid. For example, a dirty
                ' form with no cost type selected keeps save Locked, and a clean form always keeps
                ' save Locked.
                If Not isDirty OrElse Not isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If

                ' Cancel stays available for a new record even when it is clean, because
                ' cancelling a new record closes the screen (see CancelButton_Click).
                If isDirty OrElse Not .DeliveryMethodID.HasValue Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
                End If

            End With

        End Sub

        ''' <summary>
        ''' Dirty marker for the item-cost tab, tracked separately from Main and band-cost, although
        ''' all three write the same MainForm.IsModal.
        ''' </summary>
        Dim _wasDirty_DeliveryItemCostTab As Boolean
        ''' <summary>
        ''' Same transition logic as the Main version, but dirty also includes the item-cost grid's
        ''' own flag, and validity comes from the grid instead of the main fields.
        ''' </summary>
        Public Sub DeliveryItemCost_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Grid edits live in the grid until saved, so the binder flag alone would miss
                ' them. Either flag being set counts as dirty.
                If _cfg.Fields.DeliveryItemCostGrid.IsDirty Then isDirty = True

                ' Only modify the permissions if the data have changed!!
                Dim isValid As Boolean = True
                If Not DeliveryItemCostGrid_IsValid() Then isValid = False

                ' If we went from a clean to a dirty state then change all readonly/locked screen controls
                If isDirty <> _wasDirty_DeliveryItemCostTab Then

                    Dim permission As CloudStreet.WinForms.Security.PermissionType
                    Dim deletePermission As CloudStreet.WinForms.Security.PermissionType
                    ' The transition is recorded before permissions are applied, the same ordering
                    ' the Main tab uses.
                    _wasDirty_DeliveryItemCostTab = isDirty
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isDirty

                    ' Alter modal permissiontype
                    If isDirty Then
                        permission = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Locked

                    Else
                        permission = CloudStreet.WinForms.Security.PermissionType.Full
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Full
                    End If
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(permission)

                    ' Main Menu, Top Menu & Tab Change are restricted by modal permission
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permission
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permission
                    ' All tabs except DeliveryItemCost are restricted, so the user can finish or
                    ' cancel grid edits here.
                    SetScreenTabModalPermissionType("DeliveryItemCost", permission)

                    ' Alter the modal permissions for all the controls not included in the data binding - as they form part of the datafields
                    .DeleteButton.ControlPermissions.ModalPermissionType = deletePermission

                End If

                ' Grid save is Full only with dirty and valid rows. A grid containing any row
                ' whose ISVALID is false keeps it Locked.
                If Not isDirty OrElse Not isValid Then
                    .DeliveryItemCostSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
                Else
                    .DeliveryItemCostSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If

                ' Cancel follows the same rule as the Main tab: Full when dirty or when the record
                ' is new.
                If isDirty OrElse Not .DeliveryMethodID.HasValue Then
                    .DeliveryItemCostCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .DeliveryItemCostCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
                End If

                ' Apply permissions to all the other controls (i.e. not in the datafields)
                .DeliveryItemCostGrid.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Dirty marker for the band-cost tab. Its transitions are detected independently of the
        ''' other two tabs.
        ''' </summary>
        Dim _wasDirty_DeliveryBandCostTab As Boolean
        ''' <summary>
        ''' Band-cost counterpart of DeliveryItemCost_RefreshControlPermissions, combining the
        ''' binder and band grid dirty flags with DeliveryBandCostGrid_IsValid.
        ''' </summary>
        Public Sub DeliveryBandCost_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' A dirty band grid makes the tab dirty even when the main fields are untouched.
                If _cfg.Fields.DeliveryBandCostGrid.IsDirty Then isDirty = True

                ' Only modify the permissions if the data have changed!!
                Dim isValid As Boolean = True
                If Not DeliveryBandCostGrid_IsValid() Then isValid = False

                ' If we went from a clean to a dirty state then change all readonly/locked screen controls
                If isDirty <> _wasDirty_DeliveryBandCostTab Then

                    Dim permission As CloudStreet.WinForms.Security.PermissionType
                    Dim deletePermission As CloudStreet.WinForms.Security.PermissionType
                    ' Updated first so repeated cell edits after the first do not redo the modal
                    ' switch.
                    _wasDirty_DeliveryBandCostTab = isDirty
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isDirty

                    ' Alter modal permissiontype
                    If isDirty Then
                        permission = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Locked

                    Else
                        permission = CloudStreet.WinForms.Security.PermissionType.Full
                        deletePermission = CloudStreet.WinForms.Security.PermissionType.Full
                    End If
                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(permission)

                    ' Main Menu, Top Menu & Tab Change are restricted by modal permission
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permission
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permission
                    ' Leaves the DeliveryBandCost tab itself untouched while the other tabs follow
                    ' the modal permission.
                    SetScreenTabModalPermissionType("DeliveryBandCost", permission)

                    ' Alter the modal permissions for all the controls not included in the data binding - as they form part of the datafields
                    .DeleteButton.ControlPermissions.ModalPermissionType = deletePermission

                End If

                ' Example: one new band row with BandCost missing leaves ISVALID false, so save
                ' stays Locked until it is filled in or the row is removed.
                If Not isDirty OrElse Not isValid Then
                    .DeliveryBandCostSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
                Else
                    .DeliveryBandCostSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If

                ' For an existing record with no pending changes, cancel is Locked because there
                ' is nothing to discard.
                If isDirty OrElse Not .DeliveryMethodID.HasValue Then
                    .DeliveryBandCostCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .DeliveryBandCostCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
                End If

                ' Apply permissions to all the other controls (i.e. not in the datafields)
                .DeliveryBandCostGrid.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Sets the modal permission on every tab except the named one. A name that matches no tab
        ''' applies the permission to all three tabs.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As CloudStreet.WinForms.Security.PermissionType)
            With _cfg.Fields

                If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "DeliveryItemCost" Then .DeliveryItemCostTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "DeliveryBandCost" Then .DeliveryBandCostTab.ControlPermissions.ModalPermissionType = permissionType

            End With
        End Sub

#End Region

#Region "Grid Valid"

        ''' <summary>
        ''' The main record needs a selected cost type and a name value that is not Nothing. The
        ''' cost amounts are not checked here.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                If Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue Then Return False
                If .DeliveryMethodNameTextBox.Value Is Nothing Then Return False

            End With

            Return True

        End Function

        ''' <summary>
        ''' A Locked grid, or a grid with no data, counts as valid so it never blocks saving.
        ''' Otherwise the grid is invalid if any data row's ISVALID is false.
        ''' </summary>
        Public Function DeliveryItemCostGrid_IsValid() As Boolean
            With _cfg.Fields
                ' Always return true if grid is read only
                If .DeliveryItemCostGrid.ControlPermissions.CurrentPermissionType = PermissionType.Locked OrElse .DeliveryItemCostGrid.Data Is Nothing Then Return True
                ' When no stored row is flagged, the answer for a dirty grid comes from the
                ' current row alone. For example, with all rows valid and the row being edited
                ' holding ItemCost -1, the result is False.
                If Not .DeliveryItemCostGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISVALID.ColumnName)) Then
                    ' Grid has no invalid rows so check the current row because it has not been copied to the datatable
                    If .DeliveryItemCostGrid.IsDirty Then Return DeliveryItemCostGrid_RowIsValid(.DeliveryItemCostGrid.CurrentRow(True))
                    Return True
                End If
            End With
            ' Reached only when at least one row in the data table has ISVALID false.
            Return False
        End Function

        ''' <summary>
        ''' Checks the row through ValidationValue. A missing row is invalid. A row flagged deleted
        ''' is valid whatever it holds, so bad rows can be removed and saved. Any other row needs a
        ''' ProductTypeID and an ItemCost that is present and not negative.
        ''' </summary>
        Public Function DeliveryItemCostGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields

                If row Is Nothing Then Return False
                If CBool(row.ValidationValue(Fields.DeliveryItemCostGrid_Columns.COLUMN_ISDELETED)) Then Return True

                If row.ValidationValue(Fields.DeliveryItemCostGrid_Columns.ProductTypeID) Is Nothing Then Return False

                ' The Nothing check comes before the comparison, so an empty cost returns False
                ' instead of reaching the less-than test. For example, ItemCost 0 passes and -0.01
                ' fails.
                If row.ValidationValue(Fields.DeliveryItemCostGrid_Columns.ItemCost) Is Nothing Then Return False
                If row.ValidationValue(Fields.DeliveryItemCostGrid_Columns.ItemCost) < 0 Then Return False

            End With
            Return True
        End Function

        ''' <summary>
        ''' Band grid counterpart of DeliveryItemCostGrid_IsValid: Locked or empty grids pass,
        ''' otherwise any stored row with ISVALID false fails the grid.
        ''' </summary>
        Public Function DeliveryBandCostGrid_IsValid() As Boolean
            With _cfg.Fields
                ' Always return true if grid is read only
                If .DeliveryBandCostGrid.ControlPermissions.CurrentPermissionType = PermissionType.Locked OrElse .DeliveryBandCostGrid.Data Is Nothing Then Return True
                ' With no flagged rows, a dirty grid is judged by its current row read through
                ' CurrentRow(True).
                If Not .DeliveryBandCostGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISVALID.ColumnName)) Then
                    ' Grid has no invalid rows so check the current row because it has not been copied to the datatable
                    If .DeliveryBandCostGrid.IsDirty Then Return DeliveryBandCostGrid_RowIsValid(.DeliveryBandCostGrid.CurrentRow(True))
                    Return True
                End If
            End With
            Return False
        End Function

        ''' <summary>
        ''' A band row needs MaxItemQty and BandCost both present and neither negative, unless it is
        ''' flagged deleted. For example, MaxItemQty 12 with BandCost 0 is valid, and MaxItemQty -1
        ''' is not.
        ''' </summary>
        Public Function DeliveryBandCostGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields

                If row Is Nothing Then Return False
                If CBool(row.ValidationValue(Fields.DeliveryBandCostGrid_Columns.COLUMN_ISDELETED)) Then Return True

                ' Both null checks run before either comparison, so a missing value never reaches
                ' a less-than test.
                If row.ValidationValue(Fields.DeliveryBandCostGrid_Columns.MaxItemQty) Is Nothing Then Return False

                If row.ValidationValue(Fields.DeliveryBandCostGrid_Columns.BandCost) Is Nothing Then Return False
                If row.ValidationValue(Fields.DeliveryBandCostGrid_Columns.MaxItemQty) < 0 Then Return False

                If row.ValidationValue(Fields.DeliveryBandCostGrid_Columns.BandCost) < 0 Then Return False

            End With
            Return True
        End Function

#End Region

#Region "State"

        ''' <summary>
        ''' Builds a State from positional arguments, so their order must match State's constructor.
        ''' The first is True for a new record (no DeliveryMethodID), the last is True for an
        ''' existing one, and each flag in between is True when no cost type is selected or
        ''' ExactMatch compares that type's band, batch, flat or item column with False.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State _
                        (
                            Not .DeliveryMethodID.HasValue,
                            Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.DeliveryCostTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(QUAVIRA.Common.DAL.Silos.DeliveryCostType.Fields.ISBANDCOST), False),
                            Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.DeliveryCostTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(QUAVIRA.Common.DAL.Silos.DeliveryCostType.Fields.ISBATCHCOST), False),
                            Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.DeliveryCostTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(QUAVIRA.Common.DAL.Silos.DeliveryCostType.Fields.ISFLATCOST), False),
                            Not .DeliveryCostTypeIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.DeliveryCostTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(QUAVIRA.Common.DAL.Silos.DeliveryCostType.Fields.ISITEMCOST), False),
                            .DeliveryMethodID.HasValue
                             )

            End With

        End Function

        ''' <summary>
        ''' Recomputes the state, resets state permissions on the tabs, cost fields and delete
        ''' button, sets ReadOnly or Locked from the new state, and then applies the result.
        ''' Resetting first stops restrictions from a previous cost type sticking after the type
        ''' changes.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Reset the permission states for each control or group
                    .MainTab.ControlPermissions.ResetState()
                    .DeliveryItemCostTab.ControlPermissions.ResetState()
                    .DeliveryBandCostTab.ControlPermissions.ResetState()
                    ' The visible tab is reset a second time together with its own save button.
                    ' The save button of a hidden tab is not reset.
                    If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .DeliveryItemCostTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .DeliveryItemCostSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .DeliveryBandCostTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .DeliveryBandCostSaveButton.ControlPermissions.ResetState()
                    .DeliveryCostTypeIDComboBox.ControlPermissions.ResetState()
                    .FlatCostTextBox.ControlPermissions.ResetState()
                    .PackingCostUpTo12ItemTextBox.ControlPermissions.ResetState()
                    .PackingCostUpTo1ItemTextBox.ControlPermissions.ResetState()
                    .PackingCostUpTo3ItemTextBox.ControlPermissions.ResetState()
                    .PackingCostUpTo6ItemTextBox.ControlPermissions.ResetState()
                    .ShippingCostFirstBatchTextBox.ControlPermissions.ResetState()
                    .ShippingCostSubsequentBatchTextBox.ControlPermissions.ResetState()
                    .DeleteButton.ControlPermissions.ResetState()
                    ' An existing record cannot change its cost type, because the combo box
                    ' becomes read-only once DeliveryMethodID has a value.
                    If _currentState.Edit Then .DeliveryCostTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' Example: for a batch cost type, the flat cost box becomes read-only while
                    ' the packing and shipping boxes stay editable. With no type selected, all
                    ' seven boxes become read-only.
                    If _currentState.DeliveryCostTypeID_IsNotFlatCost Then .FlatCostTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.DeliveryCostTypeID_IsNotBatchCost Then .PackingCostUpTo12ItemTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.DeliveryCostTypeID_IsNotBatchCost Then .PackingCostUpTo1ItemTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.DeliveryCostTypeID_IsNotBatchCost Then .PackingCostUpTo3ItemTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.DeliveryCostTypeID_IsNotBatchCost Then .PackingCostUpTo6ItemTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.DeliveryCostTypeID_IsNotBatchCost Then .ShippingCostFirstBatchTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.DeliveryCostTypeID_IsNotBatchCost Then .ShippingCostSubsequentBatchTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    ' A new record has nothing to attach grid rows to, so both child tabs are
                    ' locked. If one of them is showing, the default tab is selected.
                    If _currentState.Add Then .DeliveryItemCostTab.ControlPermissions.StatePermissionType = PermissionType.Locked
                    ' The save-button lock below re-reads the selected tab after SelectDefaultTab,
                    ' so it only applies if that tab stayed selected.
                    If _currentState.Add Then If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .Tabs.SelectDefaultTab()
                    If _currentState.Add Then If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .DeliveryItemCostSaveButton.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.Add Then .DeliveryBandCostTab.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.Add Then If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .Tabs.SelectDefaultTab()
                    If _currentState.Add Then If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .DeliveryBandCostSaveButton.ControlPermissions.StatePermissionType = PermissionType.Locked
                    ' The band tab is usable only for a band-cost type. The same lock-and-move
                    ' rule applies when it is visible.
                    If _currentState.DeliveryCostTypeID_IsNotBandCost Then .DeliveryBandCostTab.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.DeliveryCostTypeID_IsNotBandCost Then If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .Tabs.SelectDefaultTab()
                    If _currentState.DeliveryCostTypeID_IsNotBandCost Then If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .DeliveryBandCostSaveButton.ControlPermissions.StatePermissionType = PermissionType.Locked
                    ' The item tab is usable only for an item-cost type. For example, a flat-cost
                    ' method locks both the item and band tabs.
                    If _currentState.DeliveryCostTypeID_IsNotItemCost Then .DeliveryItemCostTab.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.DeliveryCostTypeID_IsNotItemCost Then If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .Tabs.SelectDefaultTab()
                    If _currentState.DeliveryCostTypeID_IsNotItemCost Then If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .DeliveryItemCostSaveButton.ControlPermissions.StatePermissionType = PermissionType.Locked
                    ' A record that does not exist yet cannot be deleted.
                    If _currentState.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Locked

                    ' Apply the new permissions to the controls
                    .DeliveryCostTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .FlatCostTextBox.ControlPermissions.ApplyPermissionType()
                    .PackingCostUpTo12ItemTextBox.ControlPermissions.ApplyPermissionType()
                    .PackingCostUpTo1ItemTextBox.ControlPermissions.ApplyPermissionType()
                    .PackingCostUpTo3ItemTextBox.ControlPermissions.ApplyPermissionType()
                    .PackingCostUpTo6ItemTextBox.ControlPermissions.ApplyPermissionType()
                    .ShippingCostFirstBatchTextBox.ControlPermissions.ApplyPermissionType()
                    .ShippingCostSubsequentBatchTextBox.ControlPermissions.ApplyPermissionType()
                    .DeleteButton.ControlPermissions.ApplyPermissionType()
                    ' Tabs are applied after the fields, and the visible tab and its save button
                    ' are applied once more at the end.
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .DeliveryItemCostTab.ControlPermissions.ApplyPermissionType()
                    .DeliveryBandCostTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .DeliveryItemCostTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .DeliveryItemCostTab.Name Then .DeliveryItemCostSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .DeliveryBandCostTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .DeliveryBandCostTab.Name Then .DeliveryBandCostSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Button Clicks"

        ''' <summary>
        ''' Exits unless the save button has Full permission, which also guards the Alt+S path.
        ''' Main_PreSave can veto the save. The screen is refreshed only when Main_Save succeeds;
        ''' otherwise it is left as it is, edits included. Here gridSuccess stays True and
        ''' partialSuccess is not read afterwards.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim canSave As Boolean = True
            Dim gridSuccess As Boolean = True
            Dim partialSuccess As Boolean = False

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Exit Sub

                ' Pre save screen business rules
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                ' Save the main database stuff
                canSave = _cfg.DataBinder.Main_Save()
                ' partialSuccess is set here but nothing in this method reads it.
                If canSave Then partialSuccess = True

                ' Refresh the screen
                If canSave And gridSuccess Then _cfg.Refresh()

            End With
        End Sub
        ''' <summary>
        ''' Saves the item-cost grid through the data binder. A full success refreshes the whole
        ''' screen. Otherwise only the grid is reloaded and the error summary is shown. canSave is
        ''' never changed from True, so a failed save always takes the grid-reload path.
        ''' </summary>
        Public Sub DeliveryItemCostSaveButton_Click(sender As Object, e As EventArgs)

            Dim canSave As Boolean = True
            Dim gridSuccess As Boolean = True
            Dim partialSuccess As Boolean = False

            With _cfg.Fields

                If .DeliveryItemCostSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Exit Sub

                ' Save stuff
                If canSave Then

                    ' gridSuccess starts as True, so the grid save always runs, and its result
                    ' decides between a full refresh and a grid reload.
                    If gridSuccess = True Then gridSuccess = _cfg.DataBinder.DeliveryItemCostGrid_Save()

                    If .DeliveryItemCostGrid.IsPartialSuccess Then partialSuccess = True

                    If .DeliveryItemCostGrid.HasError Then
                        ' The message embeds the grid's ErrorCount. For example, two failed rows
                        ' give "2 record(s) could not be saved...". A save with no errors clears
                        ' any earlier message.
                        .DeliveryItemCostGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .DeliveryItemCostGrid.ErrorCount)
                    Else
                        .DeliveryItemCostGrid.SaveErrorMessage = Nothing
                    End If
                End If

                ' Refresh the screen
                If canSave And gridSuccess Then
                    _cfg.Refresh()
                Else

                    ' Refresh the cache and data binder
                    If canSave Then
                        ' After a failed save only this grid is rebound, not the whole screen, and
                        ' the stored error message is then shown if the grid reports errors.
                        _cfg.DataBinder.Refresh_DeliveryItemCostGrid()

                        If .DeliveryItemCostGrid.HasError Then MessageBoxHelper.ShowOK(.DeliveryItemCostGrid.SaveErrorMessage)
                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' Band-cost counterpart of DeliveryItemCostSaveButton_Click, using the band grid's save,
        ''' error count and reload.
        ''' </summary>
        Public Sub DeliveryBandCostSaveButton_Click(sender As Object, e As EventArgs)

            Dim canSave As Boolean = True
            Dim gridSuccess As Boolean = True
            Dim partialSuccess As Boolean = False

            With _cfg.Fields

                If .DeliveryBandCostSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Exit Sub

                ' Save stuff
                If canSave Then

                    ' The band grid save result alone decides between a full refresh and a grid
                    ' reload.
                    If gridSuccess = True Then gridSuccess = _cfg.DataBinder.DeliveryBandCostGrid_Save()

                    If .DeliveryBandCostGrid.IsPartialSuccess Then partialSuccess = True

                    If .DeliveryBandCostGrid.HasError Then
                        ' The same error summary format as the item-cost grid, filled with the
                        ' band grid's ErrorCount.
                        .DeliveryBandCostGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .DeliveryBandCostGrid.ErrorCount)
                    Else
                        .DeliveryBandCostGrid.SaveErrorMessage = Nothing
                    End If
                End If

                ' Refresh the screen
                If canSave And gridSuccess Then
                    _cfg.Refresh()
                Else

                    ' Refresh the cache and data binder
                    If canSave Then
                        ' Only the band grid is reloaded here, and its error message is shown if
                        ' the grid still reports errors.
                        _cfg.DataBinder.Refresh_DeliveryBandCostGrid()

                        If .DeliveryBandCostGrid.HasError Then MessageBoxHelper.ShowOK(.DeliveryBandCostGrid.SaveErrorMessage)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' For a new record, cancel closes the screen. For an existing one, it reloads the screen
        ''' through _cfg.Refresh.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Dim alwaysClose As Boolean = Not .DeliveryMethodID.HasValue

                If alwaysClose Then
                    ' Clearing dirty and refreshing permissions before closing moves Main from
                    ' dirty to clean, which restores Full to other windows and menus and turns
                    ' modal mode off.
                    _cfg.DataBinder.IsDirty = False
                    Main_RefreshControlPermissions(UserInteractionType.Cancel)
                    CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)
                Else
                    _cfg.Refresh()
                End If

            End With
        End Sub

        ''' <summary>
        ''' Asks for confirmation first; any answer other than Yes stops. The screen closes only
        ''' when the binder's Delete returns True, so on failure the record stays open.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") <> DialogResult.Yes Then Exit Sub

                Dim result As Boolean = False
                result = _cfg.DataBinder.Delete()
                If result Then CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)

            End With

        End Sub

#End Region

#Region "Grid Leave"

        ''' <summary>
        ''' When the user leaves the grid while it is invalid and the current row is a new row, that
        ''' row is dropped. This stops an abandoned, half-filled row from keeping save locked.
        ''' </summary>
        Friend Sub DeliveryItemCostGrid_Leave(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                ' Delete unwanted rows
                If Not DeliveryItemCostGrid_IsValid() AndAlso .DeliveryItemCostGrid.CurrentRow IsNot Nothing AndAlso .DeliveryItemCostGrid.CurrentRow.IsNewRow Then
                    .DeliveryItemCostGrid.DeleteCurrentRow()
                    Exit Sub
                End If

            End With
        End Sub

        ''' <summary>
        ''' Band-cost counterpart: leaving the grid while it is invalid discards the current new
        ''' row, if there is one.
        ''' </summary>
        Friend Sub DeliveryBandCostGrid_Leave(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                ' Delete unwanted rows
                If Not DeliveryBandCostGrid_IsValid() AndAlso .DeliveryBandCostGrid.CurrentRow IsNot Nothing AndAlso .DeliveryBandCostGrid.CurrentRow.IsNewRow Then
                    .DeliveryBandCostGrid.DeleteCurrentRow()
                    Exit Sub
                End If

            End With
        End Sub

#End Region

#Region "Tab Counter"

        ''' <summary>
        ''' An existing record's tab captions show the row counts read from the cached screen data.
        ''' For example, a cached item count of 3 gives "Cost per Item (3)". A new record shows the
        ''' plain captions.
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields

                If .DeliveryMethodID.HasValue Then

                    .Tabs.SetCaption("DeliveryItemCost", "Cost per Item (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.DeliveryMethod.Fields.DELIVERYITEMCOSTCOUNT, True) & ")")
                    .Tabs.SetCaption("DeliveryBandCost", "Bottle Band Cost (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.DeliveryMethod.Fields.DELIVERYBANDCOSTCOUNT, True) & ")")

                Else

                    ' A new record has no cached counts yet, so no number is shown.
                    .Tabs.SetCaption("DeliveryItemCost", "Cost per Item")
                    .Tabs.SetCaption("DeliveryBandCost", "Bottle Band Cost")

                End If

            End With
        End Sub

#End Region

    End Class
End Namespace
