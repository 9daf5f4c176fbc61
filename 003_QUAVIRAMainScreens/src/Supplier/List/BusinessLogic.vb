' Handles events on the supplier list screen: the filter panel, the results grid, keyboard
' shortcuts and the Excel export. Every handler works through the shared Configuration `_cfg`.
' Changing any filter clears `Grid_DATA.CacheItem`, hides the content panel once the screen is
' initialised, and calls RefreshState. RefreshState rebuilds CurrentState from that cache and
' enables or disables the export button to match. The filter and clear buttons also empty the
' cache, but then call `_cfg.Refresh`, after which RefreshGrids_GridTab reloads the grid when it
' is stale.
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports.Supplier.Excel
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Supplier.Details

Namespace Supplier.List
Public Class BusinessLogic

#Region "Data Members"

  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Assigned only through its backing field in RefreshState, so it is Nothing until RefreshState
  ''' has run once.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State

#End Region ' Data Members

#Region "Constructor"

  Public Sub New( config As Configuration )
    _cfg = config
  End Sub

#End Region ' Constructor

#Region "Form"

  Friend Sub TabChanged(sender As Object, e As EventArgs)
    _cfg.Refresh()
  End Sub


  ''' <summary>
  ''' Opens the details screen with empty SpawnParameters, so no SupplierID is passed, unlike the
  ''' grid's edit button.
  ''' </summary>
  Public Sub ADDSUPPLIERBUTTON_Click(sender as Object,e as System.EventArgs)
    With _cfg.Fields
      App.MainForm.OpenScreen(GetType(Details.Configuration), _
                                  New Details.SpawnParameters(), _
                                  False)
    
    End With
  End Sub

  Public Sub ExportToExcelButton_Click(sender As Object,e As System.EventArgs)
    With _cfg.Fields

      Try
        ' The report takes the filter values currently in the controls. Any filter edit empties
        ' the cache, and RefreshState then disables this button, so an export can only run with
        ' the filters the grid was loaded with.
        Dim reportHelper As New ReportHelper( _
                                 New Report( .DBSearchTextFilterTextBox.Value _
                                           , .SupplierTypeIDFilterComboBox.SelectedValue _
                                           , .CurrencyIDFilterComboBox.SelectedValue _
                                           , .IsActiveFilterCheckBox.IsChecked))

        ' OpenAsExcel reports failure by returning False and leaves the reason in ErrorMessage
        ' rather than throwing.
        If Not reportHelper.OpenAsExcel() Then MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)

      Catch ex As CacheItemException
        ' A CacheItemException supplies its own user-facing text, which is shown instead of the
        ' raw exception message.
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.UserErrorMessage)
      Catch ex As Exception
        ' Other exceptions are logged and their message is shown.
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
      End Try

    End With
  End Sub


  Public Sub KeyDown(e As KeyEventArgs)

    Try

      With _cfg

        ' F11 and Alt+C are deliberately passed over here with no action.
        If e.KeyCode = Keys.F11 Then Exit Sub
        If e.Alt And e.KeyCode = Keys.C Then Exit Sub

        If e.KeyCode = Keys.F4 Then
          ' A width of 0 for the expanded filter column means the panel is collapsed, so the
          ' expand button is highlighted; otherwise the collapse button is.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel( CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        End If


        If e.Alt And e.KeyCode = Keys.F Then
          ' Not binds looser than <>, so this reads as "permission equals Enabled"; a disabled
          ' filter button makes Alt+F do nothing.
          If Not .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            ' FilterButton_Click ignores its sender and arguments, so passing Nothing is harmless.
            .BusinessLogic.FilterButton_Click( Nothing, Nothing)
          End If
          Exit Sub
        End If

        If e.Alt And e.KeyCode = Keys.L Then
          If Not .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click( Nothing, Nothing)
          End If
          Exit Sub
        End If

      End With

    Catch ex As ScreenDataException
      ' The exception's error type, parameter text and user message are passed on so the abort
      ' carries the screen-specific detail.
      _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      ' Any other exception is recorded with the fixed code 19 together with the exception itself.
      _cfg.SetAbortAndClose(19, _
                            Nothing, ex)

    Finally
      ' Runs whether or not this call threw, so an abort flag already set elsewhere also ends in
      ' the critical-error path.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub


#End Region ' Form

#Region "Tab Pages"

  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

    With _cfg
      ' The grid is initialised lazily, once, on the first refresh of this tab.
      If Not .Fields.Grid.IsInitialised Then
        .Fields.Grid.Initialise()
      End If

      ' The grid reloads unless all three hold: the screen is initialised, the grid is not dirty,
      ' and Grid_DATA is valid. For example, an initialised screen with a clean grid and valid
      ' data skips the reload.
      If Not (.IsInitialised AndAlso _
              Not .Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then

        .DataBinder.Refresh_Grid

        ' After a reload the grid's dependency permission is set to Enabled.
        .Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      End If

    End With

  End Sub


  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row as GridRow)

    With _cfg.Fields

      ' Only the edit button is acted on; any other button name falls through and does nothing.
      Select Case buttonName

        Case "GRID_EDITSUPPLIERBUTTON"

          ' Rows without a SupplierID, such as an empty row, return before any screen is opened.
          If row.Value(Fields.Grid_Columns.SupplierID) Is Nothing Then Exit Sub

          App.MainForm.OpenScreen(GetType(Details.Configuration),
                                  New Details.SpawnParameters() With {.SupplierID = row.Value(Fields.Grid_Columns.SupplierID)},
                                  False)

      End Select

    End With

  End Sub


  Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

    With _cfg.Fields

      ' A double-click acts as the edit button only when that button is Enabled, or when it is
      ' EnabledIfDependency, not a data action and not modal.
      If Fields.Grid_Columns.EditSupplierButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
         OrElse (Fields.Grid_Columns.EditSupplierButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.EnabledIfDependency AndAlso _
                 Not Fields.Grid_Columns.EditSupplierButton.IsDataAction AndAlso _
                 Not  Fields.Grid_Columns.EditSupplierButton.ControlPermissions.IsModal) Then

        Grid_ButtonClick(sender, "GRID_EDITSUPPLIERBUTTON", row)

      End If

    End With

  End Sub

#End Region ' Tab Pages

#Region "Controls"

  Public Sub FilterButton_Click( sender As Object _
                               , e As EventArgs)

    With _cfg.Fields

      ' Emptying the cache and setting IsFilterButtonClicked before Refresh make the refresh treat
      ' the grid as needing fresh data for the current filters.
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True

      _cfg.Refresh()

    End With

  End Sub

  Public Sub ClearFilterButton_Click( sender As Object _
                                    , e As EventArgs)

    With _cfg.Fields

      Grid_DATA.CacheItem = Nothing
      ' Replacing SpawnParameters drops any values the screen was opened with, so they stop
      ' applying after a clear.
      _cfg.SpawnParameters = New SpawnParameters()

      .DBSearchTextFilterTextBox.Value = Nothing


      .SupplierTypeIDFilterComboBox.SelectedValue = Nothing


      .CurrencyIDFilterComboBox.SelectedValue = Nothing


      ' The default filter state keeps the active-only box checked rather than cleared.
      .IsActiveFilterCheckBox.IsChecked = True


      ' The flag is reset before Refresh, unlike FilterButton_Click, which sets it to True.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()

    End With

  End Sub

  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' Moves focus forward from the content panel's first child control once the filter panel is
    ' collapsed.
    _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)

  End Sub
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()

  End Sub


  Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)


    Try
      With _cfg.Fields

        ' The filter button's modal permission follows the validity of all the filters, so invalid
        ' input disables it on each keystroke.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        ' Before initialisation, during the first load, the content panel and the clicked flag are
        ' left alone; afterwards old results are hidden until the filter is applied again.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        ' The cache is empty by this point, so RefreshState disables the export button.
        RefreshState()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(19, _
                            Nothing, ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub


  ''' <summary>
  ''' Follows the same steps as the search-text handler, for a change of supplier type.
  ''' </summary>
  Public Sub SupplierTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)



    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        RefreshState()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(19, _
                            Nothing, ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub
  ''' <summary>
  ''' Follows the same steps as the search-text handler, for a change of currency.
  ''' </summary>
  Public Sub CurrencyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)



    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        RefreshState()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(19, _
                            Nothing, ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub


  ''' <summary>
  ''' Follows the same steps as the search-text handler, for a toggle of the active-only box.
  ''' </summary>
  Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)



    Try
      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        RefreshState()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(19, _
                            Nothing, ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub


#End Region ' Controls

#Region "State"

  Protected Function GetState() As State

    With _cfg.Fields

      ' HasNoGridData is True when there is no cache item or its data is empty. OrElse keeps
      ' `.Data` from being read when the cache item is Nothing.
      Return New State(Grid_DATA.CacheItem Is Nothing OrElse _
                       GeneralHelpers.IsEmpty( Grid_DATA.CacheItem.Data))

    End With

  End Function ' GetState


  ''' <summary>
  ''' Each pass resets the controls' state permissions, sets Disabled on export only when there is
  ''' no grid data, and applies the result last, so the controls show the combined permission.
  ''' </summary>
  Public Sub RefreshState()

    Try
      With _cfg.Fields

        _CurrentState = GetState()

        ' The grid tab is reset and re-applied with no state rule of its own, so only its other
        ' permission sources decide its state.
        .GridTab.ControlPermissions.ResetState()

        .ExportToExcelButton.ControlPermissions.ResetState()

        If _CurrentState.HasNoGridData Then
          .ExportToExcelButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If


        ' Apply changes

        .ExportToExcelButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(19, _
                            Nothing, ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub ' RefreshState


#End Region

End Class
End Namespace
