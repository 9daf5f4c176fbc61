' Handles user events on a stock-take list screen: opening the stock-take editor dialog, keyboard
' shortcuts, first display of the grid tab, grid row actions and the filter panel. Every handler
' reaches shared screen state through the Configuration given to the constructor, reading and
' setting its Fields, DataBinder and flags such as IsFilterButtonClicked and IsInitialised. A
' change to any of the four filter controls clears the grid's cached data and re-evaluates whether
' the filter button is enabled. Once the screen is initialised, such a change also hides the
' content panel until the user filters again. Filtering and clearing set or reset
' IsFilterButtonClicked and then call Refresh on the configuration.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures

Namespace StockTake.List
Public Class BusinessLogic

#Region "Properties"

   ''' <summary>
   ''' Set once in the constructor and used by every handler here for fields, data binding and
   ''' screen flags.
   ''' </summary>
   Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructor"

   Public Sub New(config As Configuration)
      _cfg = config
   End Sub
#End Region

#Region "Control Events"

   ''' <summary>
   ''' Opens the stock-take editor as a dialog, seeded with the location currently selected in the
   ''' location filter, and acts on the result after the dialog closes.
   ''' </summary>
   Public Sub ADDSTOCKTAKEBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
         Dim r = App.MainForm.OpenDialog(
            GetType(QUAVIRA.Main.Screens.StockTake.Editor.Configuration),
            New QUAVIRA.Main.Screens.StockTake.Editor.SpawnParameters With {
               .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue
            })
         ' The list reloads when the dialog was not cancelled, and also after a cancel if the
         ' result reports row version validation.
         If Not r.Result = DialogResult.Cancel OrElse r.HasRowVersionValidation Then
            _cfg.Refresh()
         End If

         ' After a cancel, focus returns to the first filter. A cancel that carries row version
         ' validation both refreshes the list and refocuses the filter.
         If r.Result = DialogResult.Cancel Then
            _cfg.SelectFirstFilter()
         End If

      End With
   End Sub

   ''' <summary>
   ''' F4 highlights the filter panel button that applies to the panel's current state. Alt+F and
   ''' Alt+L run filter and clear only when the user has ALLOW permission on those buttons. Errors
   ''' close the screen through SetAbortAndClose.
   ''' </summary>
   Public Sub KeyDown(e As KeyEventArgs)
      Try
         With _cfg
				'Prevent change text size dialog to show up twice when F11 is pressed
				If e.KeyCode = Keys.F11 Then Exit Sub
				If e.Alt And e.KeyCode = Keys.C Then Exit Sub

            If e.KeyCode = Keys.F4 Then
               ' A zero-width expanded filter column means the panel is collapsed, so the expand
               ' button is highlighted. Any other width highlights the collapse button.
               If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                  _cfg.Fields.FilterPanelExpandButton.Highlight()
               Else
                  _cfg.Fields.FilterPanelCollapseButton.Highlight()
               End If

               Exit Sub
            ElseIf e.Alt And e.KeyCode = Keys.F Then
               ' Each shortcut honours the same permission as its button, so a button without
               ' ALLOW is ignored silently. Focus moves to the button before its click handler
               ' runs, with Nothing passed as sender and arguments.
               If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.ALLOW Then
                  .Fields.FilterPanelFilterButton.Select()
                  .BusinessLogic.FilterButton_Click(Nothing, Nothing)
               End If
               Exit Sub
            ElseIf e.Alt And e.KeyCode = Keys.L Then
               If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.ALLOW Then
                  .Fields.FilterPanelClearButton.Select()
                  .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
               End If
               Exit Sub
            End If
         End With
      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, , ex)
      Finally
         ' This runs whether or not an exception was caught, so an abort flag set by either catch
         ' block leads to the critical-error path.
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Runs when the grid tab is selected. It initialises the grid on the first visit only and then
   ''' reloads data when that is needed.
   ''' </summary>
   Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      'Initialise grid when user selects the tab
      If Not _cfg.Fields.Grid.IsInitialised Then
         _cfg.Fields.Grid.Initialise()
      End If

      'Populate grid data when tab is selected, the grid is initialised & either the grid data is invalid or the grid is dirty
      If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso
         Grid_DATA.IsValid) Then
         ' The grid reloads unless all three hold: the screen is initialised, the grid is not
         ' dirty and the cached data is valid. For example, a visit before the screen finishes
         ' initialising always reloads.
         _cfg.DataBinder.Refresh_Grid()
         _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.ALLOW
      End If
   End Sub

   ''' <summary>
   ''' Handles grid buttons by name, and only GRID_EDITSTOCKTAKEBUTTON does anything. For a row with
   ''' no StocktakeID the click is ignored. Otherwise the details screen opens as a screen rather
   ''' than a dialog, so this list is not refreshed here.
   ''' </summary>
   Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
         Select Case buttonName
            Case "GRID_EDITSTOCKTAKEBUTTON"
               If row.Value(Fields.Grid_Columns.StocktakeID) Is Nothing Then
               Else

                  App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.StockTake.Details.Configuration),
                     New QUAVIRA.Main.Screens.StockTake.Details.SpawnParameters With {
                        .StocktakeID = CType(row.Value(Fields.Grid_Columns.StocktakeID), System.Nullable(Of Integer))}
                     )
               End If

         End Select
      End With
   End Sub

   ''' <summary>
   ''' A double-click stands in for the edit button when that button is allowed, or when it is shown
   ''' and is neither a data action nor modal. In every other case the double-click does nothing.
   ''' </summary>
   Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
         If Fields.Grid_Columns.EditStockTakeButton.ControlPermissions.CurrentPermissionType = PermissionType.ALLOW _
               OrElse (Fields.Grid_Columns.EditStockTakeButton.ControlPermissions.CurrentPermissionType = PermissionType.SHOW _
               AndAlso Not Fields.Grid_Columns.EditStockTakeButton.IsDataAction _
               AndAlso Not Fields.Grid_Columns.EditStockTakeButton.ControlPermissions.IsModal) Then
            Grid_ButtonClick(sender, "GRID_EDITSTOCKTAKEBUTTON", row)
         End If
      End With
   End Sub

   ''' <summary>
   ''' Validation messages are collected in a list and joined with new lines into one message box.
   ''' At present the only check is that From Date is not after To Date.
   ''' </summary>
   Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
         Dim validation = New List(Of String)
         If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
            validation.Add("'From Date' cannot be after 'To Date'")
         End If

         If validation.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, validation))
			Else
				' Dropping the cache forces fresh data. The flag is set before Refresh, so it is
				' already true when the refresh runs.
				Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()
         End If


      End With
   End Sub

   ''' <summary>
   ''' Resets the filters to their defaults: no location, no dates and the unconfirmed box ticked.
   ''' The spawn parameters are replaced with a new instance, so values passed when the screen
   ''' opened no longer apply.
   ''' </summary>
   Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
         Grid_DATA.CacheItem = Nothing

         _cfg.SpawnParameters = New SpawnParameters

         .LocationIDFilterComboBox.SelectedValue = Nothing

         .DateFromFilterDatePicker.Value = Nothing
         .DateToFilterDatePicker.Value = Nothing

         .IsUnconfirmedFilterCheckBox.IsChecked = True


         ' Unlike FilterButton_Click, the refresh after clearing runs with IsFilterButtonClicked
         ' set to False.
         _cfg.IsFilterButtonClicked = False
         _cfg.Refresh()
      End With
   End Sub

   ''' <summary>
   ''' After the panel collapses, focus moves forward starting from the first child of the content
   ''' panel.
   ''' </summary>
   Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

      _cfg.SelectNextControl(
            DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(
               CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
   End Sub

   ''' <summary>
   ''' After the panel expands, focus goes to the first filter so keyboard input continues there.
   ''' </summary>
   Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

      _cfg.SelectFirstFilter()
   End Sub

   ''' <summary>
   ''' The four filter change handlers share this pattern. The filter button is enabled only while
   ''' DataBinder.Filters_IsValid holds, and the cached grid data is always dropped. After
   ''' initialisation, the content is hidden and IsFilterButtonClicked is cleared, so shown results
   ''' never lag behind changed filters. The IsInitialised guard keeps changes made during screen
   ''' setup from hiding the content.
   ''' </summary>
   Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
         With _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
            Else
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.MODAL_DISABLED
            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
               _cfg.IsFilterButtonClicked = False
               _cfg.SetContentPanelVisibility(False)
            End If
         End With
      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, , ex)
      Finally
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Same steps as the location handler, triggered by the From Date picker.
   ''' </summary>
   Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
         With _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
            Else
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.MODAL_DISABLED
            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
               _cfg.IsFilterButtonClicked = False
               _cfg.SetContentPanelVisibility(False)
            End If
         End With
      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, , ex)
      Finally
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Same steps as the location handler, triggered by the To Date picker.
   ''' </summary>
   Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
         With _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
            Else
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.MODAL_DISABLED
            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
               _cfg.IsFilterButtonClicked = False
               _cfg.SetContentPanelVisibility(False)
            End If
         End With
      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, , ex)
      Finally
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Same steps as the location handler, triggered by the unconfirmed check box.
   ''' </summary>
   Public Sub IsUnconfirmedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
         With _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
            Else
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.MODAL_DISABLED
            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
               _cfg.IsFilterButtonClicked = False
               _cfg.SetContentPanelVisibility(False)
            End If
         End With
      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
         _cfg.SetAbortAndClose(ErrorTypes.APPLICATION_ERROR, , ex)
      Finally
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try
   End Sub

   ''' <summary>
   ''' When focus leaves the picker, a date outside MinValue to MaxValue is reported, with the bound
   ''' shown as dd/MM/yyyy, and is then cleared.
   ''' </summary>
   Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
      With _cfg.Fields
         If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
            MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}",
               .DateFromFilterDatePicker.MinValue))
            .DateFromFilterDatePicker.Value = Nothing
         End If
         ' Because this check tests for Nothing again, a value already cleared by the lower-bound
         ' check is not reported a second time.
         If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
            MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}",
               .DateFromFilterDatePicker.MaxValue))
            .DateFromFilterDatePicker.Value = Nothing
         End If
      End With
   End Sub

   ''' <summary>
   ''' Applies the same bound checks to To Date when focus leaves its picker, clearing an
   ''' out-of-range value after the message.
   ''' </summary>
   Public Sub DateToFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
      With _cfg.Fields
         If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
            MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}",
               .DateToFilterDatePicker.MinValue))
            .DateToFilterDatePicker.Value = Nothing
         End If
         If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
            MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}",
               .DateToFilterDatePicker.MaxValue))
            .DateToFilterDatePicker.Value = Nothing
         End If
      End With
   End Sub

#End Region

End Class
End Namespace
