' Handles user actions on the client price group list screen: adding, editing and deleting groups
' from the grid, opening a client's details, applying or clearing the filter panel, and keyboard
' shortcuts. Every handler works through the Configuration held in _cfg, which owns the fields,
' the data binder and the refresh logic. Many actions end with _cfg.Refresh so the grid reloads
' under the current filters. Changing a filter value drops the cached grid data, enables or
' disables the filter button by filter validity, and hides the content panel until the filter is
' applied again. Errors in the keyboard and filter-change handlers are routed into the
' configuration's abort-and-close state and reported as a critical screen error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Common
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ClientPriceGroup.List
  Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration given to the constructor; every handler reads fields, the data binder
    ''' and screen flags through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New (config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the editor with empty spawn parameters, which means a new group. The list is refreshed
    ''' when the dialog ends with anything but Cancel, or when a row-version validation happened
    ''' even on Cancel. On Cancel, focus goes back to the first filter.
    ''' </summary>
    Public Sub ADDCLIENTPRICEGROUPBUTTON_Click (sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim screenResult = App.MainForm.OpenDialog(
            GetType (Editor.Configuration),
            New Editor.SpawnParameters)
        If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
          _cfg.Refresh ()
        End If
        If screenResult.Result = DialogResult.Cancel Then
          _cfg.SelectFirstFilter ()
        End If
      End With
    End Sub

    ''' <summary>
    ''' F11 and Alt+C return here without any action. F4 highlights the expand button when the
    ''' expanded filter panel's column width is 0 (panel collapsed), and the collapse button
    ''' otherwise. Alt+F and Alt+L select and run the filter or clear button, but only when that
    ''' button's current permission is Full.
    ''' </summary>
    Public Sub KeyDown (e As KeyEventArgs)
      Try
        With _cfg

          If e.KeyCode = Keys.F11 Then Exit Sub

          If e.Alt And e.KeyCode = Keys.C Then Exit Sub

          If e.KeyCode = Keys.F4 Then
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel (CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight ()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight ()
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.F Then
            If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
              _cfg.Fields.FilterPanelFilterButton.Select ()
              _cfg.BusinessLogic.FilterButton_Click (sender:=Nothing, e:=Nothing)
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.L Then
            If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
              _cfg.Fields.FilterPanelClearButton.Select ()
              _cfg.BusinessLogic.ClearFilterButton_Click (sender:=Nothing, e:=Nothing)
            End If
            Exit Sub
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose (ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose (ex:=ex)
      Finally
        ' Runs after either Catch has set the abort state, so the failure is reported once that
        ' state is in place.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError (cfg:=_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' The grid is initialised lazily on first use. It is reloaded unless the screen is
    ''' initialised, the grid is clean and the cached grid data is valid. On the first Refresh,
    ''' IsInitialised is still False because ShowScreen sets it afterwards, so the grid always loads
    ''' then.
    ''' </summary>
    Public Sub RefreshGrids_GridTab (sender As Object, e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise ()

      If Not (_cfg.IsInitialised AndAlso
              Not _cfg.Fields.Grid.IsDirty) OrElse
          Not Grid_DATA.IsValid Then

        ' After a reload, the grid's dependency permission is set to Full.
        _cfg.DataBinder.Refresh_Grid ()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
      End If

    End Sub

    ''' <summary>
    ''' Dispatches on the grid button's name string; a name not listed here does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick (sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_DELETECLIENTPRICEGROUPBUTTON"
            _cfg.BusinessLogic.Grid_DeleteClientPriceGroup (row:=row)
          Case "GRID_EDITCLIENTPRICEGROUPBUTTON"
            ' Rows with no ClientPriceGroupID are ignored, so the editor is never opened without a
            ' group to edit.
            If row.Value (Fields.Grid_Columns.ClientPriceGroupID) Is Nothing Then Exit Sub
            Dim screenResult = App.MainForm.OpenDialog(
                GetType (Editor.Configuration),
                New Editor.SpawnParameters With {
                  .ClientPriceGroupID = row.Value (Fields.Grid_Columns.ClientPriceGroupID)
                })

            ' Uses the same refresh rule as adding, but Cancel does not move focus back to the
            ' filters.
            If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
              _cfg.Refresh ()
            End If

          Case "GRID_EDITCLIENTBUTTON"
            If row.Value (Fields.Grid_Columns.Child.ClientID) Is Nothing Then Exit Sub
            ' Opened with OpenScreen rather than OpenDialog, so no result is checked and the list
            ' is not refreshed afterwards.
            App.MainForm.OpenScreen(
                GetType (Client.Details.Configuration),
                New Client.Details.SpawnParameters With {
                    .ClientID = row.Value (Fields.Grid_Columns.Child.ClientID)
                }, False)
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Mirrors the edit button's permission. AndAlso binds tighter than OrElse, so the test is
    ''' Full, or else Limited and the button is neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick (sender As Object, row As GridRow)
      With _cfg.Fields
        If Fields.Grid_Columns.EditClientPriceGroupButton.ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse
            Fields.Grid_Columns.EditClientPriceGroupButton.ControlPermissions.CurrentPermissionType = PermissionType.Limited AndAlso
            Not Fields.Grid_Columns.EditClientPriceGroupButton.IsDataAction AndAlso
            Not Fields.Grid_Columns.EditClientPriceGroupButton.ControlPermissions.IsModal Then
          Grid_ButtonClick (sender, "GRID_EDITCLIENTPRICEGROUPBUTTON", row)
        End If
      End With
    End Sub

    Public Sub FilterButton_Click (sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Dropping the cached grid data makes RefreshGrids_GridTab reload from the data layer.
        Grid_DATA.CacheItem = Nothing
        ' Marks the filter as applied; Refresh shows content only when this is True and the
        ' filters are valid.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh ()
      End With
    End Sub

    ''' <summary>
    ''' Resets spawn parameters, empties both filter inputs and the stored ClientID, and clears the
    ''' applied flag. The following Refresh therefore keeps the content hidden until Filter is
    ''' pressed again.
    ''' </summary>
    Public Sub ClearFilterButton_Click (sender As Object, e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters ()
        .ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
        .ClientID = Nothing
        .ClientIDFilterSelector.Value = Nothing
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh ()
      End With
    End Sub

    Public Sub CollapseFilterButton_Click (sender As Object, e As EventArgs)
      App.MainForm.CollapseFilterPanel (isContentShowing:=_cfg.IsContentShowing)
      ' After collapsing, focus moves to the next tab stop after the first control of the content
      ' panel, wrapping if needed.
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById (CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0))
    End Sub

    Public Sub ExpandFilterButton_Click (sender As Object, e As EventArgs)
      App.MainForm.ExpandFilterPanel (isContentShowing:=_cfg.IsContentShowing)
      _cfg.SelectFirstFilter ()
    End Sub

    ''' <summary>
    ''' Opens the client selector with no client preselected. On any result but Cancel, the chosen
    ''' ClientID is stored in the fields and the client's name is shown in the selector.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click (sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim screenResult = App.MainForm.OpenDialog(
            GetType (Client.Selector.Configuration),
            New Client.Selector.SpawnParameters With {
                .ClientID = Nothing
            })

        If screenResult.Result <> DialogResult.Cancel Then
          .ClientID = CType(screenResult.Fields, Client.Selector.Fields).ClientID
          .ClientIDFilterSelector.Value = CType(screenResult.Fields, Client.Selector.Fields).ClientName
        End If
      End With
    End Sub

    ''' <summary>
    ''' Enables the filter button only while the filters are valid, and drops the cached grid data.
    ''' Once the screen is initialised it clears the applied flag and hides the content, so results
    ''' for the old filter are not left on screen. During the initial load both are left as they
    ''' are.
    ''' </summary>
    Public Sub ClientPriceGroupIDFilterComboBox_SelectedValueChanged (sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Only
          End If
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility (False)
          End If

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose (ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose (ex:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError (cfg:=_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same handling as the combo box change, triggered by text changes in the client selector.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged (sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read_Only
          End If
          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility (False)
          End If

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose (ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose (ex:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError (cfg:=_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation; answering No returns False with nothing deleted. Otherwise it deletes
    ''' the row's group through the data layer and returns whether that succeeded. The list is
    ''' refreshed after a failed delete as well as after a successful one.
    ''' </summary>
    Friend Function Grid_DeleteClientPriceGroup (row As GridRow) As Boolean
      With _cfg.Fields
        Dim message As String = "Are you sure you want to delete this Exception Group. All associated Group Prices will be deleted, but any Exception Prices for members of the Group retained."
        If Not String.IsNullOrEmpty (message) AndAlso MessageBoxHelper.ShowYesNo (
           message:=message) = DialogResult.No Then

          Return False
        End If
        Dim procResult As Common.DAL.Framework.ProcResult
        Dim success = True

        procResult = RENNONOR.DataLayer.ClientPriceGroup.Delete _
        (
            ClientPriceGroupID:=row.Value (Fields.Grid_Columns.ClientPriceGroupID)
        )

        If Not procResult.Success Then
          success = False
          ' Only failures that are not validation failures are logged; validation failures are
          ' just shown to the user.
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError (procResult)
          MessageBoxHelper.ShowOK (
              procResult.UserErrorMessage ())
        End If

        _cfg.Refresh ()

        Return success
      End With
    End Function
  End Class
End Namespace
