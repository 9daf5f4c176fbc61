' Handles the keyboard shortcuts, filter panel and editable grid of a list screen, working through
' the shared Configuration held in _cfg, which exposes the Fields, DataBinder and BusinessLogic.
' Each filter change revalidates the filters, clears Grid_DATA's cached item and, once the screen
' is initialised, resets IsFilterButtonClicked and calls SetContentPanelVisibility(False); the
' Filter and Clear buttons then reload through _cfg.Refresh. Grid edits pass through
' Grid_GridChanged into Grid_RefreshControlPermissions, which makes the main form modal while
' changes are pending and enables Save and Cancel. Saving goes through the DataBinder, followed by
' a full refresh on success, or by a grid-only reload and an error message on failure.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Common.Structures
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Stock_Discontinuation.List

Public Class BusinessLogic

#Region " Member Fields "

  ''' <summary>
  ''' Shared screen configuration given to the constructor. Every handler reads controls, the data
  ''' binder and screen flags through it, so this class holds almost no state of its own.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Button Key Handler "

  ''' <summary>
  ''' Maps function keys and Alt combinations to button actions and returns after the first match,
  ''' so only one shortcut runs per key press. The Alt shortcuts run their button's action only when
  ''' that button's current permission is Enabled, which keeps a hidden or disabled button from
  ''' being triggered by the keyboard. F12 and F11 only move focus to Save or Cancel and do not
  ''' click them.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg

        ' F12 and F11 act only while the "Grid" tab is selected, because the Save and Cancel
        ' buttons belong to that tab.
        If e.KeyCode = Keys.F12 Then
          ' Normal operation.
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridSaveButton.Select()
          End If
          Return

        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' Highlight validation required
          If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
            .Fields.GridSaveButton.Select()
            ' The click handler is called directly with Nothing arguments. This works because
            ' GridSaveButton_Click reads neither sender nor e, and it re-checks the Save
            ' permission itself.
            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
          End If
          Return

        ElseIf e.KeyCode = Keys.F11 Then
          ' Normal operation.
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridCancelButton.Select()
          End If
          Return

        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' Highlight validation required
          If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
            .Fields.GridCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Return

        ElseIf e.KeyCode = Keys.F4 Then
          ' F4 shortcut for expanding or collapsing the filters panel if either the expand or collapse buttons are visible.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Return

        ElseIf e.Alt And e.KeyCode = Keys.F Then
          ' Alt+F shortcut for executing the filter button.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Return

        ElseIf e.Alt And e.KeyCode = Keys.L Then
          ' Alt+L shortcut for clearing the filters.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Return

        End If

      End With

    Catch ex1 As ScreenDataException
      ' Screen data errors carry their own error type, message, parameter text and user message,
      ' which are passed on to the abort. Any other exception is recorded as ErrorTypes.Other with
      ' the exception object.
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      ' The Finally block runs on every exit, including the early Returns. The critical-error
      ' screen therefore appears whenever the abort flag on _cfg is set, whether or not this call
      ' set it.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

#End Region

#Region " On Tab Refresh Methods "

  ''' <summary>
  ''' Tab refresh handler for the grid tab. It initialises the grid on first use, then reloads from
  ''' the database unless the screen is already initialised, the grid has no unsaved edits and
  ''' Grid_DATA still reports valid cached data.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    ' All three conditions must hold to skip the reload. For example, a dirty grid always goes
    ' back to the database even when the cache is valid.
    If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then
      Return ' Exit if no need to go back to database.
    End If

    _cfg.DataBinder.Refresh_Grid()
    ' After a reload the grid's dependency permission is set to Enabled, so the grid becomes
    ' usable once it has data.
    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
  End Sub

#End Region

#Region " Grid Events "

  ''' <summary>
  ''' Runs after a grid edit. It stores the row's validity in the hidden IsValid column, which
  ''' Grid_IsValid later scans, and then recalculates the screen permissions. A Nothing row skips
  ''' the validity update but still refreshes permissions.
  ''' </summary>
  Public Sub Grid_GridChanged(sender As System.Object, row As GridRow)
    If row IsNot Nothing Then
      row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    End If
    Grid_RefreshControlPermissions(UserInteractionType.Edit, _cfg.Fields.Grid.Name)
  End Sub

  ''' <summary>
  ''' Shows a row's stored save error when the user clicks the error-button column of a row whose
  ''' error flag is set. If the error text is empty, a fixed fallback message is shown instead.
  ''' Clicks on other columns do nothing.
  ''' </summary>
  Friend Sub Grid_RowClick(sender As System.Object, column As GridColumn, row As GridRow)
    With _cfg.Fields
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

#Region " Filter Buttons "

  ''' <summary>
  ''' Clearing the cached item before _cfg.Refresh makes the refresh start from fresh data instead
  ''' of the cache. IsFilterButtonClicked records that the refresh came from the Filter button.
  ''' </summary>
  Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Resets every filter to empty, replaces the spawn parameters with a new instance so that values
  ''' passed in when the screen opened no longer apply, and then refreshes.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields

      Grid_DATA.CacheItem = Nothing
      _cfg.SpawnParameters = New SpawnParameters()

      .DBSearchTextFilterTextBox.Value = Nothing
      .ProductTypeIDFilterComboBox.SelectedValue = Nothing
      .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
      .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
      .IsOrganicFilterCheckBox.IsChecked = False
      .IsBiodynamicFilterCheckBox.IsChecked = False
      .IsWWBottlingFilterCheckBox.IsChecked = False
      .IsFineWineFilterCheckBox.IsChecked = False
      .IsSparklingFilterCheckBox.IsChecked = False
      .IsVegetarianFilterCheckBox.IsChecked = False
      .IsVeganFilterCheckBox.IsChecked = False
      .ProducerIDFilterComboBox.SelectedValue = Nothing
      .FilterRegionIDFilterComboBox.SelectedValue = Nothing
      ' The supplier filter keeps its ID in Fields.SupplierID and shows the name in the selector,
      ' so both must be cleared together.
      .SupplierID = Nothing
      .SupplierIDFilterSelector.Value = Nothing
      .ProductVarietyIDFilterComboBox.SelectedValue = Nothing
      .ColourIDFilterComboBox.SelectedValue = Nothing
      .VintageFilterTextBox.Value = Nothing

      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' After collapsing the panel, focus moves to the first control of the content panel, so keyboard
  ''' focus is not left on a filter that is now hidden.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
  End Sub

  ''' <summary>
  ''' After expanding the panel, focus moves to the first filter control.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

#End Region

#Region " Filter Selectors "

  ''' <summary>
  ''' Opens the supplier selector dialog with no supplier preselected. On any result other than
  ''' Cancel, the chosen ID is stored in Fields.SupplierID and the supplier name is shown in the
  ''' selector box. On Cancel, both keep their old values.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_Button_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      ' Open.
      Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})

      ' Closed.
      If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
        .SupplierID = DirectCast(result.Fields, Supplier.Selector.Fields).SupplierID
        .SupplierIDFilterSelector.Value = DirectCast(result.Fields, Supplier.Selector.Fields).SupplierName
      End If
    End With
  End Sub

#End Region

#Region " Filters "

#Region " Text/Box "

  ''' <summary>
  ''' Shared pattern for every filter-change handler below. The Filter button is enabled only while
  ''' the DataBinder reports valid filters, otherwise it is hidden and disabled. The cached grid
  ''' data is dropped so the next load uses the new filter. Once the screen is initialised, the
  ''' filter-clicked flag is reset and the content panel is hidden.
  ''' </summary>
  Public Sub DBSearchTextFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        ' Guarded by IsInitialised, so values set while the screen is still being set up do not
        ' change panel visibility or reset the flag.
        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

#End Region

#Region " Combo Box "

  ''' <summary>
  ''' Same steps as the search-text handler, run when the product type selection changes.
  ''' </summary>
  Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the product category selection changes.
  ''' </summary>
  Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the product sub-category selection changes.
  ''' </summary>
  Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

