Imports QUAVIRA.Common
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports QUAVIRA.Main.Screens.BondedPickList.Details.Fields

Namespace BondedPickList.Details
 ''' <summary>
 ''' Screen logic for one bonded pick list. It derives a State from the list type and confirmation,
 ''' then sets column and button permissions in reset, set, apply order. It also locks the rest of
 ''' the application while there are unsaved changes.
 ''' </summary>
 Public Class BusinessLogic

#Region "Member variables"

  ''' <summary>
  ''' The screen configuration that all logic here works through. Fields, the data binder, custom
  ''' methods, abort flags and the screen itself are all reached via _cfg. It is set once in the
  ''' constructor and never replaced, so every handler in this class acts on the same screen
  ''' instance.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Written only inside RefreshState. GetState builds a new State object on every call, so this
  ''' field keeps the snapshot that the header buttons and tabs were last set from.
  ''' </summary>
  Private _currentState As State

  ''' <summary>
  ''' Holds the state from the last RefreshState. It is Nothing until RefreshState has run.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      ' Returns the stored snapshot without calling GetState. Field changes made after the last
      ' RefreshState, such as a newly set ConfirmedByUID, show up here only once RefreshState runs
      ' again.
      Return _currentState
    End Get
  End Property

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Only stores the configuration. No state or permission is computed here, so RefreshState and
  ''' RefreshState_Grid have to run before button and column levels reflect the loaded list.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Public methods"

  ''' <summary>
  ''' The sender and event arguments are not read, so this can be wired to any tab change event. A
  ''' full Refresh runs on every switch, including a switch back to a tab already shown.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As System.EventArgs)
    ' Switching tabs reloads the screen, so each tab shows current data and state.
    _cfg.Refresh()
  End Sub

  ''' <summary>
  ''' Every value comes from the header fields, not from a grid row, so the movement list is scoped
  ''' to the whole pick list's client, location, movement type and product. IsCurrent and IsOurStock
  ''' are both passed as False. This handler makes no permission check of its own; whether it can be
  ''' reached depends on the ViewStock_MovementButton level set in RefreshState.
  ''' </summary>
  Public Sub VIEWSTOCK_MOVEMENTBUTTON_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      ' DateFrom and DateTo are both ConfirmedDateTime, so the movement list is limited to that
      ' single confirmation moment.
      App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Stock_Movement.List.Configuration), New QUAVIRA.Main.Screens.Stock_Movement.List.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .LocationID = _cfg.Fields.LocationID, .MovementTypeID = _cfg.Fields.MovementTypeID, .ProductID = _cfg.Fields.ProductID, .DateFrom = _cfg.Fields.ConfirmedDateTime, .DateTo = _cfg.Fields.ConfirmedDateTime, .IsCurrent = False, .IsOurStock = False}, False)
    End With
  End Sub

  ''' <summary>
  ''' Passes RelatedPurchaseOrderID as it stands, with no null check here, so an empty related ID
  ''' reaches the purchase order screen as Nothing. No result is read back, so this screen is not
  ''' refreshed after the order is edited there.
  ''' </summary>
  Public Sub EDITPURCHASEORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.PurchaseOrder.Details.Configuration), New QUAVIRA.Main.Screens.PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = _cfg.Fields.RelatedPurchaseOrderID}, False)
    End With
  End Sub

  ''' <summary>
  ''' Same shape as the purchase order handler, using RelatedSalesOrderID. RefreshState leaves this
  ''' button at its reset level only for CompleteCBSDutyPayment; every other named state sets it to
  ''' View.
  ''' </summary>
  Public Sub EDITSALESORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrder.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = _cfg.Fields.RelatedSalesOrderID}, False)
    End With
  End Sub

  ''' <summary>
  ''' Worked example of the spawn values: with ClientID 12 the editor gets type 8, ClientID 12 and
  ''' ToLocationID 0; with ClientID empty it gets type 4, ClientID Nothing and ToLocationID 3.
  ''' FromLocationID is always copied from this list. This handler does not recheck the conditions
  ''' RefreshState uses to set the Add button's level.
  ''' </summary>
  Public Sub ADDBONDEDPICKLISTBUTTON_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      ' BondedPickListTypeID is 8 when the list has a client, otherwise 4. ToLocationID is 3
      ' without a client, otherwise 0. The new list links back through RelatedBondedPickListID.
      Dim editorSpawnParameters As New QUAVIRA.Main.Screens.BondedPickList.Editor.SpawnParameters With
{.BondedPickListTypeID = If(_cfg.Fields.ClientID.HasValue, 8, 4), .RelatedBondedPickListID = _cfg.Fields.BondedPickListID, .ClientID = _cfg.Fields.ClientID, .FromLocationID = _cfg.Fields.FromLocationID, .ToLocationID = (If(Not _cfg.Fields.ClientID.HasValue, 3, 0))}


      ' The returned object is cast with DirectCast, so a result of any other type throws
      ' InvalidCastException. There is no Try in this handler, so such an exception goes to
      ' whoever raised the click.
      Dim result = DirectCast(App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.BondedPickList.Editor.Configuration), editorSpawnParameters), ScreenResult)
      ' The cast to the editor's Fields runs before the cancel check, so it also happens for a
      ' cancelled dialog. Only the If below decides whether the ID read from it is used.
      Dim editorFields As QUAVIRA.Main.Screens.BondedPickList.Editor.Fields = DirectCast(result.Fields, QUAVIRA.Main.Screens.BondedPickList.Editor.Fields)
      ' Integer? ID. When it has no value, the If below opens no new screen, even if the dialog
      ' was not cancelled.
      Dim newBondedPickListID = editorFields.BondedPickListID

      ' VB compares left to right, so this reads as (result.Result = DialogResult.Cancel) = False,
      ' meaning "not cancelled". The new list opens in a fresh details screen only when the editor
      ' was not cancelled and also returned an ID.
      If result.Result = DialogResult.Cancel = False AndAlso newBondedPickListID.HasValue Then
        ' Configuration and SpawnParameters resolve to this BondedPickList.Details namespace, so
        ' the new list opens in another instance of this same details screen. The current screen
        ' is not refreshed here, so its HasRelatedBondedPickList value and the Add button's level
        ' stay as they were until its next Refresh.
        MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.BondedPickListID = newBondedPickListID}, False)
      End If
    End With
  End Sub

  ''' <summary>
  ''' All confirmation work is delegated to CustomMethods; this class only shows the returned
  ''' message and handles failure. Neither the success path nor the failure path calls _cfg.Refresh
  ''' here.
  ''' </summary>
  Public Sub ConfirmBondedStockPickListButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      Try
        ' If the custom method returns Nothing, reading HasMessage throws NullReferenceException.
        ' The Catch below treats that like any other custom method failure: it logs the exception
        ' and shows no popup.
        _cfg.CustomMethodResult = _cfg.CustomMethods.ConfirmBondedStockPickListButton_Click(sender, e)
        ' The custom method's result is kept on _cfg. Only a result carrying a message shows a
        ' popup.
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      Catch ex As Exception
        ' A failing custom method is logged and the screen stays open without a refresh.
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try
    End With
  End Sub

  ''' <summary>
  ''' The Boolean returned by DiscardBondedStockPickList is not used here. On success that method
  ''' has already closed the screen.
  ''' </summary>
  Public Sub DiscardBondedStockPickListButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      ' The confirmation prompt, delete and close all happen in DiscardBondedStockPickList.
      _cfg.BusinessLogic.DiscardBondedStockPickList()
    End With
  End Sub

  ''' <summary>
  ''' Each recognised key ends with Exit Sub, so one key press triggers at most one shortcut, and
  ''' any other key falls through with no effect. e.Handled is never set here. Shortcuts that click
  ''' buttons pass Nothing for sender and e, and those handlers do not read either argument.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        'Movement between controls
        If e.KeyCode = Keys.F7 Then
          ' F7 and F8 pass opposite directions to move focus between controls.
          .SelectNextControl(.Screen.ActiveControl, False)
          Exit Sub
        End If

        If e.KeyCode = Keys.F8 Then
          .SelectNextControl(.Screen.ActiveControl, True)
          Exit Sub
        End If

        'Main save button
        If e.KeyCode = Keys.F12 Then
          ' F12 and F11 only focus the save or cancel button of the selected tab. The Alt
          ' shortcuts below also click it.
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainSaveButton.Select()
          End If

          If .Fields.Tabs.SelectedTab = "Notes" Then
            _cfg.Fields.NotesSaveButton.Select()
          End If

          ' On any tab other than Main or Notes, such as the report tab, F12 reaches this exit
          ' having moved no focus.
          Exit Sub
        End If
        ' And is VB's non-short-circuit operator. With two Boolean operands it gives the same
        ' result as AndAlso; both sides are simply always evaluated.
        If e.Alt And (e.KeyCode = Keys.S) Then
          ' Alt+S saves only through a button that currently has Edit permission, and only for the
          ' tab that is showing.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Main" Then
            .Fields.MainSaveButton.Select()
            ' MainSaveButton_Click checks the Edit level again itself, so the save runs only if
            ' the level is still Edit when that handler starts.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If

          If .Fields.NotesSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Notes" Then
            .Fields.NotesSaveButton.Select()
            ' NotesSaveButton_Click also runs Notes_PreSave, so a failing pre-save stops an Alt+S
            ' save just as it stops a mouse click.
            .BusinessLogic.NotesSaveButton_Click(Nothing, Nothing)
          End If

          Exit Sub
        End If

        'Main cancel button
        If e.KeyCode = Keys.F11 Then
          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainCancelButton.Select()
          End If

          If .Fields.Tabs.SelectedTab = "Notes" Then
            _cfg.Fields.NotesCancelButton.Select()
          End If

          ' On the report tab F11 changes nothing and only exits.
          Exit Sub
        End If
        If e.Alt And (e.KeyCode = Keys.C) Then
          ' Alt+C runs the same cancel handler for both tabs. The permission and selected-tab
          ' checks decide which button gets focus.
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Main" Then
            .Fields.MainCancelButton.Select()
            ' CancelButton_Click does not look at the tab. With no BondedPickListID it clears
            ' dirty and closes the screen; with an ID it reloads everything. Alt+C therefore has
            ' the same effect from either tab once the button check passes.
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

          If .Fields.NotesCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Notes" Then
            .Fields.NotesCancelButton.Select()
            ' The Notes cancel button is at Edit only when the data binder is dirty or the list
            ' has no ID, as set in Notes_RefreshControlPermissions. With a clean saved list this
            ' branch does nothing.
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

          Exit Sub
        End If

        'Filter panel
        If e.KeyCode = Keys.F4 Then 'Grid filters SHOW
          ' A zero-width expanded panel means the filters are collapsed, so F4 points at the
          ' expand button. Otherwise it points at the collapse button. It only highlights and does
          ' not toggle.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0F Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        End If
        ' FilterPanelFilterButton reaches Edit only when Filters_IsValid was True in a filter
        ' change handler and no dirty transition has since set its modal level to View. Alt+F
        ' therefore does nothing while the filters are invalid or changes are unsaved.
        If e.Alt And (e.KeyCode = Keys.F) Then 'Filter button
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
            .Fields.FilterPanelFilterButton.Select()
            ' FilterButton_Click clears the grid cache and refreshes with IsFilterButtonClicked
            ' set to True.
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
        ' The clear button's modal level is lowered together with the filter button in both
        ' permission refresh methods, so Alt+L is ignored while there are unsaved changes.
        If e.Alt And (e.KeyCode = Keys.L) Then 'Clear button
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

      End With
    Catch ex As Common.Structures.ScreenDataException
      ' Screen data errors carry their own type and user message. Any other exception closes the
      ' screen with the generic error type.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      ' The catch-all passes error type 19 and the exception object with no message text. The
      ' ScreenDataException branch above forwards that exception's own type, message, parameter
      ' text and user message instead.
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      ' The Finally check also fires when an earlier step had already set the abort flag.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Runs the Main tab's grid refresh in a fixed order: one-time initialise, column permissions,
  ''' then a data load only when needed. For example, a second call with a clean grid and a valid
  ''' cache only re-runs RefreshState_Grid and leaves the rows alone.
  ''' </summary>
  Public Sub RefreshGrids_MainTab(sender As System.Object, e As System.EventArgs)

    ' The grid is initialised once, on first show of the Main tab. Column state is applied before
    ' any data reload.
    If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
    ' Column permissions depend only on header fields through GetState. They are recomputed on
    ' every call, even when the cached rows are reused.
    _cfg.BusinessLogic.RefreshState_Grid()
    ' Reload only on first load, after grid edits, or when the cached grid data is no longer
    ' valid. Otherwise the cached rows are reused.
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
      ' While _cfg.IsInitialised is False, the OrElse chain stops at its first test and the reload
      ' always happens, whatever the grid or the cache report.
      _cfg.DataBinder.Refresh_Grid()

      ' The dependency level is raised to Edit only on the reload path. When cached rows are
      ' reused, it keeps the value it already had.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit

    End If


  End Sub

  ''' <summary>
  ''' Reset, set and apply are separate phases. ResetState clears each column's state level, the If
  ''' lines assign StatePermissionType, and nothing changes on screen until ApplyPermissionType. The
  ''' grid control itself is reset at the top but is not applied in this method; its permissions are
  ''' applied by .Grid.ApplyPermissionType in Main_RefreshControlPermissions.
  ''' </summary>
  Public Sub RefreshState_Grid()
    Try
      With _cfg.Fields
        ' A fresh State is built here rather than reading CurrentState, so this method does not
        ' depend on RefreshState having run first.
        Dim screenState As State = GetState()
        .Grid.ControlPermissions.ResetState()
        Grid_Columns.ViewStockTargetButton.ControlPermissions.ResetState()
        Grid_Columns.EditBondedPickListItemButton.ControlPermissions.ResetState()
        Grid_Columns.SalesOrderLineNoText.ControlPermissions.ResetState()
        Grid_Columns.AvailablePickQty.ControlPermissions.ResetState()
        Grid_Columns.DutyUnpaidItemQty.ControlPermissions.ResetState()
        Grid_Columns.DutyPaidItemQty.ControlPermissions.ResetState()
        Grid_Columns.ActualItemQty.ControlPermissions.ResetState()
        Grid_Columns.BatchSize.ControlPermissions.ResetState()
        Grid_Columns.ProductVolume.ControlPermissions.ResetState()
        Grid_Columns.BatchQty.ControlPermissions.ResetState()
        Grid_Columns.ItemPrice.ControlPermissions.ResetState()
        Grid_Columns.BatchPrice.ControlPermissions.ResetState()
        Grid_Columns.TotalStockPrice.ControlPermissions.ResetState()
        Grid_Columns.ToStockLocationName.ControlPermissions.ResetState()
        Grid_Columns.ToProductFullName.ControlPermissions.ResetState()
        Grid_Columns.ToItemQty.ControlPermissions.ResetState()
        Grid_Columns.ToRotationNo.ControlPermissions.ResetState()
        Grid_Columns.BottlingCostExcVAT.ControlPermissions.ResetState()
        Grid_Columns.MiscCostExcVAT.ControlPermissions.ResetState()
        Grid_Columns.Notes.ControlPermissions.ResetState()
        ' Every column is reset first, then set from state, then applied. A new column must join
        ' all three lists, or it keeps the permission from the previously shown list type.
        If screenState.BondedPickListTypeID_NotCBSBondedRedemption Then
          ' BatchPrice and TotalStockPrice are set only by this flag; no per-state line below
          ' names them. When BondedPickListTypeID_NotCBSBondedRedemption is False, both keep their
          ' reset level whatever the confirmation state.
          Grid_Columns.BatchPrice.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If screenState.BondedPickListTypeID_NotCBSBondedRedemption Then
          Grid_Columns.TotalStockPrice.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If

        ' Columns that a state does not name keep their reset level. For example, the
        ' CompleteBSBottling lines never touch ToProductFullName, ToItemQty, BottlingCostExcVAT or
        ' MiscCostExcVAT. They also set ToRotationNo and Notes to Enabled rather than View.
        If screenState.CompleteBSBottling Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.AvailablePickQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.DutyUnpaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.DutyPaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.ItemPrice.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSBottling Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.CompleteBSBottling Then Grid_Columns.Notes.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        ' This state names seven columns: six go to View and ActualItemQty goes to Enabled.
        ' Columns such as BatchSize, DutyUnpaidItemQty and ToStockLocationName are left at their
        ' reset level.
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        ' DutyPayment differs from DutyPaidRedemption above only by also setting BatchSize,
        ' ProductVolume, BatchQty and ToStockLocationName to View; ActualItemQty again goes to
        ' Enabled.
        If screenState.CompleteBSDutyPayment Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        ' The two Complete transfer states are the only ones that set both ActualItemQty and
        ' ToRotationNo to Enabled. ToRotationNo is therefore absent from their View lines.
        If screenState.CompleteBSTransfer Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.DutyUnpaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.DutyPaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.CompleteBSTransfer Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        ' Of the four CBS state groups, only CBSDutyPayment sets SalesOrderLineNoText. In the
        ' other three that column keeps its reset level.
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.CompleteCBSTransfer Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.CompleteCBSTransfer Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        ' The two bottling lists, Complete and InProgress, are identical. Every other InProgress
        ' list repeats the View lines of its Complete counterpart but drops the Enabled lines. So
        ' while unconfirmed, ActualItemQty, and ToRotationNo for the transfer states, stay at
        ' their reset level instead of being raised to Enabled.
        If screenState.InProgressBSBottling Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.AvailablePickQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.DutyUnpaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.DutyPaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.ItemPrice.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.InProgressBSBottling Then Grid_Columns.Notes.ControlPermissions.StatePermissionType = Security.PermissionType.Enabled
        If screenState.InProgressBSDutyPaidRedemption Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPaidRedemption Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPaidRedemption Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPaidRedemption Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPaidRedemption Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPaidRedemption Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.DutyUnpaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.DutyPaidItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.SalesOrderLineNoText.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.ToRotationNo.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.BatchSize.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.ProductVolume.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.BatchQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.ToProductFullName.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.ToItemQty.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.BottlingCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.MiscCostExcVAT.ControlPermissions.StatePermissionType = Security.PermissionType.View
        ' Runs after the per-state lines, so IsNotToUnit forces ToStockLocationName to View
        ' whatever the list type and confirmation state.
        If screenState.IsNotToUnit Then Grid_Columns.ToStockLocationName.ControlPermissions.StatePermissionType = Security.PermissionType.View

        'Horizontal button columns
        If screenState.CompleteBSBottling Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        ' Together with the CompleteBSBottling line just above, this run names every Complete and
        ' InProgress state except the two BSDutyPaidRedemption ones. Only for those two does
        ' ViewStockTargetButton keep its reset level.
        If screenState.CompleteBSDutyPayment Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSBottling Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.ViewStockTargetButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        ' Each list below covers every Complete and InProgress state except the two BSBottling
        ' ones. Only bottling lists keep EditBondedPickListItemButton at its reset level.
        If screenState.CompleteBSDutyPaidRedemption Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSDutyPayment Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteBSTransfer Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSBondedRedemption Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPaidRedemption Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSDutyPayment Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.CompleteCBSTransfer Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPaidRedemption Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSDutyPayment Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressBSTransfer Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSBondedRedemption Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPaidRedemption Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSDutyPayment Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        If screenState.InProgressCBSTransfer Then Grid_Columns.EditBondedPickListItemButton.ControlPermissions.StatePermissionType = Security.PermissionType.View

        Grid_Columns.ViewStockTargetButton.ControlPermissions.ApplyPermissionType()
        Grid_Columns.EditBondedPickListItemButton.ControlPermissions.ApplyPermissionType()
        Grid_Columns.SalesOrderLineNoText.ControlPermissions.ApplyPermissionType()
        Grid_Columns.AvailablePickQty.ControlPermissions.ApplyPermissionType()
        Grid_Columns.DutyUnpaidItemQty.ControlPermissions.ApplyPermissionType()
        Grid_Columns.DutyPaidItemQty.ControlPermissions.ApplyPermissionType()
        Grid_Columns.ActualItemQty.ControlPermissions.ApplyPermissionType()
        Grid_Columns.BatchSize.ControlPermissions.ApplyPermissionType()
        Grid_Columns.ProductVolume.ControlPermissions.ApplyPermissionType()
        Grid_Columns.BatchQty.ControlPermissions.ApplyPermissionType()
        Grid_Columns.ItemPrice.ControlPermissions.ApplyPermissionType()
        Grid_Columns.BatchPrice.ControlPermissions.ApplyPermissionType()
        Grid_Columns.TotalStockPrice.ControlPermissions.ApplyPermissionType()
        Grid_Columns.ToStockLocationName.ControlPermissions.ApplyPermissionType()
        Grid_Columns.ToProductFullName.ControlPermissions.ApplyPermissionType()
        Grid_Columns.ToItemQty.ControlPermissions.ApplyPermissionType()
        Grid_Columns.ToRotationNo.ControlPermissions.ApplyPermissionType()
        Grid_Columns.BottlingCostExcVAT.ControlPermissions.ApplyPermissionType()
        Grid_Columns.MiscCostExcVAT.ControlPermissions.ApplyPermissionType()
        Grid_Columns.Notes.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub Grid_GridChanged(ByVal sender As System.Object, ByVal row As Controls.Grids.GridRow)
    ' Stamp the row's validity into the hidden column that Grid_IsValid scans, then recompute save
    ' and cancel permissions.
    If row IsNot Nothing Then row(Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    ' Passing Grid as the interaction type means the grid's own modal level is left alone on a
    ' dirty transition, so the grid being edited is not downgraded with the rest of the screen.
    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.Grid.Name)
  End Sub

  ''' <summary>
  ''' Buttons are identified by fixed upper-case name strings. A name that matches neither Case does
  ''' nothing.
  ''' </summary>
  Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "GRID_VIEWSTOCKTARGETBUTTON"
          ' Rows without a BondedPickListItemID, such as a new unsaved row, ignore the row
          ' buttons.
          If row(Grid_Columns.BondedPickListItemID) Is Nothing Then Return
          ' LocationID comes from the header's ToLocationID, while ProductID comes from the
          ' clicked row. The stock target list is therefore for that row's product at the list's
          ' ToLocationID. DirectCast to Integer? accepts either a boxed Integer or Nothing from
          ' the cell.
          App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.StockTarget.List.Configuration), New QUAVIRA.Main.Screens.StockTarget.List.SpawnParameters With {.LocationID = _cfg.Fields.ToLocationID, .ProductID = DirectCast(row(Grid_Columns.ProductID), Integer?)}, False)
        Case "GRID_EDITBONDEDPICKLISTITEMBUTTON"
          If row(Grid_Columns.BondedPickListItemID) Is Nothing Then Return
          ' The item editor opens as a dialog with the row's BondedPickListItemID, and its result
          ' is cast to ScreenResult as in the add handler.
          Dim result = DirectCast(App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.BondedPickListItem.Editor.Configuration), New QUAVIRA.Main.Screens.BondedPickListItem.Editor.SpawnParameters With {.BondedPickListItemID = DirectCast(row(Grid_Columns.BondedPickListItemID), Integer?)}), ScreenResult)
          ' Same left-to-right comparison as in the add handler: refresh when the item editor was
          ' not cancelled. Also refresh after a cancel if the editor reported a row-version
          ' validation, so the grid does not keep showing a stale row.
          If result.Result = DialogResult.Cancel = False OrElse result.HasRowVersionValidation Then
            _cfg.Refresh()
          End If

      End Select
    End With
  End Sub

  ''' <summary>
  ''' AndAlso means the error flag is read only for the error-button column. CBool(Nothing) gives
  ''' False, so a row whose flag holds no value never opens the popup.
  ''' </summary>
  Friend Sub Grid_RowClick(sender As System.Object, column As Controls.Grids.GridColumn, row As Controls.Grids.GridRow)
    With _cfg.Fields
      ' The error popup only opens from the error icon column on a row whose error flag is set.
      ' Empty error text shows the fallback message.
      If column.Equals(Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row(Grid_Columns.COLUMN_ERRORFLAG)) Then
        ' In a VB string comparison Nothing counts as equal to "", so a row with no error text
        ' also takes the fallback branch.
        If row(Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(CStr(row(Grid_Columns.COLUMN_ERRORTEXT)))
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved")
        End If
      End If
    End With
  End Sub

  Friend Sub Grid_RowDoubleClick(sender As System.Object, row As Controls.Grids.GridRow)
    With _cfg.Fields
      ' Double-click acts as the edit button when that button has Edit permission. With View
      ' permission, it does so only if the button is neither a data action nor modal.
      If Grid_Columns.EditBondedPickListItemButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit OrElse
      (Grid_Columns.EditBondedPickListItemButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.View AndAlso
      Not Grid_Columns.EditBondedPickListItemButton.IsDataAction AndAlso
      Not Grid_Columns.EditBondedPickListItemButton.ControlPermissions.IsModal) Then
        ' This goes through Grid_ButtonClick, so the BondedPickListItemID guard there also stops a
        ' double-click on a new, unsaved row from opening the editor.
        Grid_ButtonClick(sender, "GRID_EDITBONDEDPICKLISTITEMBUTTON", row)
      End If

    End With
  End Sub

  ''' <summary>
  ''' This handler does not check the Filter button's level itself. Only the Alt+F path in KeyDown
  ''' checks it before calling here.
  ''' </summary>
  Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields

      'Initialise the current grid cache record
      Grid_DATA.CacheItem = Nothing

      ' This is the only place in this class that sets IsFilterButtonClicked to True. Every
      ' filter-change handler and ClearFilterButton_Click set it back to False.
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Order matters: the cache and spawn parameters are cleared before the controls, and Refresh
  ''' runs last so that it reads the cleared values.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      'Initialise the current grid cache record
      Grid_DATA.CacheItem = Nothing
      ' The spawn parameters are replaced too, so the refresh does not re-apply filters the screen
      ' was opened with.
      _cfg.SpawnParameters = New SpawnParameters
      .DBSearchTextFilterTextBox.Value = Nothing
      ' ProductID and the selector's text are cleared together, as in the producer change handler,
      ' so a product ID is not left behind without its display name.
      .ProductID = Nothing
      .ProductIDFilterSelector.Value = Nothing
      .ProducerIDFilterComboBox.SelectedValue = Nothing
      .PurchaseOrderNoFilterTextBox.Value = Nothing
      .SupplierIDFilterComboBox.SelectedValue = Nothing
      ' IsChecked is set to Nothing rather than False, which leaves the not-zero filter unset
      ' instead of explicitly unchecked.
      .IsNotZeroFilterCheckBox.IsChecked = Nothing
      ' Clearing returns HasStock to checked, not empty, so the cleared state still filters to
      ' items with stock.
      .HasStockFilterCheckBox.IsChecked = True

      ' Refresh without a filter request after clearing.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' IsContentShowing is passed through to the main form unchanged. Focus then moves on from the
  ''' content panel's first child. For this to work, FindPanelById must return a TableLayoutPanel
  ''' for the DirectCast, and that panel must hold at least one control for Controls(0).
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
    'Collapse the filter panel
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

    'Select the previous control from the top content panel
    _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' After expanding, focus goes to the first filter. The collapse handler above does the reverse
  ''' and moves focus back into the content panel.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
    'Expand the filter panel
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

    'Select the first filter control
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' ProductID is passed as Nothing, so the selector opens without a preselected product even when
  ''' a product filter is already set.
  ''' </summary>
  Public Sub ProductIDFilterSelector_Button_Click(sender As System.Object, e As System.EventArgs)
    Dim result As ScreenResult
    With _cfg.Fields
      ' The product selector is scoped to the producer currently chosen in the filter.
      result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration), New QUAVIRA.Main.Screens.Product.Selector.SpawnParameters With {.ProductID = Nothing, .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue})
      ' A cancelled selector leaves the existing product filter as it was.
      If result.Result <> DialogResult.Cancel Then
        ' The ID and the display name come from the same selector result, which keeps ProductID
        ' and the selector text in step.
        .ProductID = DirectCast(result.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
        .ProductIDFilterSelector.Value = DirectCast(result.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName
      End If
    End With
  End Sub

  ''' <summary>
  ''' This handler and the six filter-change handlers after it share one pattern. Each recomputes
  ''' the Filter button's modal level from Filters_IsValid, drops the cached grid record and, once
  ''' the screen has initialised, hides the content and clears IsFilterButtonClicked. Because of
  ''' that guard, values written while the screen is still loading do not hide the content panel.
  ''' </summary>
  Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        ' The Filter button is enabled only while the whole filter set is valid.
        If _cfg.DataBinder.Filters_IsValid Then
          ' This modal level is also written by Main_ and Notes_RefreshControlPermissions on a
          ' dirty transition, so whichever runs last decides the Filter button's modal level.
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If

        'Initialise the current grid cache record
        Grid_DATA.CacheItem = Nothing

        'Hide the content panel (if shown and the screen is already initialised)
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          ' After any filter edit, the grid stays hidden until the Filter button is pressed again,
          ' rather than showing rows fetched under the old filter values.
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the search text handler. ProductID itself is not written here; only the
  ''' selector button click, the producer change and the clear handler set it.
  ''' </summary>
  Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If

        'Initialise the current grid cache record
        Grid_DATA.CacheItem = Nothing

        'Hide the content panel (if shown and the screen is already initialised)
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Filters_IsValid is evaluated before ProductID is cleared below, so the Filter button level
  ''' reflects the values as they stood just before the clear.
  ''' </summary>
  Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If

        'Clear ProductID
        .ProductID = Nothing
        ' The product filter is cleared because the product selector is opened scoped to
        ' ProducerIDFilterComboBox.SelectedValue. Otherwise a product picked under the previous
        ' producer would remain in the filter.
        .ProductIDFilterSelector.Value = Nothing
        ' The selector button's dependency level is raised to Edit on every producer change,
        ' including a change to no producer at all.
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit


        'Initialise the current grid cache record
        Grid_DATA.CacheItem = Nothing

        'Hide the content panel (if shown and the screen is already initialised)
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the shared filter pattern. Range checks on this box happen separately in
  ''' PurchaseOrderNoFilterTextBox_Leave, not on each change.
  ''' </summary>
  Public Sub PurchaseOrderNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If

        'Initialise the current grid cache record
        Grid_DATA.CacheItem = Nothing

        'Hide the content panel (if shown and the screen is already initialised)
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the shared filter pattern. Unlike the producer handler, changing the supplier leaves
  ''' the product filter as it is.
  ''' </summary>
  Public Sub SupplierIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If

        'Initialise the current grid cache record
        Grid_DATA.CacheItem = Nothing

        'Hide the content panel (if shown and the screen is already initialised)
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub IsNotZeroFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If

        'Initialise the current grid cache record
        Grid_DATA.CacheItem = Nothing

        'Hide the content panel (if shown and the screen is already initialised)
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' HasStockFilterCheckBox is the one filter that ClearFilterButton_Click resets to True rather
  ''' than Nothing. Its change handler otherwise follows the shared pattern.
  ''' </summary>
  Public Sub HasStockFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
        End If

        'Initialise the current grid cache record
        Grid_DATA.CacheItem = Nothing

        'Hide the content panel (if shown and the screen is already initialised)
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The minimum is checked first. Once that check clears the value, the maximum check sees Nothing
  ''' and is skipped, so at most one message appears. For example, with a MinValue of 1, entering 0
  ''' shows "cannot be less than 1" and the box is emptied when focus leaves it.
  ''' </summary>
  Public Sub PurchaseOrderNoFilterTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      ' Out-of-range values are reported and then cleared, so the filter is never left holding
      ' them. The "#" format prints the bound as a whole number without group separators.
      If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
        MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be less than {0:#################}", .PurchaseOrderNoFilterTextBox.MinValue))
        .PurchaseOrderNoFilterTextBox.Value = Nothing
      End If

      If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be greater than {0:#################}", .PurchaseOrderNoFilterTextBox.MaxValue))
        .PurchaseOrderNoFilterTextBox.Value = Nothing
      End If
    End With
  End Sub

  Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try
      ' Notes changes share DataBinder.IsDirty with the Main tab. Typing here enables the notes
      ' save and locks the other tabs and windows.
      _cfg.DataBinder.IsDirty = True
      ' Notes_RefreshControlPermissions is used rather than Main_RefreshControlPermissions, so a
      ' notes edit moves only the Notes tracker and never touches grid permissions.
      Notes_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ControlChanged)
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' canSave is true when either the data binder or the grid is dirty. The lock block runs only
  ''' when canSave changes, while the Save and Cancel levels and the grid apply run on every call.
  ''' For example, on a clean saved list, the first grid edit with ActualItemQty 5 flips canSave to
  ''' True, locks the rest of the application, and sets Save and Cancel to Edit. Changing that value
  ''' to -1 stamps the row False, skips the lock block, and drops Save to View while Cancel stays at
  ''' Edit.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    Dim editPermission, viewPermission As Security.PermissionType
    ' Static locals in an instance method are kept per instance and start as False. The large
    ' block below runs only when canSave flips, so the first call on a clean screen skips it. Lock
    ' and unlock happen once per transition, not on every keystroke.
    Static lastCanSaveValue As Boolean

    With _cfg.Fields
      Dim canSave As Boolean = _cfg.DataBinder.IsDirty

      'Grid is dirty?
      If _cfg.Fields.Grid.IsDirty Then canSave = True

      'Check for grid changes (grid changes must be valid)
      Dim hasValidGrid As Boolean = True
      ' Grid validity is computed on every call, even when canSave is False, but it only ever
      ' affects the Save button.
      If Not Grid_IsValid() Then hasValidGrid = False

      If canSave <> lastCanSaveValue Then

        lastCanSaveValue = canSave

        ' Unsaved changes make the main form modal. Other windows, the menus, the other tabs, the
        ' filters and the action buttons are then downgraded until the change is saved or
        ' cancelled. When clean, editPermission and viewPermission are both Edit, which lifts
        ' every lock set here.
        App.MainForm.IsModal = canSave

        If canSave Then
          editPermission = Security.PermissionType.View
          viewPermission = Security.PermissionType.View
        Else
          editPermission = Security.PermissionType.Edit
          viewPermission = Security.PermissionType.Edit
        End If

        ' SetNonActiveWindows receives View while there are unsaved changes and Edit once clean.
        App.MainForm.SetNonActiveWindows(editPermission)

        'Menus
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = editPermission
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = editPermission

        SetScreenTabModalPermissionType("Main", editPermission)

        .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = editPermission
        .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = editPermission
        ' editPermission and viewPermission always hold the same value in this method, so which of
        ' the two a control receives makes no difference to its level here.
        .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = viewPermission
        .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = editPermission
        .PurchaseOrderNoFilterTextBox.ControlPermissions.ModalPermissionType = editPermission
        .SupplierIDFilterComboBox.ControlPermissions.ModalPermissionType = editPermission
        .IsNotZeroFilterCheckBox.ControlPermissions.ModalPermissionType = editPermission
        .HasStockFilterCheckBox.ControlPermissions.ModalPermissionType = editPermission
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = viewPermission
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = viewPermission
        .ConfirmBondedStockPickListButton.ControlPermissions.ModalPermissionType = viewPermission
        .DiscardBondedStockPickListButton.ControlPermissions.ModalPermissionType = viewPermission
        .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = viewPermission
        .EditPurchaseOrderButton.ControlPermissions.ModalPermissionType = viewPermission
        .EditSalesOrderButton.ControlPermissions.ModalPermissionType = viewPermission
        .AddBondedPickListButton.ControlPermissions.ModalPermissionType = viewPermission


        'Grid cells and non-data bound controls on the grid row (the row has changed)
        If userInteractionType = CloudStreet.WinForms.Constants.UserInteractionType.Grid Then
        ElseIf userInteractionType = CloudStreet.WinForms.Constants.UserInteractionType.ControlChanged Then
          ' The Grid case above has an empty branch. ControlChanged and PartialSave set the grid's
          ' modal level, and any other interaction type also leaves it unchanged.
          .Grid.ControlPermissions.ModalPermissionType = editPermission
        ElseIf userInteractionType = CloudStreet.WinForms.Constants.UserInteractionType.PartialSave Then
          .Grid.ControlPermissions.ModalPermissionType = editPermission
        End If

        'Grid buttons
        Grid_Columns.ViewStockTargetButton.ControlPermissions.ModalPermissionType = editPermission
        ' The row buttons are locked along with everything else, so the item editor and the stock
        ' target list cannot be opened while changes are unsaved.
        Grid_Columns.EditBondedPickListItemButton.ControlPermissions.ModalPermissionType = editPermission
      End If

      ' Example: a dirty grid with one row stamped False gives canSave True but hasValidGrid
      ' False. Save drops to View, while Cancel below stays at Edit.
      If canSave AndAlso hasValidGrid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
      End If

      'Cancel button
      If canSave OrElse Not .BondedPickListID.HasValue Then
        ' A list with no BondedPickListID always has Cancel at Edit, even when nothing is dirty.
        ' CancelButton_Click uses that path to close a new unsaved list.
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
      Else
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
      End If

      'Apply the grid column permissions
      .Grid.ApplyPermissionType()

    End With
  End Sub

  ''' <summary>
  ''' Mirrors Main_RefreshControlPermissions for the Notes tab, with three differences. canSave
  ''' reads only DataBinder.IsDirty, the Notes tab is the one excluded from the tab lock, and
  ''' neither grid permissions nor grid validity are touched.
  ''' </summary>
  Public Sub Notes_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    Dim editPermission, viewPermission As Security.PermissionType
    Static lastNotesCanSaveValue As Boolean

    With _cfg.Fields
      Dim canSave As Boolean = _cfg.DataBinder.IsDirty

      ' Notes have no grid, so grid validity never blocks a notes save. This method also never
      ' touches grid permissions.
      Dim hasValidGrid As Boolean = True

      ' This tracker is separate from the Main tab's, but both read the same DataBinder.IsDirty.
      ' Each tab's block runs only on its own transitions.
      If canSave <> lastNotesCanSaveValue Then

        lastNotesCanSaveValue = canSave

        ' Both refresh methods write App.MainForm.IsModal, and each does so only on its own
        ' tracker's transition.
        App.MainForm.IsModal = canSave

        If canSave Then
          editPermission = Security.PermissionType.View
          viewPermission = Security.PermissionType.View
        Else
          editPermission = Security.PermissionType.Edit
          viewPermission = Security.PermissionType.Edit
        End If

        App.MainForm.SetNonActiveWindows(editPermission)

        'Menus
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = editPermission
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = editPermission

        SetScreenTabModalPermissionType("Notes", editPermission)

        .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = editPermission
        .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = editPermission
        .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = viewPermission
        .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = editPermission
        .PurchaseOrderNoFilterTextBox.ControlPermissions.ModalPermissionType = editPermission
        .SupplierIDFilterComboBox.ControlPermissions.ModalPermissionType = editPermission
        .IsNotZeroFilterCheckBox.ControlPermissions.ModalPermissionType = editPermission
        .HasStockFilterCheckBox.ControlPermissions.ModalPermissionType = editPermission
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = viewPermission
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = viewPermission
        .ConfirmBondedStockPickListButton.ControlPermissions.ModalPermissionType = viewPermission
        .DiscardBondedStockPickListButton.ControlPermissions.ModalPermissionType = viewPermission
        .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = viewPermission
        .EditPurchaseOrderButton.ControlPermissions.ModalPermissionType = viewPermission
        .EditSalesOrderButton.ControlPermissions.ModalPermissionType = viewPermission
        .AddBondedPickListButton.ControlPermissions.ModalPermissionType = viewPermission
      End If

      ' With hasValidGrid fixed at True, the Notes save level follows canSave alone.
      If canSave AndAlso hasValidGrid Then
        .NotesSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
      Else
        .NotesSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
      End If

      'Cancel button
      If canSave OrElse Not .BondedPickListID.HasValue Then
        .NotesCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
      Else
        .NotesCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
      End If

    End With

  End Sub

  ''' <summary>
  ''' The tab being edited is skipped so it stays usable while the other tabs are locked. The names
  ''' are matched as literal strings.
  ''' </summary>
  Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As Security.PermissionType)
    With _cfg.Fields
      ' Every tab other than the excluded one receives the level. An excludeScreenTab that matches
      ' none of the three names sets all three tabs.
      If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
      If excludeScreenTab <> "Notes" Then .NotesTab.ControlPermissions.ModalPermissionType = permissionType
      If excludeScreenTab <> "BondedPickListReport" Then .BondedPickListReportTab.ControlPermissions.ModalPermissionType = permissionType
    End With
  End Sub

  ''' <summary>
  ''' Example: an editable grid whose stamped rows are all True, but which is dirty from an
  ''' unstamped current row with ActualItemQty -2, returns False through the current-row check
  ''' below.
  ''' </summary>
  Public Function Grid_IsValid() As Boolean
    With _cfg.Fields
      ' A read-only grid or a grid with no data is always treated as valid.
      If .Grid.ControlPermissions.CurrentPermissionType = Security.PermissionType.View Then Return True

      If .Grid.Data Is Nothing Then Return True

      ' Only rows explicitly stamped False count. In VB, a null ISVALID makes the comparison
      ' Nothing, which Where treats as not matching.
      Dim hasInvalidRows As Boolean = (From row As DataRow In .Grid.Data
                                      Where row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISVALID.ColumnName) = False).Any

      ' Edits on the current row may not be stamped yet, so a dirty grid with no flagged rows is
      ' decided by the current row alone.
      If Not hasInvalidRows AndAlso .Grid.IsDirty Then
        ' Grid_RowIsValid returns False for Nothing, so a dirty grid with no current row counts as
        ' invalid.
        Return Grid_RowIsValid(.Grid.CurrentRow(True))
      End If

      ' For a clean grid the stamped flags alone decide, and a single row stamped False is enough
      ' to return False.
      Return Not hasInvalidRows

    End With

  End Function

  ''' <summary>
  ''' Only ActualItemQty is checked. For example, -1 gives False, while 0 and 5 give True.
  ''' Grid_GridChanged stamps this result into COLUMN_ISVALID.
  ''' </summary>
  Public Function Grid_RowIsValid(ByVal row As Controls.Grids.GridRow) As Boolean
    With _cfg.Fields
      If row Is Nothing Then Return False
      ' A negative ActualItemQty makes the row invalid; zero is allowed. A missing row is never
      ' valid.
      If row.ValidationValue(Grid_Columns.ActualItemQty) < 0 Then Return False
      Return True
    End With
  End Function


  ''' <summary>
  ''' Example: BondedPickListTypeID 4 with ConfirmedByUID set makes the fourth argument the only
  ''' True one among the sixteen type flags; clearing ConfirmedByUID moves the True to the
  ''' fourteenth. A type outside 1, 2, 4, 5, 6, 7, 8 and 9 leaves all sixteen False. The first and
  ''' eleventh arguments are opposite tests of BondedPickListID.HasValue.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields


      ' The flags are positional and must stay in the order the State constructor expects. For
      ' each type ID, ConfirmedByUID splits the flag into a confirmed or an unconfirmed pair.
      ' BondedPickListTypeID holds one value, so at most one of the sixteen type/confirmation
      ' flags is true at a time.
      Return New State(Not .BondedPickListID.HasValue,
                                      Not ExactMatch(.BondedPickListTypeID, 7),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 9)),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 4)),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 2)),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 1)),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 7)),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 8)),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 6)),
                                      CBool(.ConfirmedByUID IsNot Nothing AndAlso (.BondedPickListTypeID = 5)),
                                      .BondedPickListID.HasValue,
                                      ExactMatch(.HasRelatedBondedPickList, True),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 9)),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 4)),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 2)),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 1)),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 7)),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 8)),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 6)),
                                      CBool(.ConfirmedByUID Is Nothing AndAlso (.BondedPickListTypeID = 5)),
                                      ExactMatch(.IsConfirmedDutyPayment, False),
                                      ExactMatch(.IsNotToUnit, True))

    End With

  End Function

  ''' <summary>
  ''' Sets the header buttons and tabs from the state; grid columns are handled separately by
  ''' RefreshState_Grid. Example for a list with no ID: Add is True, so the six buttons and the
  ''' Notes and Report tabs all get View, and if either tab was showing, the default tab is
  ''' selected.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        ' Only this method stores the state for CurrentState. RefreshState_Grid computes its own
        ' copy and does not update it.
        _currentState = GetState()

        ' The reset covers the three tabs and the six buttons. NotesSaveButton is reset and
        ' applied only while the Notes tab is selected, so on other tabs it keeps whatever level
        ' was last applied.
        .MainTab.ControlPermissions.ResetState()
        .NotesTab.ControlPermissions.ResetState()
        .BondedPickListReportTab.ControlPermissions.ResetState()
        If .Tabs.SelectedTab = .NotesTab.Name Then .NotesTab.ControlPermissions.ResetState()
        If .Tabs.SelectedTab = .NotesTab.Name Then .NotesSaveButton.ControlPermissions.ResetState()
        If .Tabs.SelectedTab = .BondedPickListReportTab.Name Then .BondedPickListReportTab.ControlPermissions.ResetState()
        .ConfirmBondedStockPickListButton.ControlPermissions.ResetState()
        .DiscardBondedStockPickListButton.ControlPermissions.ResetState()
        .ViewStock_MovementButton.ControlPermissions.ResetState()
        .EditPurchaseOrderButton.ControlPermissions.ResetState()
        .EditSalesOrderButton.ControlPermissions.ResetState()
        .AddBondedPickListButton.ControlPermissions.ResetState()

        If _currentState.Add Then
          .NotesTab.ControlPermissions.StatePermissionType = Security.PermissionType.View
          ' A list with no ID has no notes or report. If either tab is showing, fall back to the
          ' default tab.
          If .Tabs.SelectedTab = .NotesTab.Name Then .Tabs.SelectDefaultTab(False)
          ' SelectedTab is checked again after SelectDefaultTab, so this applies only if the Notes
          ' tab is still selected.
          If .Tabs.SelectedTab = .NotesTab.Name Then .NotesSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If

        If _currentState.Add Then
          .BondedPickListReportTab.ControlPermissions.StatePermissionType = Security.PermissionType.View
          ' Unlike the Notes block, there is no report-tab button to adjust after switching away
          ' from that tab.
          If .Tabs.SelectedTab = .BondedPickListReportTab.Name Then .Tabs.SelectDefaultTab(False)
        End If
        ' Confirm and Discard go to View for a list with no ID and for every Complete state. They
        ' stay at their reset level only for unconfirmed (InProgress) lists or a type matching
        ' none of the flags.
        If _currentState.Add Then
          ' Example: InProgressBSTransfer appears in neither the Confirm list nor the Discard
          ' list, so both buttons keep their reset level for it.
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSBottling Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPaidRedemption Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPayment Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSTransfer Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSBondedRedemption Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPaidRedemption Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPayment Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSTransfer Then
          .ConfirmBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.Add Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSBottling Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPaidRedemption Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPayment Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSTransfer Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSBondedRedemption Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPaidRedemption Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPayment Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSTransfer Then
          .DiscardBondedStockPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        ' View for a list with no ID, for both DutyPayment Complete states and for every
        ' InProgress state. Stock movements can be opened only for the other six confirmed list
        ' kinds.
        If _currentState.Add Then
          ' Example: CompleteBSTransfer is not named in this run, so for that state the movement
          ' button keeps its reset level.
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPayment Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPayment Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSBottling Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSDutyPaidRedemption Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSDutyPayment Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSTransfer Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSBondedRedemption Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSDutyPaidRedemption Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSDutyPayment Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSTransfer Then
          .ViewStock_MovementButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        ' The list below covers every Complete and InProgress state except CompleteBSDutyPayment.
        ' That state is the only one that leaves the purchase order button at its reset level.
        If _currentState.Add Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSBottling Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPaidRedemption Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSTransfer Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSBondedRedemption Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPaidRedemption Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPayment Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSTransfer Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSBottling Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSDutyPaidRedemption Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSDutyPayment Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSTransfer Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSBondedRedemption Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSDutyPaidRedemption Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSDutyPayment Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSTransfer Then
          .EditPurchaseOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        ' The list below covers every Complete and InProgress state except CompleteCBSDutyPayment.
        ' That state is the only one that leaves the sales order button at its reset level.
        If _currentState.Add Then
          ' The two DutyPayment Complete states are mirror images here. CompleteBSDutyPayment sets
          ' the sales order button to View and leaves the purchase order button at reset, and
          ' CompleteCBSDutyPayment does the reverse.
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSBottling Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPaidRedemption Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSDutyPayment Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteBSTransfer Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSBondedRedemption Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSDutyPaidRedemption Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.CompleteCBSTransfer Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSBottling Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSDutyPaidRedemption Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSDutyPayment Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressBSTransfer Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSBondedRedemption Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSDutyPaidRedemption Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSDutyPayment Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.InProgressCBSTransfer Then
          .EditSalesOrderButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        ' A follow-on list can be added only from a saved list with no related list yet.
        ' IsConfirmedDutyPayment must also not be exactly False; each blocking condition sets View
        ' on its own.
        If _currentState.Add Then
          .AddBondedPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.HasRelatedBondedPickList Then
          .AddBondedPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If
        If _currentState.IsNotConfirmedDutyPayment Then
          .AddBondedPickListButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
        End If

        ' Apply runs only after every StatePermissionType above has been set and any
        ' SelectDefaultTab switch has happened. The selected-tab checks below therefore read the
        ' tab that is actually showing.
        .ConfirmBondedStockPickListButton.ControlPermissions.ApplyPermissionType()
        .DiscardBondedStockPickListButton.ControlPermissions.ApplyPermissionType()
        .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
        .EditPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
        .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
        .AddBondedPickListButton.ControlPermissions.ApplyPermissionType()

        .MainTab.ControlPermissions.ApplyPermissionType()
        .NotesTab.ControlPermissions.ApplyPermissionType()
        .BondedPickListReportTab.ControlPermissions.ApplyPermissionType()
        If .Tabs.SelectedTab = .NotesTab.Name Then .NotesTab.ControlPermissions.ApplyPermissionType()
        If .Tabs.SelectedTab = .NotesTab.Name Then .NotesSaveButton.ControlPermissions.ApplyPermissionType()
        If .Tabs.SelectedTab = .BondedPickListReportTab.Name Then .BondedPickListReportTab.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' This handler saves only the grid, through DataBinder.Grid_Save. Example: if Grid_Save returns
  ''' False with ErrorCount 2, SaveErrorMessage becomes "2 record(s) could not be saved. ...",
  ''' Refresh_Grid reloads the grid, and the message is shown. Nothing on that failure path clears
  ''' the dirty flags or calls a permission refresh.
  ''' </summary>
  Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim saveOK As Boolean = True
    Dim gridSaveOK As Boolean = True
    Dim isPartialSuccess As Boolean = False

    With _cfg.Fields

      'Only allow when the save button is enabled
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Edit Then Exit Sub

      'Grid update
      If saveOK Then
        ' A successful grid save refreshes the whole screen. On failure only the grid is reloaded
        ' and the error message shown, leaving other state untouched.
        If gridSaveOK Then gridSaveOK = _cfg.DataBinder.Grid_Save()
        If .Grid.IsPartialSuccess Then isPartialSuccess = True

        If .Grid.HasError Then
          ' Example: ErrorCount 3 gives "3 record(s) could not be saved. ..." The red icons come
          ' from each failed row's error flag.
          .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
        Else
          ' Clearing the message when there are no errors stops text from an earlier failed save
          ' from lingering on the grid.
          .Grid.SaveErrorMessage = Nothing
        End If
      End If

      'After save
      If saveOK And gridSaveOK Then
        _cfg.Refresh()
      Else
        If saveOK Then
          _cfg.DataBinder.Refresh_Grid()

          'Errors
          If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
        End If

      End If
    End With
  End Sub

  ''' <summary>
  ''' Notes_PreSave can stop the save before anything is written. If Notes_Save returns False, the
  ''' method ends with no message and no refresh, so the notes stay dirty and the lock stays in
  ''' place.
  ''' </summary>
  Public Sub NotesSaveButton_Click(sender As System.Object, e As System.EventArgs)
    Dim saveOK As Boolean = True
    Dim gridSaveOK As Boolean = True
    Dim isPartialSuccess As Boolean = False

    With _cfg.Fields

      'Only allow when the save button is enabled
      If .NotesSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Edit Then Exit Sub

      'Main pre-save
      If Not _cfg.DataBinder.Notes_PreSave() Then Exit Sub

      'Main save
      saveOK = _cfg.DataBinder.Notes_Save()
      If saveOK Then isPartialSuccess = True

      'After save
      If saveOK And gridSaveOK Then
        ' A full refresh reloads the saved notes and recomputes state, which also clears the dirty
        ' lock.
        _cfg.Refresh()
      End If

    End With
  End Sub


  Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

    With _cfg.Fields
      If Not .BondedPickListID.HasValue Then
        ' Clear dirty and run the permission refresh before closing. canSave then flips to False,
        ' which releases the main form's modal lock and the other windows. Otherwise they would
        ' stay locked after this screen has gone.
        _cfg.DataBinder.IsDirty = False
        ' PartialSave makes the transition block set the grid's own modal level too, so the grid
        ' is released along with the menus, tabs and other windows.
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.PartialSave)
        ' CloseScreen is reached only after the lock has been released by the call above.
        App.MainForm.CloseScreen(_cfg)
      Else
        ' A saved list discards edits by reloading everything from the database.
        _cfg.Refresh()
      End If
    End With
  End Sub

#End Region

  Friend Sub Grid_Leave(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      ' Leaving the grid while it is invalid drops the current row only if it is a new, unsaved
      ' row. Invalid existing rows stay for the user to fix or cancel.
      If Not Grid_IsValid() Then
        ' CurrentRow(False) is read twice, once to test for Nothing and once for IsNewRow.
        ' DeleteCurrentRow therefore runs only when a current row exists and is new.
        If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then .Grid.DeleteCurrentRow()
      End If
    End With
  End Sub

  ''' <summary>
  ''' Returns True only after a successful delete and close. It returns False when the user answers
  ''' No or when the delete fails.
  ''' </summary>
  Friend Function DiscardBondedStockPickList() As Boolean
    With _cfg.Fields
      ' cfmTxt is a fixed non-empty literal, so the IsNullOrEmpty test always passes and the
      ' Yes/No prompt is always shown.
      Dim cfmTxt As String = "This action will permanently remove this Bonded Stock Pick List and all its items. Are you sure you want to discard this Pick List?"
      ' Answering No leaves the list untouched and returns False.
      If Not String.IsNullOrEmpty(cfmTxt) AndAlso MessageBoxHelper.ShowYesNo(cfmTxt) = DialogResult.No Then
        Return False
      End If

      Dim isOK As Boolean = True
      ' The delete is keyed on BondedPickListID as it stands, and this method does not test
      ' HasValue. RefreshState sets the Discard button to View when Add is true.
      Dim result As ProcResult = DataLayer.BondedPickList.Delete(.BondedPickListID)

      If Not result.Success Then
        isOK = False
        ' Every failure shows its user message, but only non-validation failures are logged.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

        MessageBoxHelper.ShowOK(result.UserErrorMessage)
        Return False
      End If

      'Close the screen if successful
      If isOK Then MainForm.CloseScreen(_cfg)
      ' The message box is raised after CloseScreen has been called, so the confirmation comes
      ' after the close request.
      If isOK Then MessageBoxHelper.ShowOK("The Bonded Stock Pick List has been discarded")

      Return isOK

    End With

  End Function


End Class

End Namespace
