' Handles the user actions of a client direct-debit list screen: editing and validating filters,
' keyboard shortcuts, loading the grid, opening a client's receipt balance from a row, and
' exporting the filtered data to Excel. Every handler works through the configuration object
' passed to the constructor, which holds the controls, the data binder and the screen flags.
' Editing any filter clears the cached grid data, hides the content panel once the screen is
' initialised, and calls RefreshState. As a result, export stays disabled until Filter is pressed
' and new data is loaded. Failures in the handlers either mark the screen for abort and close, or
' are logged and shown in a message box.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Base.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Structures

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports.ClientDirectDebit.Excel
Imports QUAVIRA.Common.Structures

Imports QUAVIRA.Main.Screens.ClientReceipt_Balance.Details

Namespace ClientDirectDebit.List
Public Class BusinessLogic

#Region " Screen Variables "

  ''' <summary>
  ''' Shared screen configuration used by every handler here: the controls in Fields, the
  ''' DataBinder, flags such as IsInitialised and IsFilterButtonClicked, and the abort-and-close
  ''' mechanism.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Lets other classes of the screen read the state computed by the most recent RefreshState call,
  ''' without being able to replace it.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property
  ''' <summary>
  ''' Replaced only in RefreshState, with the result of GetState.
  ''' </summary>
  Private _currentState As State

#End Region

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Exports using the current filter values rather than the rows shown in the grid, so a filter
  ''' that was changed but not yet applied is still used. The Report constructor takes the schedule
  ''' type, the date range and the four checkbox flags in this order.
  ''' </summary>
  Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With _cfg.Fields
      Try
        Dim reportHelper As New ReportHelper(New Report(.DirectDebitScheduleTypeIDFilterComboBox.SelectedValue _
        , .DateFromFilterDatePicker.Value _
        , .DateToFilterDatePicker.Value _
        , .IsWWAgencyFilterCheckBox.IsChecked.Value _
        , .IsNotWWAgencyFilterCheckBox.IsChecked.Value _
        , .IsNotCreditFilterCheckBox.IsChecked.Value _
        , .IsNotZeroFilterCheckBox.IsChecked.Value))

        ' OpenAsExcel reports failure through its return value and ErrorMessage rather than by
        ' throwing, so a False result needs its own message box.
        If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)

      Catch exCache As CacheItemException
        ' Cache failures carry a message meant for the user, which is shown instead of the raw
        ' exception text.
        Call MainForm.LogCustomMethodException(exCache, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "ExportReportButton_Click")

        Call MessageBoxHelper.ShowOK(exCache.UserErrorMessage, False)

      Catch ex As Exception
        Call MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "ExportReportButton_Click")
        ' Any other failure is logged, and its message is appended to a general sentence for the
        ' user.
        Call MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)

      End Try
    End With
  End Sub

#Region "Key Shortcuts"

  ''' <summary>
  ''' F11 and Alt+C are consumed here with no action. F4, Alt+F and Alt+L are handled. Any other key
  ''' falls through untouched.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F11 Then
          Return
        End If
        If e.Alt And e.KeyCode = Keys.C Then
          Return
        End If
        If e.KeyCode = Keys.F4 Then
          ' A filter panel column of width 0 means the panel is collapsed. F4 therefore highlights
          ' whichever button would toggle it: expand when collapsed, collapse otherwise.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(EXPANDED_FILTER_PANEL).Width = 0 Then
            Call _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            Call _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Return
        End If
        If e.Alt And e.KeyCode = Keys.F Then
          ' The shortcut runs the filter only when the Filter button is currently editable. A
          ' disabled Filter button, for example while the filters are invalid, therefore also
          ' blocks Alt+F.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.OpenForEdit Then
            .Fields.FilterPanelFilterButton.Select()
            Call .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Return
        End If
        If e.Alt And e.KeyCode = Keys.L Then
          ' Same rule for Alt+L and the Clear button.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.OpenForEdit Then
            .Fields.FilterPanelClearButton.Select()
            Call .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Return
        End If
      End With

    Catch exData As ScreenDataException
      ' A ScreenDataException passes its error type, message, parameter text and user message on;
      ' any other exception is recorded as a code exception.
      Call _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing _
                                        , exData.ParameterText, exData.UserErrorMessage, Nothing)

    Catch ex As Exception
      Call _cfg.SetAbortAndClose(ERRORTYPE.CODE_EXCEPTION, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      ' Runs whether or not an exception occurred, so an abort flag set at any point before this
      ' also leads to the critical-error handling.
      If _cfg.IsAbortAndClose Then _
        Call MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "KeyDown")

    End Try
  End Sub

#End Region

