' Handles the product selection list screen's user events. These cover opening the details and
' price screens, keyboard shortcuts, and the filter panel's buttons and inputs. Every handler
' works through the Configuration given to the constructor, sharing its Fields, DataBinder and the
' IsInitialised and IsFilterButtonClicked flags. Editing a filter drops the cached grid data,
' marks the filter as not applied and hides the content panel. Applying the filter sets
' IsFilterButtonClicked and calls Configuration.Refresh, which calls back into
' RefreshGrids_MainTab to reload the grid. Several handlers turn any exception into
' SetAbortAndClose and then report a critical screen error.
Imports CloudStreet.WinForms.Helpers.Grids
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Functions
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Structures

Namespace ProductSelection.List
Public Class BusinessLogic

  ''' <summary>
  ''' Route to every piece of shared screen state: fields, data binder, flags, and refresh and focus
  ''' helpers.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub


  ''' <summary>
  ''' Opens the details screen with fresh spawn parameters, so no ProductID is set and the screen
  ''' starts with no existing selection loaded.
  ''' </summary>
  Public Sub ADDPRODUCTSELECTIONBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.ProductSelection.Details.Configuration),
                              New QUAVIRA.Main.Screens.ProductSelection.Details.SpawnParameters, False)
    End With
  End Sub


  ''' <summary>
  ''' F11 and Alt+C fall into empty branches, so nothing else matches them. F4 points at whichever
  ''' filter panel button applies. Alt+F and Alt+L run the filter or clear action only when that
  ''' button's current permission is Active, so the keyboard cannot reach an action the button
  ''' itself blocks.
  ''' </summary>
  Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
    Try
      With _cfg

        If e.KeyCode = Keys.F11 Then
          ' ignore this
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' ignore this
        ElseIf e.KeyCode = Keys.F4 Then
          ' A zero-width expanded filter column is taken as the collapsed state, so the expand
          ' button is highlighted; any other width highlights collapse.
          If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL)).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If

        ElseIf e.Alt And e.KeyCode = Keys.F Then
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Active Then
            ' Focus moves to the button before its handler is called directly, with no sender or
            ' event arguments.
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If

        ElseIf e.Alt And e.KeyCode = Keys.L Then
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Active Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If

        End If

      End With
    Catch issue As ScreenDataException
      ' A ScreenDataException passes its own error type, parameter text and user message through;
      ' any other exception is recorded as error type 19 with the exception object.
      _cfg.SetAbortAndClose(issue.ErrorType, issue.Message, Nothing, issue.ParameterText, issue.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Reports the critical error whenever the abort flag is set after the handler, whether this
      ' call or an earlier one raised it.
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub


  ''' <summary>
  ''' Initialises the grid on first use only. Data is reloaded only when the screen is not yet
  ''' initialised, the grid is dirty or the cached grid data is invalid; otherwise the current rows
  ''' stay. Configuration.Refresh calls this when the Main tab is selected and content is showing.
  ''' </summary>
  Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Active
    End If
  End Sub

  ''' <summary>
  ''' Dispatches on the grid button's name string; any other name does nothing. A row whose
  ''' ProductID cell is Nothing exits early, otherwise the ID is cast to Nullable(Of Integer) and
  ''' passed to the opened screen.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "GRID_VIEWPRODUCTPRICEBUTTON"
          If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
          App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.ProductPrice.List.Configuration),
                                  New QUAVIRA.Main.Screens.ProductPrice.List.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), System.Nullable(Of Integer))}, False)
        Case "GRID_EDITPRODUCTSELECTIONBUTTON"
          If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub
          App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.ProductSelection.Details.Configuration),
                                  New QUAVIRA.Main.Screens.ProductSelection.Details.SpawnParameters With {.ProductID = CType(row.Value(Fields.Grid_Columns.ProductID), System.Nullable(Of Integer))}, False)
      End Select
    End With
  End Sub


  ''' <summary>
  ''' Treats a double-click as the edit button. It fires when the edit column is Active, or when it
  ''' is View and is neither a data action nor modal. AndAlso binds tighter than OrElse, so the two
  ''' extra checks apply only to the View case.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
    With _cfg.Fields
      If Fields.Grid_Columns.EDITPRODUCTSELECTIONBUTTON.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Active OrElse
         Fields.Grid_Columns.EDITPRODUCTSELECTIONBUTTON.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.View AndAlso
         Not Fields.Grid_Columns.EDITPRODUCTSELECTIONBUTTON.IsDataAction AndAlso
         Not Fields.Grid_Columns.EDITPRODUCTSELECTIONBUTTON.ControlPermissions.IsModal Then
        Grid_ButtonClick(sender, "GRID_EDITPRODUCTSELECTIONBUTTON", row)
      End If
    End With
  End Sub


  ''' <summary>
  ''' Drops the cached grid data and marks the filter as applied. When the filters are valid,
  ''' Refresh then shows the content panel and reloads the grid.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub


  ''' <summary>
  ''' Restores the default filters: new spawn parameters, empty search text, no child product, and
  ''' IsActive checked. Assigning Nothing to the Boolean IsFilterButtonClicked stores False, so the
  ''' following Refresh keeps the content panel hidden until the filter is applied again.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing
      _cfg.SpawnParameters = New SpawnParameters
      .DBSearchTextFilterTextBox.Value = Nothing
      .ChildProductID = Nothing : .ChildProductIDFilterSelector.Value = Nothing
      .IsActiveFilterCheckBox.IsChecked = True
      _cfg.IsFilterButtonClicked = Nothing
      _cfg.Refresh()
    End With
  End Sub


  ''' <summary>
  ''' After collapsing, focus moves forward from the first child of the content panel. That panel
  ''' must be a TableLayoutPanel with at least one control, or the cast or index throws.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Opens the product selector as a dialog. Any result other than Cancel stores the chosen
  ''' ProductID in Fields.ChildProductID and shows the product's full name in the selector; the ID,
  ''' not the text, is the filter value.
  ''' </summary>
  Public Sub ChildProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim getScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration),
                                                    New QUAVIRA.Main.Screens.Product.Selector.SpawnParameters With {.ProductID = Nothing})
      If getScreenResult.Result <> Windows.Forms.DialogResult.Cancel Then
        .ChildProductID = CType(getScreenResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
        .ChildProductIDFilterSelector.Value = CType(getScreenResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName
      End If
    End With
  End Sub

  ''' <summary>
  ''' Runs on every edit of the search text. The filter button stays Active only while
  ''' DataBinder.Filters_IsValid passes. Once the screen is initialised, the edit also un-applies
  ''' the filter and hides the content panel, so results never sit beside filters they no longer
  ''' match. During setup, visibility is left alone.
  ''' </summary>
  Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Active
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Off
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch issue As ScreenDataException
      _cfg.SetAbortAndClose(issue.ErrorType, issue.Message, Nothing, issue.ParameterText, issue.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search text handler, triggered when the child product selector's text
  ''' changes.
  ''' </summary>
  Public Sub ChildProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Active
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Off
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch issue As ScreenDataException
      _cfg.SetAbortAndClose(issue.ErrorType, issue.Message, Nothing, issue.ParameterText, issue.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as the search text handler, triggered when the IsActive checkbox toggles.
  ''' </summary>
  Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Active
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Off
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch issue As ScreenDataException
      _cfg.SetAbortAndClose(issue.ErrorType, issue.Message, Nothing, issue.ParameterText, issue.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub


End Class
End Namespace
