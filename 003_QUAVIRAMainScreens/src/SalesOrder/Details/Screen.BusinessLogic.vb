' Holds the event-driven logic of the sales order details screen: keyboard shortcuts, lazy loading
' of its tab grids, state-based column permissions for the order line grid, and the edit and
' delete buttons inside the line and credit line grids. Everything goes through the shared _cfg
' object, which exposes the screen's Fields, DataBinder, BusinessLogic, CustomMethods and abort
' flag. Built-in handling runs first and the matching CustomMethods hook runs after it, with hook
' exceptions logged rather than rethrown. Errors in KeyDown and RefreshState_SalesOrderLineGrid
' mark the screen for abort, and their Finally blocks then pass it to
' MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common

Namespace SalesOrder.Details
Partial Public Class BusinessLogic

#Region " Declarations "

#End Region

#Region " Overrides "

#End Region

#Region " Control Code "

#End Region

#Region " Key Down "

  ''' <summary>
  ''' Maps function keys and Alt shortcuts to navigation, save and cancel actions. Every action is
  ''' routed by the name of the selected tab, so only the Main, SalesOrderLine and DeliveryDetails
  ''' tabs react to the save and cancel keys. On any other tab these keys do nothing here, although
  ''' the custom hook still runs. Because a tab has exactly one name, at most one of each group of
  ''' tab checks can match.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      Dim cfg As Configuration = _cfg

      ' F7 and F8 both start from the currently active control and differ only in the Boolean
      ' passed to SelectNextControl (False for F7, True for F8).
      If e.KeyCode = Keys.F7 Then
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
      ElseIf e.KeyCode = Keys.F8 Then
        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

      ElseIf e.KeyCode = Keys.F12 Then
        ' F12 only moves focus to the save button of the visible tab and does not run the save;
        ' Alt+S below is the key that actually saves.
        If cfg.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
        If cfg.Fields.Tabs.SelectedTab = "SalesOrderLine" Then _cfg.Fields.SalesOrderLineSaveButton.Select()
        If cfg.Fields.Tabs.SelectedTab = "DeliveryDetails" Then _cfg.Fields.DeliveryDetailsSaveButton.Select()

      ElseIf e.Alt And e.KeyCode = Keys.S Then
        ' A save runs only when the button's current permission allows it, so the shortcut cannot
        ' get past a save button the user could not click. The button is selected first so that
        ' focus leaves the field being edited before the click handler is called with Nothing
        ' arguments.
        If cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowWrite AndAlso
           cfg.Fields.Tabs.SelectedTab = "Main" Then
          cfg.Fields.MainSaveButton.Select()
          cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
        End If
        If cfg.Fields.SalesOrderLineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowWrite AndAlso
           cfg.Fields.Tabs.SelectedTab = "SalesOrderLine" Then
          cfg.Fields.SalesOrderLineSaveButton.Select()
          cfg.BusinessLogic.SalesOrderLineSaveButton_Click(Nothing, Nothing)
        End If
        ' The DeliveryDetails button is tested against PermissionType.Editable, unlike the other
        ' two buttons, which are tested against AllowWrite.
        If cfg.Fields.DeliveryDetailsSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso
           cfg.Fields.Tabs.SelectedTab = "DeliveryDetails" Then
          cfg.Fields.DeliveryDetailsSaveButton.Select()
          cfg.BusinessLogic.DeliveryDetailsSaveButton_Click(Nothing, Nothing)
        End If

      ElseIf e.KeyCode = Keys.F11 Then
        ' F11 mirrors F12 for the cancel buttons: it gives them focus without running the cancel.
        If cfg.Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
        If cfg.Fields.Tabs.SelectedTab = "SalesOrderLine" Then _cfg.Fields.SalesOrderLineCancelButton.Select()
        If cfg.Fields.Tabs.SelectedTab = "DeliveryDetails" Then _cfg.Fields.DeliveryDetailsCancelButton.Select()

      ElseIf e.Alt And e.KeyCode = Keys.C Then
        ' All three tabs route Alt+C to the same CancelButton_Click handler. Only the permission
        ' check and the button that receives focus differ from tab to tab.
        If cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowWrite AndAlso
           cfg.Fields.Tabs.SelectedTab = "Main" Then
          cfg.Fields.MainCancelButton.Select()
          cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If
        If cfg.Fields.SalesOrderLineCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowWrite AndAlso
           cfg.Fields.Tabs.SelectedTab = "SalesOrderLine" Then
          cfg.Fields.SalesOrderLineCancelButton.Select()
          cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If
        If cfg.Fields.DeliveryDetailsCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso
           cfg.Fields.Tabs.SelectedTab = "DeliveryDetails" Then
          cfg.Fields.DeliveryDetailsCancelButton.Select()
          cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If

      End If

    Catch ex As Structures.ScreenDataException
      ' A ScreenDataException carries its own error type, parameter text and user message, and all
      ' of them are forwarded. Any other exception is reported as OtherError together with the
      ' exception itself.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.OtherError, , ex)
    Finally
      ' Runs whether or not an exception occurred, so an abort flag set earlier by other code is
      ' also handled here.
      If _cfg.IsAbortAndClose Then _
        MainForm.ScreenCriticalError(_cfg)
    End Try

    ' call the custom method
    Try
      ' The custom hook runs after the built-in handling, even when that handling has just flagged
      ' the screen for abort. A failure in the hook is only logged, so it can never close the
      ' screen.
      _cfg.CustomMethods.KeyDown(e)
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex)
    End Try

  End Sub

