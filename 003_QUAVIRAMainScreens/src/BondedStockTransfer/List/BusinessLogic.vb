' Handles the user actions of a bonded stock transfer list screen: keyboard shortcuts, filter
' panel buttons and filter edits, grid row validation, and the save and cancel flow. Every method
' reads and writes screen state through the shared Configuration in _cfg, which exposes the
' fields, the data binder, the refresh and the abort handling. Filter edits drop
' Grid_DATA.CacheItem and hide the content panel until the filter button is pressed again, and
' RefreshGrids_GridTab reloads the grid through the data binder when it is stale or dirty. Grid
' edits mark each row valid or invalid, and those flags feed Grid_RefreshControlPermissions, which
' locks the rest of the application while the grid holds unsaved changes. A save runs a
' confirmation, then the binder's save and an optional success message, and ends with either a
' full refresh or a grid reload that reports per-row errors.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Main
Imports QUAVIRA.Main.Screens.BondedStockTransfer.List
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Datasets
Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.Structures

Namespace BondedStockTransfer.List
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, set once in the constructor; every handler below depends on it
    ''' for fields, binder, refresh and error state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Each shortcut branch ends with Exit Sub, so one key event triggers at most one action. F12
    ''' and F11 only move focus. Alt+S and Alt+C also run the handler, but only on the Grid tab and
    ''' only when the button's current permission is Enabled. A ScreenDataException passes its own
    ''' error details to SetAbortAndClose, and any other exception is recorded with error type 19.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                '------------------------------------------------------------------- F12 ---
                If e.KeyCode = Keys.F12 Then
                    ' F12 only focuses the save button; it does not save.
                    If _cfg.Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
                    Exit Sub

                    '------------------------------------------------------------------- Alt S ------
                ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                    If (.Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                       _cfg.Fields.Tabs.SelectedTab = "Grid") Then
                        _cfg.Fields.GridSaveButton.Select()
                        ' The handlers ignore sender and e, so passing Nothing is enough;
                        ' GridSaveButton_Click repeats the permission check itself.
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                    '------------------------------------------------------------------- F11 ----
                ElseIf e.KeyCode = Keys.F11 Then
                    If _cfg.Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()
                    Exit Sub

                    '------------------------------------------------------------------- Alt C ----
                ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                    If (.Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                       _cfg.Fields.Tabs.SelectedTab = "Grid") Then
                        _cfg.Fields.GridCancelButton.Select()
                        ' CancelButton_Click only calls _cfg.Refresh, so Alt+C behaves exactly
                        ' like clicking Cancel.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub


                    '------------------------------------------------------------------- F4 ----
                ElseIf e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded filter column is treated as collapsed, so F4
                    ' highlights the expand button; otherwise it highlights the collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub

                    '------------------------------------------------------------------- ALT F ----
                ElseIf (e.Alt And e.KeyCode = Keys.F) Then
                    ' The filter button's Enabled state is switched by the filter change handlers
                    ' according to Filters_IsValid, so Alt+F does nothing while the filters are
                    ' invalid.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                    '------------------------------------------------------------------- ALT L ----
                ElseIf (e.Alt And e.KeyCode = Keys.L) Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                End If
            End With

        Catch exs As ScreenDataException
            _cfg.SetAbortAndClose(exs.ErrorType, exs.Message, Nothing, exs.ParameterText, exs.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Runs after either catch, or after any earlier code that set the abort flag, and
            ' hands the screen to the critical error handler.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

#Region "Grid"

    ''' <summary>
    ''' Initialises the grid lazily on first use. It reloads through the binder when the screen is
    ''' not yet initialised, the grid has unsaved edits, or the cached grid data reports invalid.
    ''' After a reload, the grid's dependency permission becomes Enabled.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If
        If (Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
    End Sub
    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        ' Stores the row's validity in COLUMN_ISVALID so that Grid_IsValid can later scan every
        ' row without revalidating each one. When row is Nothing, only the permission refresh
        ' runs.
        If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        Grid_RefreshControlPermissions(UserInteractionType.Modals, _cfg.Fields.Grid.Name)
    End Sub

    ''' <summary>
    ''' Shows a message only when the error button column is clicked on a row whose error flag is
    ''' set. An empty error text falls back to a generic message.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields

            ' ---------------------------------------------------------------------------
            '   ErrorGrid Button
            ' ---------------------------------------------------------------------------
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With

    End Sub

#End Region

#Region "Filter Panel"

    Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Clearing the cache item forces the next grid load to fetch fresh data for the new
            ' filter values.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            ' Replaces the spawn parameters and blanks the purchase order ID, its selector text
            ' and the product combo. The refresh therefore runs with no filters and with the
            ' filter-clicked flag off.
            _cfg.SpawnParameters = New SpawnParameters
            .PurchaseOrderID = Nothing
            .PurchaseOrderIDFilterSelector.Value = Nothing
            .ProductIDFilterComboBox.SelectedValue = Nothing
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' After collapsing, focus moves to the first control in the content panel. DirectCast
        ' throws if that panel is not a TableLayoutPanel.
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    Public Sub PurchaseOrderIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Opens the purchase order selector as a modal dialog with no preselected ID. Cancel
            ' leaves the current filter untouched; any other result copies both the ID and its
            ' display text.
            Dim ReturnScreenResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(PurchaseOrder.Selector.Configuration), New PurchaseOrder.Selector.SpawnParameters With {.PurchaseOrderID = Nothing})
            If ReturnScreenResult.Result <> DialogResult.Cancel Then
                .PurchaseOrderID = DirectCast(ReturnScreenResult.Fields, PurchaseOrder.Selector.Fields).PurchaseOrderID
                .PurchaseOrderIDFilterSelector.Value = DirectCast(ReturnScreenResult.Fields, PurchaseOrder.Selector.Fields).PurchaseOrderNoText
            End If
        End With
    End Sub

    ''' <summary>
    ''' Any change to the filter text re-evaluates whether the Filter button may be enabled and
    ''' drops the cached grid data. Once the screen is initialised, it also hides the content panel
    ''' and clears the filter-clicked flag, so results from the old filter are not shown. The
    ''' IsInitialised guard keeps values set during setup from hiding the panel.
    ''' </summary>
    Public Sub PurchaseOrderIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

        Catch exs As ScreenDataException
            _cfg.SetAbortAndClose(exs.ErrorType, exs.Message, Nothing, exs.ParameterText, exs.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Mirrors the purchase order filter handler for the product combo: it re-evaluates the Filter
    ''' button, drops the cache, and hides stale results after initialisation.
    ''' </summary>
    Public Sub ProductIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

        Catch exs As ScreenDataException
            _cfg.SetAbortAndClose(exs.ErrorType, exs.Message, Nothing, exs.ParameterText, exs.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub


#End Region

#Region "Control Permissions"

    ''' <summary>
    ''' previousIsModal is a Static local, so it keeps its value between calls and starts as False.
    ''' The application-wide lock block therefore runs only when the modal state changes. For
    ''' example, the first edit makes the grid dirty (False to True), which locks the menus, makes
    ''' other windows inactive and disables the filter buttons. Later edits skip the block until a
    ''' save or refresh clears the dirty state.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        Static previousIsModal As Boolean

        With _cfg.Fields
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty

            ' Unsaved grid edits count as modal even when the binder itself reports nothing dirty.
            If _cfg.Fields.Grid.IsDirty Then isModal = True

            Dim isValid As Boolean = True

            If Not Grid_IsValid() Then
                isValid = False
            End If

            If previousIsModal <> isModal Then
                previousIsModal = isModal
                App.MainForm.IsModal = isModal

                Dim nonActiveWindowType As PermissionType
                Dim tabType As PermissionType

                ' While modal, the filter inputs and other windows become Inactive and the filter
                ' buttons become Disabled; leaving modal sets all of them back to Enabled.
                If isModal Then
                    nonActiveWindowType = PermissionType.Inactive
                    tabType = PermissionType.Disabled
                Else
                    nonActiveWindowType = PermissionType.Enabled
                    tabType = PermissionType.Enabled
                End If

                App.MainForm.SetNonActiveWindows(nonActiveWindowType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveWindowType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveWindowType
                .PurchaseOrderIDFilterSelector.ControlPermissions.ModalPermissionType = nonActiveWindowType
                .PurchaseOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = tabType
                .ProductIDFilterComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowType
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = tabType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = tabType
            End If

            ' Save needs pending changes and all rows valid, while Cancel needs only pending
            ' changes.
            If isModal AndAlso isValid Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If isModal Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Pushes the updated permission types onto the grid.
            .Grid.ApplyPermissionType()
        End With

    End Sub

    ''' <summary>
    ''' Returns True when the grid is disabled or has no data. Otherwise it looks for any row whose
    ''' stored COLUMN_ISVALID flag is False; a null flag becomes False in the predicate, so that row
    ''' is not counted as invalid.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
        With _cfg.Fields

            'can't need to be edited if there is no grid or if the grid permission is at modal:disabled level
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

            Dim gridHasInvalidRows As Boolean = .Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

            ' If no stored flag is invalid but the grid is dirty, the current row is validated
            ' directly, because its flag may not be set yet.
            If Not gridHasInvalidRows AndAlso .Grid.IsDirty Then
                Return Grid_RowIsValid(.Grid.CurrentRow(True))
            Else
                Return Not gridHasInvalidRows
            End If
        End With
    End Function

    ''' <summary>
    ''' A row is valid only when it exists and has validation values for both NewLocationID and
    ''' NewRotationNo; missing either one makes the row invalid.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean
        With _cfg.Fields

            If row Is Nothing Then Return False

            If row.ValidationValue(Fields.Grid_Columns.NewLocationID) Is Nothing Then Return False

            If row.ValidationValue(Fields.Grid_Columns.NewRotationNo) Is Nothing Then Return False

            Return True
        End With
    End Function

#End Region

#Region "Grid save"
    ''' <summary>
    ''' Flow: permission guard, confirmation in Grid_PreSave, binder save, error message, optional
    ''' success message, then either a refresh or a grid reload. For example, when two rows fail,
    ''' the message starts "2 record(s) could not be saved", the grid is reloaded and the message is
    ''' shown. Full success instead goes straight to _cfg.Refresh.
    ''' </summary>
    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim isSuccess As Boolean = True
        Dim validated As Boolean = True
        Dim hasBeenSaved As Boolean = False

        With _cfg.Fields

            ' Needed because Alt+S and other callers can reach this method without going through
            ' the button's own enabled state.
            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

            '------------------------------------------------------------------- beforesave
            If Not _cfg.BusinessLogic.Grid_PreSave() Then Exit Sub

            If validated Then

                '------------------------------------------------------------------- save
                If isSuccess Then isSuccess = _cfg.DataBinder.Grid_Save()

                '------------------------------------------------------------------- save error handling
                If .Grid.IsPartialSuccess Then hasBeenSaved = True

                If .Grid.HasError Then
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If

            End If

            '------------------------------------------------------------------- postsave
            If hasBeenSaved Then _cfg.BusinessLogic.Grid_PostSave()

            ' On success the whole screen refreshes; on failure only the grid is reloaded, so the
            ' row error flags and texts can be shown.
            If validated And isSuccess Then
                _cfg.Refresh()

            Else
                If validated Then
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If
            End If

        End With

    End Sub
    ''' <summary>
    ''' Cancelling only refreshes the screen.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' When focus leaves an invalid grid, only a current row that is new is deleted, so a
    ''' half-entered new row does not stay behind; existing rows are kept.
    ''' </summary>
    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            If Not Grid_IsValid() AndAlso Not .Grid.CurrentRow(False) Is Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
                .Grid.DeleteCurrentRow()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Always returns True after showing the success message. It runs whenever at least part of the
    ''' save succeeded, even if other rows failed.
    ''' </summary>
    Friend Function Grid_PostSave() As Boolean
        With _cfg.Fields
            Dim result As Boolean = True

            If result Then MessageBoxHelper.ShowOK("Bonded Stock has been transferred successfully", False)

            Return result
        End With
    End Function

    ''' <summary>
    ''' Asks for a Yes/No confirmation, and No cancels the save before the binder is called;
    ''' otherwise it returns True.
    ''' </summary>
    Friend Function Grid_PreSave() As Boolean
        With _cfg.Fields
            Dim confirmationMessage As String = "Are you sure you want to transfer this Bonded Stock? All QUAVIRA and Client Stock will be moved to the new Depot and Rotation Number."

            'confirmation check
            If Not String.IsNullOrEmpty(confirmationMessage) Then
                If MessageBoxHelper.ShowYesNo(confirmationMessage, False) = DialogResult.No Then
                    Return False
                End If
            End If

            Dim result As Boolean = True

            Return result
        End With
    End Function

#End Region

End Class
End Namespace