#End Region
#Region " Check Box "

  ''' <summary>
  ''' Same steps as the search-text handler, run when the organic check box is toggled in either
  ''' direction.
  ''' </summary>
  Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the biodynamic check box is toggled.
  ''' </summary>
  Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the WW bottling check box is toggled.
  ''' </summary>
  Public Sub IsWWBottlingFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the fine wine check box is toggled.
  ''' </summary>
  Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the sparkling check box is toggled.
  ''' </summary>
  Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the vegetarian check box is toggled.
  ''' </summary>
  Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the vegan check box is toggled.
  ''' </summary>
  Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

#End Region

#End Region

#Region " Combo Boxes "

  ''' <summary>
  ''' Same steps as the search-text handler, run when the producer selection changes.
  ''' </summary>
  Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the region selection changes.
  ''' </summary>
  Public Sub FilterRegionIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

#End Region

#Region " Selector "

  ''' <summary>
  ''' Runs when the supplier selector's displayed text changes, for example after a dialog choice or
  ''' after Clear. It applies the same validation, cache reset and panel steps as the other filters.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_TextChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        ' Supplier
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

#End Region

#Region " Combo Boxes "

  ''' <summary>
  ''' Same steps as the search-text handler, run when the product variety selection changes.
  ''' </summary>
  Public Sub ProductVarietyIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search-text handler, run when the colour selection changes.
  ''' </summary>
  Public Sub ColourIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

#End Region

#Region " Text/Numeric Textboxes "

  ''' <summary>
  ''' Same steps as the search-text handler, run on each edit of the vintage box. Range checking is
  ''' left to VintageFilterTextBox_Leave.
  ''' </summary>
  Public Sub VintageFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Collapses the filter panel (in mobile view) to display data.
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With

    Catch ex1 As ScreenDataException
      _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorTypes.Other, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try
  End Sub

  ''' <summary>
  ''' Checks the vintage range only when focus leaves the box, so partial input is not rejected
  ''' while typing. An out-of-range value produces a message and clears the box. For example, with a
  ''' minimum of 1900, an entry of 1850 reports the minimum and leaves the filter empty. An empty
  ''' box passes both checks.
  ''' </summary>
  Public Sub VintageFilterTextBox_Leave(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
        ' The "#" custom format prints the limit as a whole number without decimals or group
        ' separators.
        MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be less than {0:#################}", .VintageFilterTextBox.MinValue), False)
        .VintageFilterTextBox.Value = Nothing
      End If
      ' Because the value is cleared when it is below the minimum, this second check is then
      ' skipped, so at most one message is shown.
      If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be greater than {0:#################}", .VintageFilterTextBox.MaxValue), False)
        .VintageFilterTextBox.Value = Nothing
      End If
    End With
  End Sub

#End Region

#Region " Grid Management Methods "

  ''' <summary>
  ''' Last dirty state applied to the main form. It lets the expensive modal switching below run
  ''' only when the state flips, not on every grid change.
  ''' </summary>
  Private _griddirty As Boolean

  ''' <summary>
  ''' Recomputes which controls are usable from two inputs: whether anything is unsaved, from either
  ''' the DataBinder or the grid, and whether the grid is valid. While changes are pending, the rest
  ''' of the application and the filters are locked so the user must save or cancel first. Save
  ''' requires dirty and valid, and Cancel requires dirty.
  ''' </summary>
  Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
    With _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      ' Grid
      If (_cfg.Fields.Grid.IsDirty) Then
        isDirty = True
      End If

      Dim gridIsValid As Boolean = True
      If Not Grid_IsValid() Then
        gridIsValid = False
      End If

      '--------------------------------------------------
      ' Disable the filter panel when dialogs are shown.
      '--------------------------------------------------
      If isDirty <> _griddirty Then
        _griddirty = isDirty

        ' Reflect the state of the IsDirty to the MainForm - if it is true then the entire form will be disable apart from the current window.
        App.MainForm.IsModal = isDirty

        Dim leftAndTopMenuPermissionType As PermissionType
        Dim topPanelButtons As PermissionType
        If isDirty Then
          ' Disable the left and top menus and hide the top panel buttons because the user has outstanding changes.
          leftAndTopMenuPermissionType = PermissionType.Disabled
          topPanelButtons = PermissionType.HiddenDisabled
        Else
          leftAndTopMenuPermissionType = PermissionType.Enabled
          topPanelButtons = PermissionType.Enabled
        End If

        ' Make all the non-active windows gray
        App.MainForm.SetNonActiveWindows(leftAndTopMenuPermissionType)

        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType

        ' Filter panel
        .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .IsWWBottlingFilterCheckBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .FilterRegionIDFilterComboBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .SupplierIDFilterSelector.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        ' The supplier pick button and the top panel buttons are hidden rather than only disabled
        ' while changes are pending, whereas the other filter inputs stay visible but disabled.
        .SupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = topPanelButtons
        .ProductVarietyIDFilterComboBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .ColourIDFilterComboBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType
        .VintageFilterTextBox.ControlPermissions.ModalPermissionType = leftAndTopMenuPermissionType

        ' Top Panel
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = topPanelButtons
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = topPanelButtons
      End If

      '---------
      ' Buttons
      '---------
      ' Save
      If isDirty AndAlso gridIsValid Then
        .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
      End If

      ' Cancel
      If isDirty Then
        .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenDisabled
      End If

      ' Grid
      .Grid.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' Returns True when the grid is hidden-disabled or has no data, because there is nothing to
  ''' check. Otherwise any loaded row whose IsValid column is False makes the grid invalid.
  ''' </summary>
  Public Function Grid_IsValid() As Boolean
    With _cfg.Fields
      If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.HiddenDisabled OrElse .Grid.Data Is Nothing Then
        Return True
      Else
        ' Reads the IsValid column that Grid_GridChanged writes for each edited row.
        Dim hasInvalidRow As Boolean = .Grid.Data.AsEnumerable().Any(Function(row As DataRow) (Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Value)
        If Not hasInvalidRow AndAlso .Grid.IsDirty Then ' New unsaved rows not in the data collection.
          ' When no loaded row is invalid but the grid is dirty, the result depends on the current
          ' row, including a new row. Because Grid_RowIsValid returns False only for Nothing, the
          ' result is False only when there is no current row.
          Return Grid_RowIsValid(.Grid.CurrentRow(True))
        Else
          Return Not hasInvalidRow
        End If
      End If
    End With
  End Function

  ''' <summary>
  ''' Row-level validity check. It returns False only when the row is Nothing and True for any
  ''' existing row, whatever its values.
  ''' </summary>
  Public Function Grid_RowIsValid(row As GridRow) As Boolean
    With _cfg.Fields
      If row Is Nothing Then
        Return False

      Else
        Return True

      End If
    End With
  End Function

  ''' <summary>
  ''' Saves grid changes through the DataBinder, but only while Save is enabled, which also covers
  ''' calls from the Alt+S shortcut. On success the whole screen is refreshed. On failure only the
  ''' grid is reloaded, so each row's error flag and text can be shown, and the summary message is
  ''' displayed.
  ''' </summary>
  Public Sub GridSaveButton_Click(sender As System.Object, e As System.EventArgs)
    ' UPDATE
    Dim updateRequired As Boolean = True
    Dim updateSuccess As Boolean = True
    Dim isPartialSuccess As Boolean = False

    With _cfg.Fields
      If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
        Return
      End If

      ' UPDATE
      If updateRequired Then
        If updateSuccess Then
          updateSuccess = _cfg.DataBinder.Grid_Save()
        End If
        If .Grid.IsPartialSuccess Then
          isPartialSuccess = True
        End If

        ' SET ERROR MESSAGE
        If .Grid.HasError Then
          ' For example, an ErrorCount of 3 gives "3 record(s) could not be saved..." The message
          ' is cleared when there are no errors, so an old message is not shown again.
          .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
        Else
          .Grid.SaveErrorMessage = Nothing
        End If
      End If

      ' REFRESH
      If updateRequired And updateSuccess Then
        _cfg.Refresh()
      ElseIf updateRequired Then
        _cfg.DataBinder.Refresh_Grid()

        ' Show error display.
        If .Grid.HasError Then
          MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Discards pending edits by refreshing the whole screen from the configuration.
  ''' </summary>
  Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' When focus leaves an invalid grid whose current row is new, that row is deleted. This keeps an
  ''' incomplete new row from blocking Save or keeping the form modal. Existing rows are never
  ''' removed here.
  ''' </summary>
  Friend Sub Grid_Leave(sender As System.Object, e As System.EventArgs)
    With _cfg.Fields
      If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
        .Grid.DeleteCurrentRow()
      End If
    End With
  End Sub

#End Region

End Class

End Namespace