#End Region

#Region " Grid: SalesOrderLine "

  ''' <summary>
  ''' Tab handler for the order line grid: sender and e are unused. The grid is built on first use,
  ''' its column permissions are recalculated on every call, and its data is reloaded only when
  ''' needed.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderLineTab(sender As Object, e As System.EventArgs)

    If Not _cfg.Fields.SalesOrderLineGrid.IsInitialised Then
      _cfg.Fields.SalesOrderLineGrid.Initialise()
    End If

    ' Permissions are recalculated before the optional reload, so they reflect the current order
    ' state even when the data is not reloaded.
    _cfg.BusinessLogic.RefreshState_SalesOrderLineGrid()

    ' Data is reloaded only if the screen has not finished initialising, the grid holds unsaved
    ' changes, or the grid's cached data reports itself invalid. Otherwise switching back to the
    ' tab keeps the rows already shown.
    If Not _cfg.IsInitialised OrElse
       _cfg.Fields.SalesOrderLineGrid.IsDirty OrElse
       Not SalesOrderLineGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_SalesOrderLineGrid()
      ' After a reload, the grid's dependency permission is set to AllowWrite. The state-based
      ' permissions set elsewhere are left as they are.
      _cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.AllowWrite
    End If

  End Sub

#End Region

#Region " Grid: SalesOrderCreditLine "

  ''' <summary>
  ''' Works like the order line tab handler but recalculates no column state; it only initialises
  ''' the grid on first use and reloads it under the same three conditions.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderCreditLineTab(sender As Object, e As System.EventArgs)

    If Not _cfg.Fields.SalesOrderCreditLineGrid.IsInitialised Then
      _cfg.Fields.SalesOrderCreditLineGrid.Initialise()
    End If

    If Not _cfg.IsInitialised OrElse
       _cfg.Fields.SalesOrderCreditLineGrid.IsDirty OrElse
       Not SalesOrderCreditLineGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_SalesOrderCreditLineGrid()
      _cfg.Fields.SalesOrderCreditLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.AllowWrite
    End If

  End Sub

#End Region

#Region " Grid: SalesOrderLine_VCIS "

  ''' <summary>
  ''' Same lazy initialise-and-conditional-reload pattern, applied to the SalesOrderLine_VCIS grid.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderLine_VCISTab(sender As Object, e As System.EventArgs)

    If Not _cfg.Fields.SalesOrderLine_VCISGrid.IsInitialised Then
      _cfg.Fields.SalesOrderLine_VCISGrid.Initialise()
    End If

    If Not _cfg.IsInitialised OrElse
       _cfg.Fields.SalesOrderLine_VCISGrid.IsDirty OrElse
       Not SalesOrderLine_VCISGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_SalesOrderLine_VCISGrid()
      _cfg.Fields.SalesOrderLine_VCISGrid.ControlPermissions.DependencyPermissionType = PermissionType.AllowWrite
    End If

  End Sub

#End Region

#Region " Grid: ClientReceiptReconciliation "

  ''' <summary>
  ''' Same lazy initialise-and-conditional-reload pattern, applied to the client receipt
  ''' reconciliation grid.
  ''' </summary>
  Public Sub RefreshGrids_ClientReceiptReconciliationTab(sender As Object, e As System.EventArgs)

    If Not _cfg.Fields.ClientReceiptReconciliationGrid.IsInitialised Then
      _cfg.Fields.ClientReceiptReconciliationGrid.Initialise()
    End If

    If Not _cfg.IsInitialised OrElse
       _cfg.Fields.ClientReceiptReconciliationGrid.IsDirty OrElse
       Not ClientReceiptReconciliationGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_ClientReceiptReconciliationGrid()
      _cfg.Fields.ClientReceiptReconciliationGrid.ControlPermissions.DependencyPermissionType = PermissionType.AllowWrite
    End If

  End Sub

#End Region

#Region " Grid: SalesOrderLine_Dispatch "

  ''' <summary>
  ''' Same lazy initialise-and-conditional-reload pattern, applied to the dispatch grid.
  ''' </summary>
  Public Sub RefreshGrids_SalesOrderLine_DispatchTab(sender As Object, e As System.EventArgs)

    If Not _cfg.Fields.SalesOrderLine_DispatchGrid.IsInitialised Then
      _cfg.Fields.SalesOrderLine_DispatchGrid.Initialise()
    End If

    If Not _cfg.IsInitialised OrElse
       _cfg.Fields.SalesOrderLine_DispatchGrid.IsDirty OrElse
       Not SalesOrderLine_DispatchGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_SalesOrderLine_DispatchGrid()
      _cfg.Fields.SalesOrderLine_DispatchGrid.ControlPermissions.DependencyPermissionType = PermissionType.AllowWrite
    End If

  End Sub

