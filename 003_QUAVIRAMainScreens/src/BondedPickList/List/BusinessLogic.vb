' Runs a list screen of bonded pick lists. It responds to filter-panel edits, shortcut keys, grid
' buttons and dialog results, and decides when the grid must be reloaded. Each filter edit checks
' whether the Filter button may be used and expires Grid_DATA.CacheItem. Once the screen is
' initialised, a filter edit also hides the content panel until the user filters again.
' FilterButton_Click then sets IsFilterButtonClicked and calls Refresh, and RefreshGrids_GridTab
' reloads the grid only when that cache is no longer valid. Typing a reference starts a super
' filter that saves, blanks and locks the other filters, then restores them when the reference is
' emptied.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.UiControls
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Parameters
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Utilities
Imports CloudStreet.WinForms.DataBinding
Imports CloudStreet.WinForms.Base.Structures
Imports CloudStreet.WinForms.Context
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.AppModel
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Validation
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Controls
Imports CloudStreet.WinForms.Controls.Grids.GridStyles

Imports QUAVIRA.Main.Screens.BondedPickList.List.DataBinder
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Main.Modules

Namespace BondedPickList.List

Public Class BusinessLogic
  ''' <summary>
  ''' Screen configuration that every handler goes through to reach the fields, the data binder, the
  ''' spawn parameters and the refresh and abort flags.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region "Super Filters' behaviour state values"
    ''' <summary>
    ''' True from the first non-empty reference text until the box is emptied or
    ''' ResetSuperFilterValues runs. While it is true, later keystrokes must not take a new
    ''' snapshot, or the already blanked values would overwrite the saved ones.
    ''' </summary>
    Private _isBondedPickListRefSuperFilterActive As Boolean
    ''' <summary>
    ''' These fields hold a snapshot of each other filter, taken when the super filter starts and
    ''' written back when the reference box is emptied. They are nullable, so an empty filter comes
    ''' back as Nothing. The checkbox snapshot is a plain Boolean and resets to False.
    ''' </summary>
    Private _BondedPickListTypeIDLockValue As Integer?
    Private _ClientIDLockValue As Integer?
    Private _FromLocationIDLockValue As Integer?
    Private _ToLocationIDLockValue As Integer?
    Private _DateFromLockValue As DateTime?
    Private _DateToLockValue As DateTime?
    Private _IsUnconfirmedLockValue As Boolean
#End Region

  Sub New(config As Configuration)
    _cfg = config
  End Sub

  Public Sub ADDBONDEDPICKLISTBUTTON_Click(sender As Object, e As EventArgs)

    Dim Fld As Fields = _cfg.Fields
    ' Opens the editor as a modal dialog and fills in its type and locations from whatever the
    ' filter combos show, so a new pick list starts in the user's filtered context. An empty combo
    ' passes Nothing.
    Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.BondedPickList.Editor.Configuration),
                                                                                             New Screens.BondedPickList.Editor.SpawnParameters With {.BondedPickListTypeID = Fld.BondedPickListTypeIDFilterComboBox.SelectedValue,
                                                                                                                                                     .FromLocationID = Fld.FromLocationIDFilterComboBox.SelectedValue,
                                                                                                                                                     .ToLocationID = Fld.ToLocationIDFilterComboBox.SelectedValue})

    Dim Editorfld As Screens.BondedPickList.Editor.Fields = result.Fields
    ' The details screen opens only when the dialog was not cancelled and the editor produced an
    ' ID. A non-cancel result without an ID opens nothing.
    If result.Result <> DialogResult.Cancel AndAlso
       Editorfld.BondedPickListID.HasValue Then
      'show the new grid
      My.Forms.MainForm.OpenScreen(GetType(Screens.BondedPickList.Details.Configuration), New Screens.BondedPickList.Details.SpawnParameters With {.BondedPickListID = Editorfld.BondedPickListID})
    End If
    Fld = Nothing
  End Sub

  Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

    Try
      Dim cfg As Configuration = _cfg

      'Action Key Mappings

      '* NEW
      If e.KeyCode = Keys.F11 Then
        ' F11 and Alt+C end the handler with no action, so none of the mappings below can match
        ' them.
        Exit Sub
      End If

      '* Cancel
      If e.Alt And e.KeyCode = Keys.C Then
        Exit Sub
      End If


      '* DELETE - No Key Mapped due to potential for duplication of records

      '* EDIT - No Key Mapped as often it can be found in a row, where an Alt key mapping cannot be used.

      'UI  Key Mappings

      '* Expands the filterpanel
      If e.KeyCode = Keys.F4 Then

        ' F4 decides direction from the width of the filter panel's layout column. A width of 0
        ' means the panel is collapsed, so the expand button is highlighted; any other width
        ' highlights the collapse button.
        Dim FilterPanelColumn As CloudStreet.WinForms.Layout.Views.ViewColumn = App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL)

        If FilterPanelColumn.Width = 0 Then
          _cfg.Fields.FilterPanelExpandButton.Highlight()
        Else
          _cfg.Fields.FilterPanelCollapseButton.Highlight()
        End If

        Exit Sub
      End If

      '* FILTER Key Mapping
      If e.Alt And e.KeyCode = Keys.F Then

        ' Alt+F acts only while the Filter button is editable. That is the same gate the filter
        ' handlers keep through ModalPermissionType, so the shortcut cannot run a filter the
        ' button would refuse. Focus moves to the button first, then FilterButton_Click is called
        ' directly with Nothing for sender and args, neither of which it reads.
        If cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
          cfg.Fields.FilterPanelFilterButton.Select()
          cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
        End If

        Exit Sub
      End If

      '* CLEAR FILTER Key Mapping
      If e.Alt And e.KeyCode = Keys.L Then

        ' Alt+L mirrors Alt+F for the Clear button. ClearFilterButton_Click also ignores its
        ' sender and args.
        If cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
          cfg.Fields.FilterPanelClearButton.Select()
          cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
        End If
        Exit Sub
      End If

      cfg = Nothing
    Catch ex As ScreenDataException
      ' A ScreenDataException supplies its own error type, parameter text and user message. Any
      ' other exception is recorded with error type 19 and the exception object itself.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' The abort flag is tested in Finally, so the critical-error screen appears whenever the
      ' flag is set, whether by a catch above or by a call made inside the Try.
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

    ' The grid is initialised lazily, on the first refresh of its tab.
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    ' The reload is skipped only when all three conditions hold: the screen is initialised, the
    ' grid has no pending changes, and Grid_DATA is still valid. Before initialisation, or with a
    ' dirty grid, Refresh_Grid always runs.
    If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty Then
      If Grid_DATA.IsValid Then
        Exit Sub
      End If
    End If
    _cfg.DataBinder.Refresh_Grid()

    '... EDIT BONDEDPICKLIST Control Permissions

    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable

  End Sub

  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    Dim Fld As Fields = _cfg.Fields

    Select Case buttonName
      ' Grid_RowDoubleClick passes this exact string, so renaming the button name means changing
      ' both places. A name that matches no case does nothing.
      Case "GRID_EDITBONDEDPICKLISTBUTTON"

        'If record has not be loaded, disable edit button
        If row.Value(Fields.Grid_Columns.BondedPickListID) Is Nothing Then
          Exit Sub
        End If

        'show the new grid
        App.MainForm.OpenScreen(GetType(Screens.BondedPickList.Details.Configuration), New Screens.BondedPickList.Details.SpawnParameters With {.BondedPickListID = row.Value(Fields.Grid_Columns.BondedPickListID)})

    End Select
    Fld = Nothing
  End Sub

  ''' <summary>
  ''' ROWDOUBLECLICK - FALSE
  ''' </summary>
  ''' <remarks>GRID -> ROWDOUBLECLICK- Raised when the user double-clicks a Grid Row.</remarks>

  Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
    Dim Fld As Fields = _cfg.Fields

    ' A double-click counts as an edit in two cases: the edit button is fully Editable, or it is
    ' DependencyLimited while being neither a data action nor modal. Any other permission state
    ' ignores the double-click. Going through Grid_ButtonClick keeps the empty-row check in one
    ' place.
    If Fields.Grid_Columns.EditBondedPickListButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse
       (Fields.Grid_Columns.EditBondedPickListButton.ControlPermissions.CurrentPermissionType = PermissionType.DependencyLimited AndAlso
        Fields.Grid_Columns.EditBondedPickListButton.IsDataAction = False AndAlso
        Fields.Grid_Columns.EditBondedPickListButton.ControlPermissions.IsModal = False) Then
      Grid_ButtonClick(sender, "GRID_EDITBONDEDPICKLISTBUTTON", row)
    End If

    Fld = Nothing
  End Sub

  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    Dim fld As Fields = _cfg.Fields
    Dim messageLines  As New List(Of String)

    ' Both pickers are nullable, so this comparison gives Nothing, treated as False, when either
    ' date is empty. Only two filled dates in the wrong order block the filter, for example a From
    ' date one day later than the To date.
    If fld.DateFromFilterDatePicker.Value > fld.DateToFilterDatePicker.Value Then
      messageLines.Add("'From Date' cannot be after 'To Date'")
    End If

    ' Messages are collected and shown together in one box, joined by line breaks, so more checks
    ' can be added as extra lines. If any message exists, the grid and the flags are left
    ' untouched.
    If messageLines.Count > 0 Then
      MessageBoxHelper.ShowOK(String.Join(vbCrLf, messageLines), False)
      Exit Sub
    End If

    ' The cache is expired before IsFilterButtonClicked is set and Refresh runs, so the refresh
    ' loads rows for the current filters instead of reusing the previous result.
    Grid_DATA.CacheItem = Nothing
    _cfg.IsFilterButtonClicked = True
    _cfg.Refresh()
    fld = Nothing
  End Sub

  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

    Dim _fld As Fields = _cfg.Fields
    'Clear the SpawnParameters then refresh filters....

    'Reset cache item
    Grid_DATA.CacheItem = Nothing

    ' New SpawnParameters discard any values the screen was opened with, so the following Refresh
    ' cannot apply them again.
    _cfg.SpawnParameters = New SpawnParameters

    ' Resetting the super-filter state before the reference box is blanked matters. If blanking
    ' the box raises BondedPickListRefFilterTextBox_TextChanged, that handler restores the lock
    ' values, which by then are empty rather than the last snapshot.
    ResetSuperFilterValues()

    _fld.BondedPickListRefFilterTextBox.Value = Nothing
    _fld.BondedPickListTypeIDFilterComboBox.SelectedValue = Nothing
    ' Fld.ClientID holds the selected key and the selector box only shows the name, so both must
    ' be cleared.
    _fld.ClientID = Nothing
    _fld.ClientIDFilterSelector.Value = Nothing
    _fld.FromLocationIDFilterComboBox.SelectedValue = Nothing
    _fld.ToLocationIDFilterComboBox.SelectedValue = Nothing
    _fld.DateFromFilterDatePicker.Value = Nothing
    _fld.DateToFilterDatePicker.Value = Nothing
    ' Clearing leaves the unconfirmed checkbox ticked, whereas starting the super filter unticks
    ' it.
    _fld.IsUnconfirmedFilterCheckBox.IsChecked = True

    ' IsFilterButtonClicked is reset before Refresh here, the opposite of FilterButton_Click,
    ' which sets it before its Refresh.
    _cfg.IsFilterButtonClicked = False
    _cfg.Refresh()
    _fld = Nothing
  End Sub

  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

    ' After collapsing the panel, focus moves on from the first child control of the content
    ' panel. The cast expects the panel found by that id to be a TableLayoutPanel with at least
    ' one child.
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

    'Show filter panel
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

    'Select first filter control
    _cfg.SelectFirstFilter()

  End Sub

  Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

    Dim Fld As Fields = _cfg.Fields

    'Open Selector
    Dim Parameters As New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing}
    ' The selector opens with no client preselected. Cancelling it leaves the current client
    ' filter as it was.
    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), Parameters)

    'Return value from Selector
    If result.Result <> DialogResult.Cancel Then

      'Standard validation / set etc.  of new value(s)
      Dim NewFields As Screens.Client.Selector.Fields = result.Fields

      'Transfer new value(s)
      Fld.ClientID = NewFields.ClientID
      ' The key and the display name are stored separately and must stay in step: Fld.ClientID
      ' holds the id and the selector box holds ClientName.
      Fld.ClientIDFilterSelector.Value = NewFields.ClientName

    End If

    Fld = Nothing

  End Sub

  Public Sub BondedPickListRefFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields
      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        ' Filters_IsValid is re-evaluated on every filter change, so the Filter button and its
        ' Alt+F shortcut always follow the current values.
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'Check for super filter
      If _fld.BondedPickListRefFilterTextBox.Value Is Nothing Then
        ' Emptying the reference ends the super filter. Each other filter gets back the value it
        ' had when the reference was first typed, and its lock permission returns to Editable. For
        ' example, with type 3 and a client chosen, typing any reference blanks and locks both;
        ' deleting the text brings back 3 and the client.
        _isBondedPickListRefSuperFilterActive = False

        _fld.BondedPickListTypeIDFilterComboBox.SelectedValue = _BondedPickListTypeIDLockValue
        _fld.ClientID = _ClientIDLockValue
        _fld.FromLocationIDFilterComboBox.SelectedValue = _FromLocationIDLockValue
        ' The destination is restored after the type. If the type's change handler fires on the
        ' restore, it clears the destination, and this order puts the saved location back
        ' afterwards.
        _fld.ToLocationIDFilterComboBox.SelectedValue = _ToLocationIDLockValue
        _fld.DateFromFilterDatePicker.Value = _DateFromLockValue
        _fld.DateToFilterDatePicker.Value = _DateToLockValue
        _fld.IsUnconfirmedFilterCheckBox.IsChecked = _IsUnconfirmedLockValue

        _fld.BondedPickListTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
        _fld.ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
        _fld.ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
        _fld.FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
        _fld.ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
        _fld.DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
        _fld.DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
        _fld.IsUnconfirmedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
      Else
        ' Further keystrokes while the super filter is active change nothing here, so the snapshot
        ' taken on the first keystroke survives.
        If _isBondedPickListRefSuperFilterActive Then
          'SuperFilter already active, do nothing...
        Else
          _isBondedPickListRefSuperFilterActive = True

          ' The snapshot must be taken before the blanking below; reversing the order would save
          ' the blanked values and lose the user's filters.
          _BondedPickListTypeIDLockValue = _fld.BondedPickListTypeIDFilterComboBox.SelectedValue
          _ClientIDLockValue = _fld.ClientID
          _FromLocationIDLockValue = _fld.FromLocationIDFilterComboBox.SelectedValue
          _ToLocationIDLockValue = _fld.ToLocationIDFilterComboBox.SelectedValue
          _DateFromLockValue = _fld.DateFromFilterDatePicker.Value
          _DateToLockValue = _fld.DateToFilterDatePicker.Value
          ' Reading .Value expects the checkbox to be definitely ticked or unticked at this point.
          _IsUnconfirmedLockValue = _fld.IsUnconfirmedFilterCheckBox.IsChecked.Value

          _fld.BondedPickListTypeIDFilterComboBox.SelectedValue = Nothing
          _fld.ClientID = Nothing
          _fld.FromLocationIDFilterComboBox.SelectedValue = Nothing
          _fld.ToLocationIDFilterComboBox.SelectedValue = Nothing
          _fld.DateFromFilterDatePicker.Value = Nothing
          _fld.DateToFilterDatePicker.Value = Nothing
          _fld.IsUnconfirmedFilterCheckBox.IsChecked = False

          ' The locked filters become DependencyLimited, while the client selector's button
          ' becomes NonEditable, so no client can be picked while the super filter is active.
          _fld.BondedPickListTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DependencyLimited
          _fld.ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DependencyLimited
          _fld.ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.NonEditable
          _fld.FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DependencyLimited
          _fld.ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DependencyLimited
          _fld.DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DependencyLimited
          _fld.DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DependencyLimited
          _fld.IsUnconfirmedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.DependencyLimited

        End If
      End If

      ' Runs after either branch so the client box's display follows Fld.ClientID. Both branches
      ' change that key without touching ClientIDFilterSelector.Value.
      _cfg.DataBinder.ClientIDFilterSelector_SetDisplayValue()

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        ' Once the screen is initialised, any filter edit hides the results and clears
        ' IsFilterButtonClicked, so a grid built from the old filters never sits beside new filter
        ' values. While the screen is still loading, values set by setup leave the panel visible.
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub BondedPickListTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields

      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'Start location filter cascade
      _fld.ToLocationIDFilterComboBox.SelectedValue = Nothing
      ' This reads as (SelectedValue Is Nothing) = False, meaning a type is selected. The
      ' destination was cleared just above in both cases, so a destination chosen under the
      ' previous type never survives a type change.
      If _fld.BondedPickListTypeIDFilterComboBox.SelectedValue Is Nothing = False Then
        ' The destination list is reloaded for the chosen type and kept in
        ' FILTER_PANEL_DATA.ToLocationID_CACHEITEM. A failed load throws ScreenDataException,
        ' which the Catch below turns into an abort-and-close.
        FILTER_PANEL_DATA.ToLocationID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_ByBondedPickListType.Get(_fld.BondedPickListTypeIDFilterComboBox.SelectedValue)
        If FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.ToLocationID_CACHEITEM, False, False)
        End If
        WFSV.IsSuppressEvents = True
        _fld.ToLocationIDFilterComboBox.Initialize(Of Integer, String)(FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Data, Location_ByBondedPickListType.Fields.LOCATIONID, Location_ByBondedPickListType.Fields.LOCATIONNAME)
        WFSV.IsSuppressEvents = False

        ' With a type chosen, the destination combo is filled and editable. With none, it is
        ' emptied and set to DependencyLimited, so a destination can only be picked after a type.
        _fld.ToLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
      Else
        _fld.ToLocationIDFilterComboBox.Clear()
        _fld.ToLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DependencyLimited
      End If

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Text typed into the client box changes only what it displays. Fld.ClientID is set by
  ''' ClientIDFilterSelector_Button_Click.
  ''' </summary>
  Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields

      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub FromLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields

      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Changing the destination triggers no further cascade; only the type combo reloads another
  ''' list.
  ''' </summary>
  Public Sub ToLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields

      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Editing either date only re-checks the Filter button here. The From-after-To check waits for
  ''' FilterButton_Click, and the range checks wait for the Leave handlers.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields

      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields

      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The checkbox is treated like the other filters: toggling it also expires the cache and hides
  ''' the results until Filter is pressed.
  ''' </summary>
  Public Sub IsUnconfirmedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      Dim _fld As Fields = _cfg.Fields

      'Set the modal permission of the filter button
      If _cfg.DataBinder.Filters_IsValid Then
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        _fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NonEditable
      End If

      'BEGIN_CRM +=============================================================================================+
      'If Grid_DATA.cacheItem is cleared then cache data is expired and screen will refresh when .RefreshGrids is called
      Grid_DATA.CacheItem = Nothing
      'END_CRM +=============================================================================================+
      If _cfg.IsInitialised Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If
      _fld = Nothing
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
    Dim Fld As Fields = _cfg.Fields
    ' The limits are checked only when focus leaves the picker, and only for a filled value. A
    ' date before MinValue is reported with the limit formatted as dd/MM/yyyy, then emptied. Once
    ' the first check empties the value, the second check's HasValue fails, so at most one message
    ' appears.
    If Fld.DateFromFilterDatePicker.Value.HasValue AndAlso
       Fld.DateFromFilterDatePicker.Value < Fld.DateFromFilterDatePicker.MinValue Then
      MessageBoxHelper.ShowOK($"'From Date' cannot be before {Fld.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
      Fld.DateFromFilterDatePicker.Value = Nothing
    End If
    If Fld.DateFromFilterDatePicker.Value.HasValue AndAlso
       Fld.DateFromFilterDatePicker.Value > Fld.DateFromFilterDatePicker.MaxValue Then
      MessageBoxHelper.ShowOK($"'From Date' cannot be after {Fld.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
      Fld.DateFromFilterDatePicker.Value = Nothing
    End If
    Fld = Nothing
  End Sub

  Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
    Dim Fld As Fields = _cfg.Fields
    ' These are the same checks as in DateFromFilterDatePicker_Leave, against the To picker's own
    ' MinValue and MaxValue. Neither Leave handler compares From with To; FilterButton_Click does
    ' that.
    If Fld.DateToFilterDatePicker.Value.HasValue AndAlso
       Fld.DateToFilterDatePicker.Value < Fld.DateToFilterDatePicker.MinValue Then
      MessageBoxHelper.ShowOK($"'To Date' cannot be before {Fld.DateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
      Fld.DateToFilterDatePicker.Value = Nothing
    End If
    If Fld.DateToFilterDatePicker.Value.HasValue AndAlso
       Fld.DateToFilterDatePicker.Value > Fld.DateToFilterDatePicker.MaxValue Then
      MessageBoxHelper.ShowOK($"'To Date' cannot be after {Fld.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
      Fld.DateToFilterDatePicker.Value = Nothing
    End If
    Fld = Nothing
  End Sub

  Friend Sub ResetSuperFilterValues()
    ' Drops the snapshot and unlocks every filter without changing the values the filters
    ' currently hold. The caller decides what they hold afterwards, as ClearFilterButton_Click
    ' does. The checkbox lock value goes back to False.
    Dim Fld As Fields = _cfg.Fields
    'Reset state
    _isBondedPickListRefSuperFilterActive = False
    _BondedPickListTypeIDLockValue = Nothing
    _ClientIDLockValue = Nothing
    _FromLocationIDLockValue = Nothing
    _ToLocationIDLockValue = Nothing
    _DateFromLockValue = Nothing
    _DateToLockValue = Nothing
    _IsUnconfirmedLockValue = False

    'Reset revert back to normal permissions
    Fld.BondedPickListTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld.ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld.ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld.FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld.ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld.DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld.DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld.IsUnconfirmedFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Editable
    Fld = Nothing
  End Sub

End Class
End Namespace
