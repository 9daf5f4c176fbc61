' Drives the supplier invoice balance details screen. It handles keyboard shortcuts, binds and
' validates two grids (PurchaseOrder_UnallocatedGrid and SupplierInvoice_UnallocatedGrid),
' switches the screen and main window in and out of a modal editing state, and runs save and
' cancel. Grid edits flow through the *_GridChanged methods, which stamp each row's COLUMN_ISVALID
' and then call Main_RefreshControlPermissions. That method reads the dirty flags and the
' *_IsValid results to set permission types on menus, text boxes, grids and buttons. All work goes
' through the shared Configuration in _cfg, and _mModalState remembers the last applied modal
' state between calls.
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers.Menu
Imports CloudStreet.WinForms.Helpers.Win32
Imports QUAVIRA.Main.Screens.WhatsNewManager


Namespace SupplierInvoice_Balance.Details


  ''' <summary>
  ''' Event handlers and validation for the screen; each handler reaches controls, data binding and
  ''' custom methods only through _cfg.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration giving access to Fields, DataBinder, CustomMethods, Refresh and
    ''' the abort-and-close error state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set only by RefreshState through its backing field, from GetState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    ''' <summary>
    ''' Only stores the configuration; grids are initialised later by RefreshGrids_MainTab.
    ''' </summary>
    Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub


    ''' <summary>
    ''' F7 and F8 move focus forward and back, F12 and F11 only focus Save or Cancel, while Alt+S
    ''' and Alt+C also run the click handlers.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            'Tab
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            'Shift-Tab
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            ' F12 focuses the Save button on the Main tab but does not save.
            If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Alt+S saves only when the button has Full permission and the Main tab is showing;
            ' MainSaveButton_Click checks the permission again itself.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "Main" Then
              .Fields.MainSaveButton.Select()
              ' Sender and event args are passed as Nothing; the save handler does not read them.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full AndAlso .Fields.Tabs.SelectedTab = "Main" Then
              .Fields.MainCancelButton.Select()
              ' Runs cancel directly, which may close the screen or reload it depending on whether
              ' a SupplierID is set.
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As ScreenDataException
        ' Screen data errors keep their own error type, parameter text and user message; any other
        ' exception is reported as a ScreenApplicationError.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(SystemErrorType.ScreenApplicationError, , ex)
      Finally
        ' Runs after either path, and also when the abort flag was already set, handing the screen
        ' to the main form's critical error handling.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)
      ' Bind the grid to its data, if not yet initialised or if grid is dirty
      ' To make sure leave the screen, then come back to the screen doesn't refresh the grid, 'IsValid'method is called 
      If Not _cfg.Fields.PurchaseOrder_UnallocatedGrid.IsInitialised Then
        ' A grid must be initialised before it can be bound, so this happens before the refresh
        ' test below.
        _cfg.Fields.PurchaseOrder_UnallocatedGrid.Initialise()
      End If
      ' Rebinds when the screen is not yet initialised, when the grid is dirty, or when its cached
      ' data reports invalid. For example, an initialised screen with a clean grid and valid data
      ' gives Not (True AndAlso True) OrElse False, so the refresh is skipped.
      If (Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.PurchaseOrder_UnallocatedGrid.IsDirty)) OrElse Not PurchaseOrder_UnallocatedGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_PurchaseOrder_UnallocatedGrid()
        ' After a fresh bind the grid's dependency permission is opened to Full.
        _cfg.Fields.PurchaseOrder_UnallocatedGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full
      End If

      If Not _cfg.Fields.SupplierInvoice_UnallocatedGrid.IsInitialised Then
        _cfg.Fields.SupplierInvoice_UnallocatedGrid.Initialise()
      End If
      ' Same refresh test as the purchase order grid, applied to the supplier invoice grid's own
      ' dirty flag and data.
      If (Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.SupplierInvoice_UnallocatedGrid.IsDirty)) OrElse Not SupplierInvoice_UnallocatedGrid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_SupplierInvoice_UnallocatedGrid()
        _cfg.Fields.SupplierInvoice_UnallocatedGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full
      End If
    End Sub

    Public Sub PurchaseOrder_UnallocatedGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
      If row IsNot Nothing Then
        ' Stores the row's validity in the COLUMN_ISVALID column, which
        ' PurchaseOrder_UnallocatedGrid_IsValid later scans for every row.
        row.Value(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ISVALID) = PurchaseOrder_UnallocatedGrid_RowIsValid(row)
      End If
      ' Runs even when row is Nothing, so a grid change with no current row still recalculates
      ' modal state and button permissions.
      Main_RefreshControlPermissions(UserInteractionType.MainGrid, _cfg.Fields.PurchaseOrder_UnallocatedGrid.Name)
    End Sub

    Public Sub SupplierInvoice_UnallocatedGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
      If row IsNot Nothing Then
        row.Value(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ISVALID) = SupplierInvoice_UnallocatedGrid_RowIsValid(row)
      End If
      ' Uses the MainGrid interaction type, so only text boxes and the edit button change
      ' permission when the modal state flips.
      Main_RefreshControlPermissions(UserInteractionType.MainGrid, _cfg.Fields.SupplierInvoice_UnallocatedGrid.Name)
    End Sub

    Public Sub PurchaseOrder_UnallocatedGrid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
      With _cfg.Fields
        ' Validity and permissions are updated before the custom method runs, so the custom code
        ' sees the refreshed row state.
        PurchaseOrder_UnallocatedGrid_GridChanged(sender, row)
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.PurchaseOrder_UnallocatedGrid_CellValueChanged(sender, column, row)
          ' This exception is raised inside the Try, so the Catch below takes it and logs it like
          ' any other custom method failure.
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
          ' The message box appears only when the custom method returned without an exception.
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
        End Try
      End With
    End Sub

    Public Sub SupplierInvoice_UnallocatedGrid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
      With _cfg.Fields
        SupplierInvoice_UnallocatedGrid_GridChanged(sender, row)
        Try
          ' Same order as the purchase order grid: stamp validity first, then call the custom
          ' method and log any failure.
          _cfg.CustomMethodResult = _cfg.CustomMethods.SupplierInvoice_UnallocatedGrid_CellValueChanged(sender, column, row)
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
        End Try
      End With
    End Sub

    Public Sub PurchaseOrder_UnallocatedGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      With _cfg.Fields
        ' Only the edit purchase order button is handled; any other button name does nothing.
        Select Case buttonName
          Case "PURCHASEORDER_UNALLOCATEDGRID_EDITPURCHASEORDERBUTTON"
            ' A row with no PurchaseOrderID opens nothing.
            If row.Value(Fields.PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub
            ' Opens the purchase order details screen, passing the row's ID converted to Integer?
            ' as the spawn parameter.
            App.MainForm.OpenScreen(GetType(Global.QUAVIRA.Main.Screens.PurchaseOrder.Details.Configuration), New Global.QUAVIRA.Main.Screens.PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = CType(row.Value(Fields.PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID), Integer?)})
        End Select
      End With
    End Sub

    Friend Sub PurchaseOrder_UnallocatedGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
      With _cfg.Fields
        ' Reacts only to clicks on the error button column of rows whose error flag is true.
        If column.Equals(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORFLAG)) Then
          ' When the error text is empty, a fixed fallback message is shown instead.
          If row.Value(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    Friend Sub SupplierInvoice_UnallocatedGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
      With _cfg.Fields
        ' Same error-button handling as the purchase order grid, using the supplier invoice grid's
        ' columns.
        If column.Equals(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    Friend Sub PurchaseOrder_UnallocatedGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
      With _cfg.Fields
        ' A double click acts as the edit button when its permission is Full, or Partial with the
        ' button neither a data action nor modal. It goes through
        ' PurchaseOrder_UnallocatedGrid_ButtonClick, so the empty-ID check still applies.
        If (Fields.PurchaseOrder_UnallocatedGrid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Full) OrElse (Fields.PurchaseOrder_UnallocatedGrid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Partial AndAlso (Not Fields.PurchaseOrder_UnallocatedGrid_Columns.EditPurchaseOrderButton.IsDataAction) AndAlso (Not Fields.PurchaseOrder_UnallocatedGrid_Columns.EditPurchaseOrderButton.ControlPermissions.IsModal)) Then PurchaseOrder_UnallocatedGrid_ButtonClick(sender, "PURCHASEORDER_UNALLOCATEDGRID_EDITPURCHASEORDERBUTTON", row)
      End With
    End Sub

    ''' <summary>
    ''' Last modal state applied to the main form; it starts False, so a first call with nothing
    ''' dirty leaves the broad permissions untouched.
    ''' </summary>
    Private _mModalState As Boolean
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields
        ' The screen counts as modal when the data binder or either grid has unsaved changes.
        Dim isCurrentlyModal As Boolean = _cfg.DataBinder.IsDirty
        If _cfg.Fields.PurchaseOrder_UnallocatedGrid.IsDirty Then isCurrentlyModal = True
        If _cfg.Fields.SupplierInvoice_UnallocatedGrid.IsDirty Then isCurrentlyModal = True

        ' Both grids must pass validation for Save to be enabled below.
        Dim isValid As Boolean = True
        If Not PurchaseOrder_UnallocatedGrid_IsValid() Then isValid = False
        If Not SupplierInvoice_UnallocatedGrid_IsValid() Then isValid = False

        ' Menus, other windows and field permissions are changed only when the modal state flips,
        ' not on every call.
        If isCurrentlyModal <> _mModalState Then
          Dim mainTabPermissionType As PermissionType
          Dim dialogTabPermissionType As PermissionType

          _mModalState = isCurrentlyModal
          App.MainForm.IsModal = isCurrentlyModal
          ' While modal, the main tab drops to Partial and other windows and menus are limited;
          ' leaving modal restores Full.
          If isCurrentlyModal Then
            mainTabPermissionType = PermissionType.Partial
            dialogTabPermissionType = PermissionType.ReadOnly
          Else
            mainTabPermissionType = PermissionType.Full
            dialogTabPermissionType = PermissionType.Full
          End If

          App.MainForm.SetNonActiveWindows(mainTabPermissionType)

          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = mainTabPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = mainTabPermissionType

          ' MainGrid changes only the text boxes, NotSet changes only the grids, and SpawnScreen
          ' changes both. Any other interaction type changes neither here.
          If userInteractionType = UserInteractionType.MainGrid Then
            .CurrencyCodeTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierBalanceTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierNameTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .UnallocatedInvoiceAmtTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .UnallocatedOrderAmtTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .PurchaseOrderTotalTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierInvoiceTotalTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
          ElseIf userInteractionType = UserInteractionType.NotSet Then
            .PurchaseOrder_UnallocatedGrid.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierInvoice_UnallocatedGrid.ControlPermissions.ModalPermissionType = mainTabPermissionType
          ElseIf userInteractionType = UserInteractionType.SpawnScreen Then
            .PurchaseOrder_UnallocatedGrid.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierInvoice_UnallocatedGrid.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .CurrencyCodeTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierBalanceTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierNameTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .UnallocatedInvoiceAmtTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .UnallocatedOrderAmtTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .PurchaseOrderTotalTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
            .SupplierInvoiceTotalTextBox.ControlPermissions.ModalPermissionType = mainTabPermissionType
          End If
          ' The edit button is updated on every modal flip, whatever the interaction type.
          Fields.PurchaseOrder_UnallocatedGrid_Columns.EditPurchaseOrderButton.ControlPermissions.ModalPermissionType = mainTabPermissionType
        End If

        ' Save is Full only when there are changes and both grids are valid. For example, a dirty
        ' grid with one row whose COLUMN_ISVALID is False sets Save to ReadOnly.
        If isCurrentlyModal AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If

        ' Cancel stays available while changes are pending, or when no supplier is loaded so the
        ' screen can still be closed.
        If isCurrentlyModal OrElse .SupplierID Is Nothing Then
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If

        ' Permissions are reapplied on every call, so the Save and Cancel changes above take
        ' effect even when the modal state did not flip.
        .PurchaseOrder_UnallocatedGrid.ApplyPermissionType()
        .SupplierInvoice_UnallocatedGrid.ApplyPermissionType()
      End With
    End Sub

    Public Function PurchaseOrder_UnallocatedGrid_IsValid() As Boolean
      With _cfg.Fields
        ' A ReadOnly grid or one without data counts as valid.
        If .PurchaseOrder_UnallocatedGrid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly OrElse .PurchaseOrder_UnallocatedGrid.Data Is Nothing Then Return True

        ' Finds any row whose COLUMN_ISVALID is not True. Every row needs a non-empty value there,
        ' since .Value on an empty Boolean? throws.
        Dim hasInvalidRow As Boolean = (From row In .PurchaseOrder_UnallocatedGrid.Data Where Not (row.Field(Of Boolean?)(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName)).Value).Any()

        If Not hasInvalidRow AndAlso .PurchaseOrder_UnallocatedGrid.IsDirty Then
          ' When every stamped row is valid but the grid is dirty, the current row is also
          ' checked; RowIsValid fails only when there is no current row.
          Return PurchaseOrder_UnallocatedGrid_RowIsValid(.PurchaseOrder_UnallocatedGrid.CurrentRow(True))
        Else
          Return Not hasInvalidRow
        End If
      End With
    End Function

    ''' <summary>
    ''' The only rule is that a row must exist; any non-null row is valid.
    ''' </summary>
    Public Function PurchaseOrder_UnallocatedGrid_RowIsValid(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        If row Is Nothing Then Return False
        Return True
      End With
    End Function

    Public Function SupplierInvoice_UnallocatedGrid_IsValid() As Boolean
      With _cfg.Fields
        ' Same validation rules as PurchaseOrder_UnallocatedGrid_IsValid, applied to the supplier
        ' invoice grid.
        If .SupplierInvoice_UnallocatedGrid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly OrElse .SupplierInvoice_UnallocatedGrid.Data Is Nothing Then Return True

        Dim hasInvalidRow As Boolean = (From row In .SupplierInvoice_UnallocatedGrid.Data Where Not (row.Field(Of Boolean?)(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName)).Value).Any()

        If Not hasInvalidRow AndAlso .SupplierInvoice_UnallocatedGrid.IsDirty Then
          Return SupplierInvoice_UnallocatedGrid_RowIsValid(.SupplierInvoice_UnallocatedGrid.CurrentRow(True))
        Else
          Return Not hasInvalidRow
        End If
      End With
    End Function

    ''' <summary>
    ''' As with the purchase order grid, only a missing row is invalid.
    ''' </summary>
    Public Function SupplierInvoice_UnallocatedGrid_RowIsValid(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        If row Is Nothing Then Return False
        Return True
      End With
    End Function

    Protected Function GetState() As State
      With _cfg.Fields
        ' Builds the state from whether a supplier is loaded; the two flags are always opposites.
        Return New State(.SupplierID Is Nothing,
                                      .SupplierID IsNot Nothing)
      End With
    End Function

    ''' <summary>
    ''' Recomputes CurrentState, then resets and reapplies the main tab's permissions so controls
    ''' follow the new state. Errors are routed to abort-and-close as in KeyDown.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()
          .MainTab.ControlPermissions.ResetState()
          .MainTab.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(SystemErrorType.ScreenApplicationError, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim success As Boolean = True
      Dim refreshscreen As Boolean = True
      Dim saveOk As Boolean = False
      With _cfg.Fields
        ' Guards against calls from the keyboard shortcut or elsewhere when Save is not fully
        ' enabled.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then Exit Sub
        ' A failed pre-save step from the data binder stops the save before any custom code runs.
        If Not _cfg.DataBinder.Main_PreSave Then Exit Sub
        Try
          ' The actual save is done by the custom Main_Save method; its message is shown whether
          ' it succeeded or not.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          success = _cfg.CustomMethodResult.Success
          If success Then
            saveOk = True
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          ' After a logged exception the screen is not refreshed, so edits and dirty state remain.
          Exit Sub
        End Try
        ' Reloads the screen only after a successful save; refreshscreen is always True here.
        If (success And refreshscreen) Then _cfg.Refresh()
      End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        ' With no supplier loaded, cancel clears the binder's dirty flag, recalculates permissions
        ' with SpawnScreen and closes the screen.
        If .SupplierID Is Nothing Then
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.SpawnScreen)
          App.MainForm.CloseScreen(_cfg)
        Else
          ' With a supplier loaded, cancel resets both grids' counts and reloads the screen,
          ' discarding edits.
          .PurchaseOrder_UnallocatedGrid.ResetCounts()
          .SupplierInvoice_UnallocatedGrid.ResetCounts()
          _cfg.Refresh()
        End If
      End With
    End Sub

    Friend Sub PurchaseOrder_UnallocatedGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' When leaving an invalid grid, an unfinished new current row is deleted; existing rows
        ' are left as they are.
        If Not PurchaseOrder_UnallocatedGrid_IsValid() Then
          If (.PurchaseOrder_UnallocatedGrid.CurrentRow(False) IsNot Nothing) AndAlso .PurchaseOrder_UnallocatedGrid.CurrentRow(False).IsNewRow Then
            .PurchaseOrder_UnallocatedGrid.DeleteCurrentRow()
          End If
        End If
      End With
    End Sub

    Friend Sub SupplierInvoice_UnallocatedGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' Same leave handling for the supplier invoice grid: only a current new row is removed
        ' when the grid fails validation.
        If Not SupplierInvoice_UnallocatedGrid_IsValid() Then
          If (.SupplierInvoice_UnallocatedGrid.CurrentRow(False) IsNot Nothing) AndAlso .SupplierInvoice_UnallocatedGrid.CurrentRow(False).IsNewRow Then
            .SupplierInvoice_UnallocatedGrid.DeleteCurrentRow()
          End If
        End If
      End With
    End Sub

  End Class

End Namespace
