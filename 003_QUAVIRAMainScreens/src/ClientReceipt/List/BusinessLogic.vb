' Runs the client receipt list screen. It handles filter changes, grid button clicks, keyboard
' shortcuts and Excel export, and keeps control permissions matched to whether grid data is
' loaded. Every filter change handler clears the shared Grid_DATA cache item and, once the screen
' is initialised, hides the list content and resets IsFilterButtonClicked. It then calls
' RefreshState, which rebuilds the State from that cache and hides the export button while there
' is no data. The Filter button validates the date range, drops the cache, sets
' IsFilterButtonClicked and calls _cfg.Refresh, while RefreshGrids_GridTab reloads the grid
' through the data binder whenever it is uninitialised, dirty or invalid. Entering a voucher
' number switches on a super filter that snapshots, clears and locks the other filters until the
' voucher box is emptied again.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout.Screens

Imports QUAVIRA.Main.Screens.ClientReceipt.Editor
Imports QUAVIRA.Main.Screens.ClientPayment.Editor
Imports QUAVIRA.Main.Screens.ClientReceipt_Adjustment.Editor
Imports QUAVIRA.Main.Screens.ClientReceipt_Balance.Details

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Enums

Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Helpers

Namespace ClientReceipt.List
    ''' <summary>
    ''' Keeps one Configuration for its whole life and reaches every control, the data binder and
    ''' the abort flags through it; its only own state is the last computed State and the voucher
    ''' super filter snapshot.
    ''' </summary>
    Public Class BusinessLogic


        ''' <summary>
        ''' Assigned once in the constructor and never replaced, so every handler works against the
        ''' same screen instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Written only by RefreshState from GetState, and read back through CurrentState.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Becomes True on the first non-empty voucher number and returns to False when the voucher
        ''' box is emptied or ResetSuperFilterValues runs; while True, further keystrokes leave the
        ''' snapshot below untouched.
        ''' </summary>
        Private _isVoucherNoSuperFilterActive As Boolean
        ''' <summary>
        ''' This field and the six below hold the other filters as they stood when the voucher super
        ''' filter switched on, so emptying the voucher box can put them back; the ids and dates are
        ''' nullable so an empty filter is restored as empty.
        ''' </summary>
        Private _ClientIDLockValue As Integer?
        Private _PaymentMethodIDLockValue As Integer?
        Private _LocationIDLockValue As Integer?
        Private _DateFromLockValue As Date?
        Private _DateToLockValue As Date?
        Private _IsWWAgencyLockValue As Boolean
        Private _IsNotWWAgencyLockValue As Boolean

        ''' <summary>
        ''' Not recomputed on read: it reflects the cache as it was at the last RefreshState call.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Initialises a new instance of the BusinessLogic class.
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub New(ByVal config As Configuration)

            ' Only the configuration is stored here, so the super filter starts inactive with
            ' every lock value Nothing or False.
            Me._cfg = config

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Method to launch the add client receipt dialog 
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ADDCLIENTRECEIPTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' The receipt editor is seeded with the ClientID currently chosen in the filter, which
            ' is Nothing when no client has been picked.
            With _cfg.Fields

                ' OpenDialog hands back both the dialog result and the dialog's Fields, and the
                ' saved ClientID is read from those Fields.
                Dim r = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})
                Dim sf = DirectCast(r.Fields, Editor.Fields)

                ' A cancelled dialog, or one closed without a client, leaves the list as it is;
                ' any other result opens the balance details screen for the client that was saved.
                If r.Result <> DialogResult.Cancel AndAlso sf.ClientID IsNot Nothing Then

                    MainForm.OpenScreen(GetType(Screens.ClientReceipt_Balance.Details.Configuration), New ClientReceipt_Balance.Details.SpawnParameters() With {.ClientID = sf.ClientID})

                End If

            End With
        End Sub


        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Method to launch the add client payment
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ADDCLIENTPAYMENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' Same flow as the receipt button, but the payment editor is opened with IsPayment
                ' set to True and its own Fields type is cast to read the client back.
                Dim r = App.MainForm.OpenDialog(GetType(Screens.ClientPayment.Editor.Configuration), New ClientPayment.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .IsPayment = True})
                Dim sf = DirectCast(r.Fields, ClientPayment.Editor.Fields)

                If r.Result <> DialogResult.Cancel AndAlso sf.ClientID IsNot Nothing Then

                    MainForm.OpenScreen(GetType(Screens.ClientReceipt_Balance.Details.Configuration), New ClientReceipt_Balance.Details.SpawnParameters() With {.ClientID = sf.ClientID})

                End If

            End With
        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Opens the client receipt excel report
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                Try

                    ' The report is built from the live filter controls, not from the filter last
                    ' applied with the Filter button, so a value changed since the last filter is
                    ' exported as it now stands; the two agency flags are read through
                    ' IsChecked.Value.
                    Dim rh As ReportHelper = New ReportHelper(New QUAVIRA.Common.Reports.ClientReceipt.Excel.Report(.ClientID, _
                                                                                              .PaymentMethodIDFilterComboBox.SelectedValue, _
                                                                                              .VoucherNoFilterTextBox.Value, _
                                                                                              .LocationIDFilterComboBox.SelectedValue, _
                                                                                              .DateFromFilterDatePicker.Value, _
                                                                                              .DateToFilterDatePicker.Value, _
                                                                                              .IsWWAgencyFilterCheckBox.IsChecked.Value, _
                                                                                              .IsNotWWAgencyFilterCheckBox.IsChecked.Value))

                    ' OpenAsExcel reports failure through its return value and ErrorMessage rather
                    ' than by throwing, so that path shows the helper's own message and logs
                    ' nothing.
                    If Not rh.OpenAsExcel Then
                        MessageBoxHelper.ShowOK(rh.ErrorMessage)
                    End If

                Catch ce As Common.Structures.CacheItemException
                    ' A cache failure shows its own user-facing message, and any other exception
                    ' is shown with a fixed prefix; both are logged and neither is rethrown, so
                    ' the screen stays open.
                    MainForm.LogCustomMethodException(ce)
                    MessageBoxHelper.ShowOK(ce.UserErrorMessage)
                    Return
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                    Return
                End Try

            End With

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Handles a key press event
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                With _cfg

                    ' F11 and Alt+C return at once and trigger no action on this screen.
                    If (e.KeyCode = System.Windows.Forms.Keys.F11) Then Return

                    If (e.Alt And e.KeyCode = System.Windows.Forms.Keys.C) Then Return

                    ' F4 points at whichever panel button applies: a zero-width expanded filter
                    ' column means the panel is collapsed, so the expand button is highlighted,
                    ' and any other width highlights the collapse button.
                    If e.KeyCode = Keys.F4 Then
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                    ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.F) Then
                        'filter shortcut
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                            ' The shortcut works only while the Filter button has full access.
                            ' Selecting the button first moves focus off the filter being edited,
                            ' and the click handler is then called with Nothing arguments because
                            ' it never reads sender or e.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                    ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.L) Then
                        'clear shortcut
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                            ' Same pattern as Alt+F: only with full access does focus move to the
                            ' Clear button before the clear handler runs directly.
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch ce As Common.Structures.ScreenDataException
                ' A ScreenDataException passes its error type, parameter text and user message on
                ' to the abort; any other exception is recorded as an unexpected exception.
                ' Neither reaches the main form's key handling.
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                ' The abort check sits in Finally, so whichever catch ran, a screen marked to
                ' abort is handed to ScreenCriticalError.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Refreshes the grids
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

            ' The grid is initialised lazily, on the first visit to its tab.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' The grid reloads unless three things hold: the screen is initialised, the grid is
            ' not dirty, and the cached data is valid. For example, IsInitialised True, IsDirty
            ' False and IsValid True skip the reload. A dirty grid, an uninitialised screen or an
            ' invalid cache item each force Refresh_Grid.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' The grid's dependency permission is raised to full access only on the reload
                ' path; when the reload is skipped it keeps its earlier value.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
            End If

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when a grid item is clicked 
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With _cfg.Fields

                ' Each case checks the key column of the clicked row and returns when it is
                ' Nothing, so a row without that id opens nothing; a button name that matches no
                ' case does nothing.
                Select Case buttonName

                    Case "GRID_EDITCLIENTRECEIPTBUTTON"

                        If row.Value(Fields.Grid_Columns.ClientReceiptID) Is Nothing Then Return

                        'open in a window
                        '-----------------
                        Dim r = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.ClientReceiptID = row.Value(Fields.Grid_Columns.ClientReceiptID)})
                        ' The ?. cast makes a dialog that returns no Fields count as having no
                        ' client. Only a non-cancelled result carrying a ClientID goes on to that
                        ' client's balance details.
                        If r.Result <> DialogResult.Cancel And DirectCast(r.Fields, Editor.Fields)?.ClientID IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Screens.ClientReceipt_Balance.Details.Configuration), New ClientReceipt_Balance.Details.SpawnParameters() With {.ClientID = DirectCast(r.Fields, Editor.Fields).ClientID})
                        End If

                    Case "GRID_EDITCLIENTPAYMENTBUTTON"

                        ' Payment rows open in the payment editor but are keyed by the same
                        ' ClientReceiptID column as receipts, and lead on to the same balance
                        ' details screen.
                        If row.Value(Fields.Grid_Columns.ClientReceiptID) Is Nothing Then Return

                        'open in a window
                        '-----------------
                        Dim r = App.MainForm.OpenDialog(GetType(Screens.ClientPayment.Editor.Configuration), New ClientPayment.Editor.SpawnParameters() With {.ClientReceiptID = row.Value(Fields.Grid_Columns.ClientReceiptID)})
                        If r.Result <> DialogResult.Cancel And DirectCast(r.Fields, Screens.ClientPayment.Editor.Fields)?.ClientID IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Screens.ClientReceipt_Balance.Details.Configuration), New ClientReceipt_Balance.Details.SpawnParameters() With {.ClientID = DirectCast(r.Fields, Screens.ClientPayment.Editor.Fields).ClientID})
                        End If

                    Case "GRID_EDITCLIENTRECEIPT_ADJUSTMENTBUTTON"

                        ' Adjustments also use the ClientReceiptID column; their editor's Fields
                        ' type is cast separately to read the saved client.
                        If row.Value(Fields.Grid_Columns.ClientReceiptID) Is Nothing Then Return

                        Dim r = App.MainForm.OpenDialog(GetType(ClientReceipt_Adjustment.Editor.Configuration), New ClientReceipt_Adjustment.Editor.SpawnParameters() With {.ClientReceiptID = row.Value(Fields.Grid_Columns.ClientReceiptID)})
                        If r.Result <> DialogResult.Cancel And DirectCast(r.Fields, Screens.ClientReceipt_Adjustment.Editor.Fields)?.ClientID IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Screens.ClientReceipt_Balance.Details.Configuration), New ClientReceipt_Balance.Details.SpawnParameters() With {.ClientID = DirectCast(r.Fields, Screens.ClientReceipt_Adjustment.Editor.Fields).ClientID})
                        End If


                    Case "GRID_EDITSALESORDERBUTTON"

                        ' Sales orders open their details screen directly, keyed by the
                        ' SalesOrderID column, with no dialog and no follow-on screen.
                        If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Return

                        App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})

                End Select

            End With

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose: Grid  Tab row double click event
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

            With _cfg.Fields

                ' Permission comes from the first item of the grid's dropdown button. A double
                ' click counts as the edit receipt button when that item has full access, or is
                ' read-only but neither a data action nor modal. The row's IsNonAdjustmentReceipt
                ' must also be set; rows without it ignore double clicks.
                If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.FullAccess OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) AndAlso row.Value(Fields.Grid_Columns.IsNonAdjustmentReceipt) Then
                    Grid_ButtonClick(sender, "GRID_EDITCLIENTRECEIPTBUTTON", row)
                End If

            End With

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Filters the grid
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                'populate validation list
                Dim vl As New List(Of String)

                Dim dateFrom As Date? = .DateFromFilterDatePicker.Value
                Dim dateTo As Date? = .DateToFilterDatePicker.Value

                ' Dates are compared only when both are set, so a range with either end empty
                ' passes. For example, a From date one day after the To date adds the single
                ' message and stops the refresh.
                If dateFrom.HasValue And dateTo.HasValue AndAlso dateFrom > dateTo Then
                    vl.Add("'From Date' cannot be after 'To Date'")
                End If

                'show validation errors
                If vl.Count > 0 Then

                    ' Messages are joined one per line into one box, and the grid and its cache
                    ' are left untouched.
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, vl), False)

                Else

                    ' Dropping the cache item before Refresh makes the next grid load fetch fresh
                    ' data instead of reusing rows loaded under the previous filter.
                    Grid_DATA.CacheItem = Nothing

                    'set filter clicked flag as we are about to refresh the grid
                    _cfg.IsFilterButtonClicked = True

                    'refresh screen
                    _cfg.Refresh()

                End If

            End With
        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Clears the grid filters
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Order matters. The cache and spawn parameters are reset first, so the screen no
            ' longer carries the parameters it was opened with. The super filter is reset next, so
            ' the lock fields are already empty before the voucher box is cleared.
            With _cfg.Fields

                'reset the cache item
                Grid_DATA.CacheItem = Nothing

                'clear spawning params
                _cfg.SpawnParameters = New SpawnParameters()

                'clear super filters
                ResetSuperFilterValues()

                'clear filter values
                .ClientID = Nothing
                ' The stored ClientID and the selector's displayed name are cleared together,
                ' because ClientIDFilterSelector_Button_Click always sets them as a pair.
                .ClientIDFilterSelector.Value = Nothing
                .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                ' If emptying the voucher box raises VoucherNoFilterTextBox_TextChanged, its
                ' restore copies the lock values just reset, so the filters it touches come back
                ' empty and unlocked; the dates are assigned after that and keep their new values.
                .VoucherNoFilterTextBox.Value = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                ' Clearing sets both dates to RENNONOR.SysDate rather than leaving them empty, so a
                ' cleared filter covers a single day rather than every date.
                .DateFromFilterDatePicker.Value = RENNONOR.SysDate
                .DateToFilterDatePicker.Value = RENNONOR.SysDate
                .IsWWAgencyFilterCheckBox.IsChecked = False
                .IsNotWWAgencyFilterCheckBox.IsChecked = False

                ' The flag is cleared only after every control is reset, so the refresh that
                ' follows treats the list as not filtered by a Filter button press.
                _cfg.IsFilterButtonClicked = False

                'refresh screen
                _cfg.Refresh()

            End With
        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Collapses the filter panel
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' After collapsing, focus moves forward from the first control of the content panel,
            ' so keyboard focus lands in the content area and not on the collapsed filters.
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Focus last content control
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Expands the filter panel
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            ' Expanding hands focus to the first filter control so the user can type straight
            ' away.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' Select First Filter
            _cfg.SelectFirstFilter()

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the client button on the filter is pressed
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                ' The client selector opens with no client preselected; on any result other than
                ' Cancel, the filter id and the displayed name are both taken from the selector's
                ' Fields.
                Dim result = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters() With {.ClientID = Nothing})
                If result.Result <> DialogResult.Cancel Then
                    .ClientID = DirectCast(result.Fields, Screens.Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = DirectCast(result.Fields, Screens.Client.Selector.Fields).ClientName
                End If
            End With

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the client selector on the filter is changed
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields
                    ' Through its modal permission, the Filter button is hidden while the data
                    ' binder finds the filters invalid and shown with full access otherwise; every
                    ' filter change handler repeats this check.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag and clear grids
                If _cfg.IsInitialised Then

                    ' Only an initialised screen clears the filter flag and hides the content
                    ' panel, so rows loaded under the old filter are not left on show; changes
                    ' made while the screen is still being set up leave both alone.
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)

                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the payment method combobox on the filter is changed
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub PaymentMethodIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            ' Follows the same sequence as the client handler: Filter button availability first,
            ' then the cache is cleared, stale content is hidden once initialised, and
            ' RefreshState runs last, so the export button is hidden until data is loaded again.
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Handles either toggle of the agency checkbox with the common filter change sequence.
        ''' Nothing here stops both agency boxes being ticked at once; whether that is accepted is
        ''' left to Filters_IsValid.
        ''' </summary>
        Public Sub IsWWAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Mirrors the agency checkbox handler for the opposite flag, with no extra rules.
        ''' </summary>
        Public Sub IsNotWWAgencyFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the gift voucher no text box on the filter is changed
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub VoucherNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            ' Filter button availability is decided before the super filter logic below, so it
            ' reflects the filters as they stood when the voucher text changed, not after the
            ' other filters are cleared or restored.
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'gift voucher no super filter
                With _cfg.Fields

                    ' An empty voucher box restores the snapshot and unlocks every filter control.
                    ' This branch also runs when the super filter was never active, and then it
                    ' restores the initial or reset lock values: Nothing for the ids and dates,
                    ' False for the flags.
                    If .VoucherNoFilterTextBox.Value Is Nothing Then

                        _isVoucherNoSuperFilterActive = False

                        .ClientID = _ClientIDLockValue
                        .PaymentMethodIDFilterComboBox.SelectedValue = _PaymentMethodIDLockValue
                        .LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
                        .DateFromFilterDatePicker.Value = _DateFromLockValue
                        .DateToFilterDatePicker.Value = _DateToLockValue
                        .IsWWAgencyFilterCheckBox.IsChecked = _IsWWAgencyLockValue
                        .IsNotWWAgencyFilterCheckBox.IsChecked = _IsNotWWAgencyLockValue

                        .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                        .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess

                        .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                        .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess

                        .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                        .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess

                        .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                        .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess

                    Else

                        ' The snapshot is taken only when the box changes from empty to non-empty.
                        ' Typing a second digit finds the flag already set and keeps the values
                        ' saved before the first digit, so emptying the box later returns the
                        ' filters the user had chosen.
                        If Not _isVoucherNoSuperFilterActive Then

                            _isVoucherNoSuperFilterActive = True

                            _ClientIDLockValue = .ClientID
                            _PaymentMethodIDLockValue = .PaymentMethodIDFilterComboBox.SelectedValue
                            _LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue

                            ' Both dates are stored as nullable values, so a date the user had
                            ' left empty is restored as empty rather than as a default date.
                            _DateFromLockValue = .DateFromFilterDatePicker.Value
                            _DateToLockValue = .DateToFilterDatePicker.Value

                            _IsWWAgencyLockValue = .IsWWAgencyFilterCheckBox.IsChecked
                            _IsNotWWAgencyLockValue = .IsNotWWAgencyFilterCheckBox.IsChecked

                            ' While a voucher number is present, every other filter is cleared,
                            ' and with both dates empty no date range applies.
                            .ClientID = Nothing
                            .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                            .LocationIDFilterComboBox.SelectedValue = Nothing
                            .DateFromFilterDatePicker.Value = Nothing
                            .DateToFilterDatePicker.Value = Nothing
                            .IsWWAgencyFilterCheckBox.IsChecked = False
                            .IsNotWWAgencyFilterCheckBox.IsChecked = False

                            ' The other filters become read-only, and the client picker button is
                            ' hidden outright, so no cleared value can be entered again until the
                            ' voucher box is emptied.
                            .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Hidden

                            .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly

                            .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly

                            .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                            .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        End If

                    End If

                    'redraw
                    _cfg.DataBinder.ClientIDFilterSelector_SetDisplayValue()

                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the location combobox on the filter is changed
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            ' Location changes follow the common filter change sequence with no extra rules.
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the first date field date drop down value is changed
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            ' A From date change is not checked against the To date here; that comparison happens
            ' only in FilterButton_Click, and this handler just clears the cache and hides the
            ' stale list.
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the second date filter drop down value is changed
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            ' Like the From date handler: range checks happen on Leave, and the check that From is
            ' not after To happens in FilterButton_Click.
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                End With

                'clear db row
                Grid_DATA.CacheItem = Nothing

                'clear filter changed flag
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                'refresh state
                RefreshState()

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the gift voucher no on the filter is left
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub VoucherNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)

            ' An out-of-range value is reported and cleared, not clamped. The max check sees the
            ' value left by the min check, so a value already cleared for being too low is not
            ' reported twice. The bound prints through digit placeholders only, so it appears as
            ' plain digits with no separators.
            With _cfg.Fields

                'voucher no - check min value
                If .VoucherNoFilterTextBox.Value IsNot Nothing AndAlso .VoucherNoFilterTextBox.Value < .VoucherNoFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Gift Voucher No' cannot be less than {0:#################}", .VoucherNoFilterTextBox.MinValue))
                    .VoucherNoFilterTextBox.Value = Nothing
                End If

                'voucher no - check max value
                If .VoucherNoFilterTextBox.Value IsNot Nothing AndAlso .VoucherNoFilterTextBox.Value > .VoucherNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Gift Voucher No' cannot be greater than {0:#################}", .VoucherNoFilterTextBox.MaxValue))
                    .VoucherNoFilterTextBox.Value = Nothing
                End If

            End With

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the first date filter is left
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                ' Same report-and-clear rule as the voucher box, with the picker's bounds shown as
                ' day/month/year; after a clear, the second check finds Nothing and is skipped.
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
                    .DateFromFilterDatePicker.Value = Nothing
                End If
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With

        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Event fired when the second date filter is left
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' The To date is checked only against its own picker's bounds; its order relative
                ' to the From date is left to FilterButton_Click.
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
                    .DateToFilterDatePicker.Value = Nothing
                End If

                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
                    .DateToFilterDatePicker.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Called from ClearFilterButton_Click. It forgets the voucher snapshot and lifts the super
        ''' filter lock from every filter control, but changes neither the filter values nor the
        ''' voucher box.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()
            With _cfg.Fields

                _isVoucherNoSuperFilterActive = False

                _ClientIDLockValue = Nothing
                _PaymentMethodIDLockValue = Nothing

                _LocationIDLockValue = Nothing

                _DateFromLockValue = Nothing
                _DateToLockValue = Nothing

                _IsWWAgencyLockValue = False
                _IsNotWWAgencyLockValue = False

                .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess

                .PaymentMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                .LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                .DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                .DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess

                .IsWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
                .IsNotWWAgencyFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.FullAccess
            End With
        End Sub

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Gets the current state scenario based on the grid data.
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Protected Function GetState() As State

            ' State comes only from the shared cache item: a missing cache item and one whose Data
            ' is empty both count as no grid data, so clearing the cache in a filter handler makes
            ' the next RefreshState report no data.
            With _cfg.Fields

                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        '
        'Purpose:	Updates the state of each control based on the current stage.
        '
        '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' The state is recomputed first, so the permission rule below uses the current
                    ' cache and not the previous call's result.
                    _currentState = GetState()

                    ' Always reset permissions to Full Access before applying states
                    .GridTab.ControlPermissions.ResetState()

                    ' Always reset permissions to Full Access before applying states
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' Only the no-data case changes anything; with data present the export button
                    ' keeps the full access set by the reset. For example, right after a filter
                    ' change clears the cache, HasNoGridData is True and the button is hidden.
                    If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    ' The state permission is set between reset and apply, so the applied result
                    ' includes it; the grid tab is reset and applied with no state rule of its
                    ' own.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ce As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ControlErrorType.UnExpectedException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


    End Class

End Namespace
