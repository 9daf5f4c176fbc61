' Handles user actions on a list of pending sales order lines: shortcut keys, filter panel
' buttons, changes to the filter controls, grid refresh and grid row actions. Every method works
' through the one Configuration given to the constructor, using its Fields, DataBinder and screen
' flags. Each filter change recomputes whether the filter button may be used, drops the cached
' grid data (Grid_DATA.CacheItem), clears IsFilterButtonClicked and hides the content panel, so
' old results are not shown against new filters. The filter button then sets the flag and calls
' Refresh. Exceptions in the key and filter-change handlers are turned into an abort-and-close
' state on the configuration, and each Finally reports a critical screen error when that state is
' set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_Pending.List
  Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration shared by every handler; assigned once in the constructor and never
    ''' replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Screen shortcut keys. F11 and Alt+C return without action here. F4 highlights either the
    ''' expand or the collapse button. Alt+F and Alt+L act only when their button's current
    ''' permission is Enabled: they focus the button and call its click handler directly.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try

        Dim cfg As Configuration = _cfg
        With cfg

          If e.KeyCode = Keys.F11 Then
            Return
          ElseIf e.Alt = True AndAlso e.KeyCode = Keys.C Then
            Return
          ElseIf e.KeyCode = Keys.F4 Then ' ExpandFilterPanel
            ' A zero-width expanded filter panel column means the panel is collapsed, so the
            ' expand button is highlighted; any other width highlights the collapse button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Return
          ElseIf e.Alt = True AndAlso e.KeyCode = Keys.F Then
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelFilterButton.Select()
              ' Calling the handler directly with Nothing arguments runs the same cache reset and
              ' Refresh as a mouse click.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Return
          ElseIf e.Alt = True AndAlso e.KeyCode = Keys.L Then
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If

        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        ' A ScreenDataException passes on its own error type, parameter text and user message; any
        ' other exception is reported as error type 19 with the exception itself.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        ' Runs after success or failure, so an abort state set here or earlier on the
        ' configuration is always reported.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Initialises the grid on first use. The reload is skipped only when the screen is
    ''' initialised, the grid is not dirty and the cached grid data is still valid. Otherwise the
    ''' DataBinder rebinds the grid and the grid's dependency permission is set to Enabled.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      With _cfg.Fields.Grid

        If .IsInitialised = False Then
          .Initialise()
        End If

        If (_cfg.IsInitialised _
           AndAlso .IsDirty = False) _
           AndAlso Grid_DATA.IsValid Then
          Return
        End If

        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

      End With
    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by name. Only GRID_EDITSALESORDERBUTTON is handled and other
    ''' names do nothing. A row with no SalesOrderLineID is ignored; otherwise the sales order
    ''' details screen opens for that row's SalesOrderID.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITSALESORDERBUTTON"
            If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Return
            App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrder.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters With {
                                  .SalesOrderID = CInt(row.Value(Fields.Grid_Columns.SalesOrderID))
                                  })

        End Select
      End With

    End Sub

    ''' <summary>
    ''' Double-clicking a row acts as the edit button. It fires when the button is Enabled, or when
    ''' it is DisabledReadOnly and is neither a data action nor modal. For example, DisabledReadOnly
    ''' with IsDataAction False and IsModal False opens the order, while DisabledReadOnly with
    ''' IsDataAction True does nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        If Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
           OrElse (Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.DisabledReadOnly _
           AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.IsDataAction _
           AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
        End If

      End With
    End Sub

    ''' <summary>
    ''' Discards the cached grid data so the refresh reloads it, and marks the filters as applied
    ''' before calling Refresh.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Replaces the spawn parameters with fresh defaults and empties every filter control. The
    ''' applied flag is cleared before Refresh, so the screen refreshes as unfiltered.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New Screens.SalesOrderLine_Pending.List.SpawnParameters

        ' The product filter keeps its ID separately from the text shown in the selector, so both
        ' are cleared.
        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .StockTypeIDFilterComboBox.SelectedValue = Nothing
        .DispatchLocationIDFilterComboBox.SelectedValue = Nothing
        .SaleByUIDFilterComboBox.SelectedValue = Nothing
        .SaleLocationIDFilterComboBox.SelectedValue = Nothing

        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

      End With
    End Sub

    ''' <summary>
    ''' After collapsing the panel, focus moves from the first control of the content panel. This
    ''' expects the content panel to be a TableLayoutPanel with at least one control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Opens the product selector dialog with no product preselected. Any result other than Cancel
    ''' stores the chosen ProductID and shows its full name in the selector. Cancel leaves the
    ''' current product filter unchanged.
    ''' </summary>
    Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields

        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
        result = App.MainForm.OpenDialog(GetType(Screens.Product.Selector.Configuration), New Screens.Product.Selector.SpawnParameters With {
                                          .ProductID = Nothing
                                         })
        If result.Result <> DialogResult.Cancel Then
          .ProductID = CType(result.Fields, Screens.Product.Selector.Fields).ProductID
          .ProductIDFilterSelector.Value = CType(result.Fields, Screens.Product.Selector.Fields).ProductFullName
        End If

      End With
    End Sub

    ''' <summary>
    ''' The filter button is enabled through its modal permission only while the DataBinder reports
    ''' valid filters; otherwise business rules disable it. The cached grid data is then dropped so
    ''' results are not reused for changed filters.
    ''' </summary>
    Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledByBusinessRules
          End If

          Grid_DATA.CacheItem = Nothing

          ' Changes made before the screen is initialised leave the content panel and the applied
          ' flag untouched.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Applies the same validation and invalidation as the other filters, and also rebuilds the
    ''' dispatch location list. With a stock type selected, the list is loaded for that type and the
    ''' combo is enabled. With no stock type, the combo is emptied and disabled.
    ''' </summary>
    Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledByBusinessRules
          End If

          ' Cleared before reloading so a location that belonged to the previous stock type cannot
          ' stay selected.
          .DispatchLocationIDFilterComboBox.SelectedValue = Nothing
          If .StockTypeIDFilterComboBox.SelectedValue.HasValue Then
            FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_ByStockType.Get(False, .StockTypeIDFilterComboBox.SelectedValue, False)
            ' A failed load becomes a ScreenDataException built from the result, which the catch
            ' below turns into an abort.
            If FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Success = False Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM)
            ' Events are suppressed through WFSV around Initialize, so filling the combo does not
            ' run the dispatch location change handler partway through the load.
            WFSV.IsSuppressEvents = True
            .DispatchLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_ByStockType.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_ByStockType.Fields.LOCATIONNAME)
            WFSV.IsSuppressEvents = False
            .DispatchLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          Else
            .DispatchLocationIDFilterComboBox.Clear()
            .DispatchLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DisabledByBusinessRules
          End If
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Dispatch location changes do not cascade to other filters; they only revalidate the filters
    ''' and invalidate the shown results.
    ''' </summary>
    Public Sub DispatchLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledByBusinessRules
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same revalidation and invalidation as the other filter controls, with no dependent lists to
    ''' update.
    ''' </summary>
    Public Sub SaleByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledByBusinessRules
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same revalidation and invalidation as the other filter controls, with no dependent lists to
    ''' update.
    ''' </summary>
    Public Sub SaleLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledByBusinessRules
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

  End Class

End Namespace