#End Region

#Region " Refresh State - SalesOrderLineGrid "

  ''' <summary>
  ''' Recomputes which order line columns are editable from the current State in three passes: reset
  ''' every permission, apply each rule that holds, then apply the results to the columns. The
  ''' passes must stay in this order, because the rules only ever assign a value when their
  ''' condition is true.
  ''' </summary>
  Public Sub RefreshState_SalesOrderLineGrid()
    Try
      With _cfg.Fields
        Dim currentState As State = GetState()

        ' Without these resets, a permission from an earlier state would carry over. For example,
        ' a delete button disabled while the order was cancelled would stay disabled after the
        ' order reopened.
        .SalesOrderLineGrid.ControlPermissions.ResetState()

        Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.VoucherNoText.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.ProductID.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.DispatchRotationNo.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.ItemQty.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.BrokingItemPrice.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.BrokingLinePrice.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.MagicNo.ControlPermissions.ResetState()
        Fields.SalesOrderLineGrid_Columns.WooCommerceVoucherNo.ControlPermissions.ResetState()

        If currentState.IsCancelled Then .SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.IsConfirmed Then .SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.HasGiftVoucher Then Fields.SalesOrderLineGrid_Columns.ProductID.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.HasGiftVoucher Then Fields.SalesOrderLineGrid_Columns.ItemQty.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.HasNoGiftVoucher Then Fields.SalesOrderLineGrid_Columns.VoucherNoText.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.HasNoGiftVoucher Then Fields.SalesOrderLineGrid_Columns.WooCommerceVoucherNo.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.IsCancelled Then Fields.SalesOrderLineGrid_Columns.ProductID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.IsCancelled Then Fields.SalesOrderLineGrid_Columns.DispatchRotationNo.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.IsCancelled Then Fields.SalesOrderLineGrid_Columns.ItemQty.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.IsConfirmed Then Fields.SalesOrderLineGrid_Columns.ProductID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.IsConfirmed Then Fields.SalesOrderLineGrid_Columns.DispatchRotationNo.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.IsConfirmed Then Fields.SalesOrderLineGrid_Columns.ItemQty.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' DispatchRotationNo is disabled unless the state reports a Tilbury duty-paid dispatch or
        ' a duty-paid dispatch from bond.
        If currentState.IsNotDispatchTilburyDutyPaidAndNotDutyPaidDispatchFromBond Then Fields.SalesOrderLineGrid_Columns.DispatchRotationNo.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Broking and non-broking lines are mutually exclusive in their effect. Broking disables
        ' MagicNo and locks ProductID and ItemQty, while non-broking disables the two broking
        ' price columns.
        If currentState.StockTypeID_Broking Then Fields.SalesOrderLineGrid_Columns.MagicNo.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.StockTypeID_Broking Then Fields.SalesOrderLineGrid_Columns.ProductID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.StockTypeID_Broking Then Fields.SalesOrderLineGrid_Columns.ItemQty.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If currentState.StockTypeID_NotBroking Then Fields.SalesOrderLineGrid_Columns.BrokingItemPrice.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.StockTypeID_NotBroking Then Fields.SalesOrderLineGrid_Columns.BrokingLinePrice.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.StockTypeID_NotDutyPaid Then Fields.SalesOrderLineGrid_Columns.ItemQty.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' Any one of cancelled, confirmed, dispatched or not-open is enough to disable the delete
        ' button, since every one of these rules assigns the same value.
        If currentState.IsCancelled Then Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.IsConfirmed Then Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.IsDispatched Then Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If currentState.OrderStatusID_NotOpen Then Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

        ' Only the per-column permissions are applied here. The grid-level permission reset above
        ' is left for other code to apply.
        Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.VoucherNoText.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.ProductID.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.DispatchRotationNo.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.ItemQty.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.BrokingItemPrice.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.BrokingLinePrice.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.MagicNo.ControlPermissions.ApplyPermissionType()
        Fields.SalesOrderLineGrid_Columns.WooCommerceVoucherNo.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorType.OtherError, , ex)
    Finally
      If _cfg.IsAbortAndClose Then _
        MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