#Region " GRIDS "

  ''' <summary>
  ''' Initialises the grid on first use. It then reloads through the data binder only when the
  ''' screen is not yet initialised, the grid is dirty, or the cached grid data is no longer valid;
  ''' otherwise the existing rows are kept. After a reload, the grid's dependency permission is
  ''' opened for edit.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then Call _cfg.Fields.Grid.Initialise()

    If (Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
      Call _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.OpenForEdit
    End If
  End Sub

  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

    With _cfg.Fields
      ' Only the receipt balance button is recognised; any other button name is ignored.
      Select Case buttonName

        'EditClientReceipt/Balance
        Case "GRID_EDITCLIENTRECEIPT_BALANCEBUTTON"
          ' A row without a client ID opens nothing.
          If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then Return
          ' Opens the client receipt balance details screen for this row's client, passing the ID
          ' through its spawn parameters.
          App.MainForm.OpenScreen(GetType(ClientReceipt_Balance.Details.Configuration) _
                            , New ClientReceipt_Balance.Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ClientID)} _
                            , False)
      End Select
    End With

  End Sub

  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
    With _cfg.Fields

      ' A double-click acts like pressing the row's edit button. It does so only when that button
      ' is editable, or when it is view-only and is neither a data action nor modal. Example: with
      ' OpenForView permission and IsModal True, the double-click does nothing.
      If Fields.Grid_Columns.EditClientReceipt_BalanceButton.ControlPermissions.CurrentPermissionType = PermissionType.OpenForEdit OrElse (Fields.Grid_Columns.EditClientReceipt_BalanceButton.ControlPermissions.CurrentPermissionType = PermissionType.OpenForView AndAlso Fields.Grid_Columns.EditClientReceipt_BalanceButton.IsDataAction = False AndAlso Fields.Grid_Columns.EditClientReceipt_BalanceButton.ControlPermissions.IsModal = False) Then Call Grid_ButtonClick(sender, "GRID_EDITCLIENTRECEIPT_BALANCEBUTTON", row)

    End With
  End Sub

#End Region

#Region " FILTER EVENTS "

  ''' <summary>
  ''' Checks the date range before applying the filter. If Date From is one day after Date To, the
  ''' message is added and no reload happens.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With _cfg.Fields
      Dim message As New List(Of String)
      If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then message.Add("'Date From' cannot be after 'Date To'")

      ' All collected messages are shown together in one box, one per line.
      If message.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbNewLine, message), False)
      Else
        ' Clearing the cached data before Refresh means the previous result is not reused. Until
        ' new data arrives, GetState reports no grid data.
        Grid_DATA.CacheItem = Nothing

        ' Marks the filter as applied; the filter change handlers set this back to False.
        _cfg.IsFilterButtonClicked = True

        Call _cfg.Refresh()
      End If
    End With

  End Sub

  ''' <summary>
  ''' Restores the default filters: no schedule type, no dates, and only the not-WW-agency box
  ''' checked. The spawn parameters are replaced as well, so values the screen was opened with no
  ''' longer apply.
  ''' </summary>
  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing

      _cfg.SpawnParameters = New SpawnParameters

      .DirectDebitScheduleTypeIDFilterComboBox.SelectedValue = Nothing
      .DateFromFilterDatePicker.Value = Nothing
      .DateToFilterDatePicker.Value = Nothing
      .IsWWAgencyFilterCheckBox.IsChecked = False
      .IsNotWWAgencyFilterCheckBox.IsChecked = True
      .IsNotCreditFilterCheckBox.IsChecked = False
      .IsNotZeroFilterCheckBox.IsChecked = False

      ' Unlike the Filter button, clearing leaves the filter marked as not applied before the
      ' refresh.
      _cfg.IsFilterButtonClicked = False

      Call _cfg.Refresh()
    End With
  End Sub

  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Collapses the filter panel, then moves focus starting from the first control of the content
    ' panel so that focus does not remain in the collapsed panel.
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing())

    ' Set the focus back to the Content Panel
    _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Expands the filter panel and puts focus on the first filter control.
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing())

    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Every filter change handler follows the same steps. The Filter button is enabled only while
  ''' the data binder reports valid filters, and the cached grid data is dropped. Once the screen is
  ''' initialised, the filter is also marked unapplied and the content panel hidden, so results for
  ''' old filters are not shown beside new ones. RefreshState then disables export because the cache
  ''' is empty.
  ''' </summary>
  Public Sub DirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OpenForEdit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        ' During initial setup, the content panel and the filter flag are left alone; only the
        ' cache is cleared.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False

          Call _cfg.SetContentPanelVisibility(False)
        End If

        Call RefreshState()
      End With

    Catch exData As ScreenDataException
      Call _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing _
                                        , exData.ParameterText, exData.UserErrorMessage, Nothing)

    Catch ex As Exception
      Call _cfg.SetAbortAndClose(ERRORTYPE.CODE_EXCEPTION, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then _
        Call MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "DirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged")
    End Try

  End Sub
  ''' <summary>
  ''' Same steps as the schedule type handler, for Date From.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OpenForEdit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False

          Call _cfg.SetContentPanelVisibility(False)
        End If

        Call RefreshState()
      End With

    Catch exData As ScreenDataException
      Call _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing _
                                        , exData.ParameterText, exData.UserErrorMessage, Nothing)

    Catch ex As Exception
      Call _cfg.SetAbortAndClose(ERRORTYPE.CODE_EXCEPTION, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then _
        Call MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Same steps, for Date To.
  ''' </summary>
  Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OpenForEdit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False

          Call _cfg.SetContentPanelVisibility(False)
        End If

        Call RefreshState()
      End With

    Catch exData As ScreenDataException
      Call _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing _
                                        , exData.ParameterText, exData.UserErrorMessage, Nothing)

    Catch ex As Exception
      Call _cfg.SetAbortAndClose(ERRORTYPE.CODE_EXCEPTION, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then _
        Call MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
    End Try
  End Sub
  ''' <summary>
  ''' Same steps, for the not-credit checkbox.
  ''' </summary>
  Public Sub IsNotCreditFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OpenForEdit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False

          Call _cfg.SetContentPanelVisibility(False)
        End If

        Call RefreshState()
      End With

    Catch exData As ScreenDataException
      Call _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing _
                                        , exData.ParameterText, exData.UserErrorMessage, Nothing)

    Catch ex As Exception
      Call _cfg.SetAbortAndClose(ERRORTYPE.CODE_EXCEPTION, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then _
        Call MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "IsNotCreditFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub
  ''' <summary>
  ''' Same steps, for the not-zero checkbox.
  ''' </summary>
  Public Sub IsNotZeroFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OpenForEdit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False

          Call _cfg.SetContentPanelVisibility(False)
        End If

        Call RefreshState()
      End With

    Catch exData As ScreenDataException
      Call _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing _
                                        , exData.ParameterText, exData.UserErrorMessage, Nothing)

    Catch ex As Exception
      Call _cfg.SetAbortAndClose(ERRORTYPE.CODE_EXCEPTION, Nothing, ex, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then _
        Call MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "IsNotZeroFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub

#End Region

#Region " COMPARE/VALIDATE FILTER DATES "

  ''' <summary>
  ''' Bounds check on leaving the field: a value outside the picker's MinValue or MaxValue is
  ''' reported and the field is emptied. Example: a date one day before MinValue shows the "cannot
  ''' be before" message, with MinValue formatted as dd/MM/yyyy, and Date From becomes empty.
  ''' </summary>
  Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      If .DateFromFilterDatePicker.Value IsNot Nothing _
        AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then

        Call MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue), False)
        .DateFromFilterDatePicker.Value = Nothing
      End If

      ' Runs after the lower-bound check. If that check already emptied the field, the IsNot
      ' Nothing test skips this one, so at most one message appears.
      If .DateFromFilterDatePicker.Value IsNot Nothing _
        AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then

        Call MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue), False)
        .DateFromFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same two bounds checks for Date To.
  ''' </summary>
  Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      If .DateToFilterDatePicker.Value IsNot Nothing _
        AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then

        Call MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue), False)
        .DateToFilterDatePicker.Value = Nothing
      End If

      If .DateToFilterDatePicker.Value IsNot Nothing _
        AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then

        Call MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue), False)
        .DateToFilterDatePicker.Value = Nothing
      End If
    End With
  End Sub

#End Region

#Region " State Functions "

  ''' <summary>
  ''' No grid data means either no cached item or a cached item whose data is empty, as happens
  ''' right after any filter change clears the cache.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
    End With
  End Function

  ''' <summary>
  ''' Recomputes the state and the permissions that depend on it. Permissions are reset first so
  ''' that a Disabled set for an earlier state does not linger. The state rule is added next, and
  ''' only then are the results applied to the controls.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        'Reset states
        .GridTab.ControlPermissions.ResetState()
        .ExportReportButton.ControlPermissions.ResetState()

        'Dependant on State
        If _currentState.HasNoGridData() Then
          ' Without grid data there is nothing to export, so the button is disabled for this
          ' state.
          .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        'State Specific
        .ExportReportButton.ControlPermissions.ApplyPermissionType()

        'Section Specific
        .GridTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch exData As ScreenDataException
      Call _cfg.SetAbortAndClose(exData.ErrorType, exData.Message, Nothing _
                                        , exData.ParameterText, exData.UserErrorMessage, Nothing)
    Catch ex As Exception
      Call _cfg.SetAbortAndClose(ERRORTYPE.CODE_EXCEPTION, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Same abort handling as the other handlers.
      If _cfg.IsAbortAndClose Then _
        Call MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ClientDirectDebit\ClientDirectDebit.List\BusinessLogic.vb", "RefreshState")
    End Try
  End Sub

#End Region

End Class
End Namespace