#End Region

#Region " GridChangedEvent - Grid: SalesOrderLineGrid "

  ''' <summary>
  ''' Called after any change to a line row, including from the cell-change and delete handlers
  ''' below. It stores the row's validity in the hidden ISVALID column and then refreshes the
  ''' screen's control permissions for the order line section. A Nothing row skips the validity
  ''' update but still triggers the permission refresh.
  ''' </summary>
  Public Sub SalesOrderLineGrid_GridChanged(ByVal sender As Object,
                                            ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

    If row IsNot Nothing Then
      row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID) = SalesOrderLineGrid_RowIsValid(row)
    End If

    SalesOrderLine_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed, _cfg.Fields.SalesOrderLineGrid.Name)

  End Sub

#End Region

#Region " CellValueChangedEvent - Grid: SalesOrderLineGrid "

  Public Sub SalesOrderLineGrid_CellValueChanged(ByVal sender As Object,
                                                 ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn,
                                                 ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    Dim screenFields As Fields = _cfg.Fields

    ' update the row
    SalesOrderLineGrid_GridChanged(sender, row)

    ' call the custom method
    Try
      ' A ScreenDataException thrown from the hook's result is caught by the Catch just below and
      ' logged. It therefore does not abort the screen the way it does in KeyDown.
      _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLineGrid_CellValueChanged(sender, column, row)
      If _cfg.CustomMethodResult.IsScreenDataException Then
        Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
      ElseIf _cfg.CustomMethodResult.HasMessage Then
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex)
    End Try

  End Sub

#End Region

#Region " CellEditorInitialised - Grid: SalesOrderLineGrid "

  Public Sub SalesOrderLineGrid_CellEditorInitialised(ByVal sender As Object,
                                                      ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn,
                                                      ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    Dim screenFields As Fields = _cfg.Fields

    ' set default values for new rows
    If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing Then
      If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderID) Is Nothing Then
        row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderID) = screenFields.SalesOrderID
      End If
    End If

    ' depending on the column,
    ' set the combo filter for the new row
    Select Case column.ColumnName
      Case Fields.SalesOrderLineGrid_Columns.ProductID.ColumnName
        ' Only new rows get their product combo rebound to the products fetched for the screen's
        ' ClientID; existing rows keep the list they already have. A failed fetch throws a
        ' ScreenDataException, which is not caught in this method and so propagates to the caller.
        If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing Then
          Dim result As DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.Get(
            True, screenFields.ClientID)
          If Not result.Success Then Throw New Structures.ScreenDataException(result, False, False)
          screenFields.SalesOrderLineGrid.RebindCombo(result.Data)
        End If
    End Select

  End Sub

#End Region

#Region " ButtonClick - Grid - SalesOrderLine "

  Public Sub SalesOrderLineGrid_ButtonClick(ByVal sender As Object,
                                            ByVal buttonName As String,
                                            ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    Dim screenFields As Fields = _cfg.Fields

    Select Case buttonName
      Case "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON"
        ' An unsaved row has no database ID to pass to an editor, so the button does nothing for
        ' it.
        If row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing Then Return

        ' Each flag is tested on its own rather than with ElseIf, so a row with more than one flag
        ' set opens every matching editor dialog in turn. Each editor receives only the line ID.
        If CBool(row.Value(Fields.SalesOrderLineGrid_Columns.HasGiftVoucher)) Then
          Dim spawnOutput = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrderLine_GiftVoucher.Editor.Configuration),
              New QUAVIRA.Main.Screens.SalesOrderLine_GiftVoucher.Editor.SpawnParameters With {
                .SalesOrderLineID = row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID)}
            )
          ' The screen reloads when the dialog returned anything other than Cancel, or when it
          ' reported a row-version validation, even if that dialog was cancelled.
          If Not spawnOutput.Result = DialogResult.Cancel OrElse spawnOutput.HasRowVersionValidation Then
            ' force refresh
            _cfg.Refresh()
          End If
        End If
        If CBool(row.Value(Fields.SalesOrderLineGrid_Columns.IsDutyPaidAndHasNoGiftVoucher)) Then
          Dim spawnOutput = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrderLine_DutyPaid.Editor.Configuration),
              New QUAVIRA.Main.Screens.SalesOrderLine_DutyPaid.Editor.SpawnParameters With {
                .SalesOrderLineID = row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID)}
            )
          If Not spawnOutput.Result = DialogResult.Cancel OrElse spawnOutput.HasRowVersionValidation Then
            ' force refresh
            _cfg.Refresh()
          End If
        End If
        If CBool(row.Value(Fields.SalesOrderLineGrid_Columns.IsBroking)) Then
          Dim spawnOutput = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrderLine_Broking.Editor.Configuration),
              New QUAVIRA.Main.Screens.SalesOrderLine_Broking.Editor.SpawnParameters With {
                .SalesOrderLineID = row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID)}
            )
          If Not spawnOutput.Result = DialogResult.Cancel OrElse spawnOutput.HasRowVersionValidation Then
            ' force refresh
            _cfg.Refresh()
          End If
        End If
        If CBool(row.Value(Fields.SalesOrderLineGrid_Columns.IsBonded)) Then
          Dim spawnOutput = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrderLine_Bonded.Editor.Configuration),
              New QUAVIRA.Main.Screens.SalesOrderLine_Bonded.Editor.SpawnParameters With {
                .SalesOrderLineID = row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID)}
            )
          If Not spawnOutput.Result = DialogResult.Cancel OrElse spawnOutput.HasRowVersionValidation Then
            ' force refresh
            _cfg.Refresh()
          End If
        End If
      Case "SALESORDERLINEGRID_DELETEBUTTON"
        ' Delete has three outcomes. A row not marked as added but lacking an ID shows a message.
        ' A row whose ID is Nothing or DBNull is removed from the grid outright. A saved row has
        ' its deleted flag toggled, so a second click restores it.
        If Not screenFields.SalesOrderLineGrid.CurrentRow(False).IsAdded AndAlso screenFields.SalesOrderLineGrid.CurrentRow(False).Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
          Return
        ElseIf screenFields.SalesOrderLineGrid.CurrentRow(False).Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing OrElse screenFields.SalesOrderLineGrid.CurrentRow(False).Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) Is DBNull.Value Then
          screenFields.SalesOrderLineGrid.DeleteCurrentRow()
        Else
          screenFields.SalesOrderLineGrid.CurrentRow(False).Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED) = Not screenFields.SalesOrderLineGrid.CurrentRow(False).Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED)
        End If

        ' Whatever the outcome, the row is repainted to show its new deleted state and the grid is
        ' marked dirty. GridChanged then recomputes the row's validity and the section
        ' permissions.
        screenFields.SalesOrderLineGrid.RepaintCurrentRow()
        screenFields.SalesOrderLineGrid.IsDirty = True
        SalesOrderLineGrid_GridChanged(screenFields.SalesOrderLineGrid, screenFields.SalesOrderLineGrid.CurrentRow(False))
    End Select

  End Sub

#End Region

#Region " ButtonClick - Grid - SalesOrderCreditLine "

  ''' <summary>
  ''' Opens the credit line editor for a saved credit line and reloads the screen afterwards, using
  ''' the same rules as the order line edit button. Rows without a SalesOrderCreditLineID are
  ''' ignored.
  ''' </summary>
  Public Sub SalesOrderCreditLineGrid_ButtonClick(ByVal sender As Object,
                                            ByVal buttonName As String,
                                            ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    Dim screenFields As Fields = _cfg.Fields

    Select Case buttonName
      Case "SALESORDERCREDITLINEGRID_EDITSALESORDERCREDITLINEBUTTON"
        If row.Value(Fields.SalesOrderCreditLineGrid_Columns.SalesOrderCreditLineID) Is Nothing Then Return

        Dim spawnOutput = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrderCreditLine.Editor.Configuration),
            New QUAVIRA.Main.Screens.SalesOrderCreditLine.Editor.SpawnParameters With {
              .SalesOrderCreditLineID = row.Value(Fields.SalesOrderCreditLineGrid_Columns.SalesOrderCreditLineID)}
          )
        ' Reloads the screen unless the dialog was cancelled, or even after a cancel when it
        ' reports a row-version validation.
        If Not spawnOutput.Result = DialogResult.Cancel OrElse spawnOutput.HasRowVersionValidation Then
          ' force refresh
          _cfg.Refresh()
        End If
    End Select

  End Sub

#End Region

End Class
End Namespace
