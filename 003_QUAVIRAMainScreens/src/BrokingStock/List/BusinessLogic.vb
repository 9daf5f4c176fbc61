Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common

Namespace BrokingStock.List
Public Class BusinessLogic

#Region "Properties"

  Private ReadOnly _cfg As Configuration
  Private _currentState As State
	''' <summary>
	''' Set only by RefreshState. Until the first call it is Nothing.
	''' </summary>
	Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

#End Region

#Region "Constructor"

  ''' <summary>
  ''' All screen fields, data binding, refresh and error handling go through this configuration.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Buttons"

  Public Sub ADDBROKINGSTOCK_ADDBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim ScreenResult As ScreenResult =
        App.MainForm.OpenDialog(GetType(Screens.BrokingStock_Add.Editor.Configuration),
          New Screens.BrokingStock_Add.Editor.SpawnParameters() _
          With
          {
            .ClientID = _cfg.Fields.ClientID,
            .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
            .ProductID = _cfg.Fields.ProductID
          })
      ' Refresh when the dialog did not cancel, and also when it reports row-version validation
      ' even if cancelled, so the grid reflects data that another user may have changed.
      If ScreenResult.Result <> DialogResult.Cancel OrElse ScreenResult.HasRowVersionValidation Then
        _cfg.Refresh()
      End If
      ' On cancel, focus goes back to the first filter.
      If ScreenResult.Result = DialogResult.Cancel Then
        _cfg.SelectFirstFilter()
      End If
    End With
  End Sub

  Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        ' The report uses the same client, location and product filter values as the grid, so the
        ' export matches the filtered list.
        Dim ReportHelper As New ReportHelper(New Common.Reports.BrokingStock.Excel.Report(.ClientID, .LocationIDFilterComboBox.SelectedValue, .ProductID))
        If Not ReportHelper.OpenAsExcel() Then
          MessageBoxHelper.ShowOK(ReportHelper.ErrorMessage)
        End If
      Catch ex As Common.Structures.CacheItemException
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.UserErrorMessage)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
      End Try
    End With
  End Sub

#End Region

#Region "Key Down"

  Public Sub KeyDown(e As KeyEventArgs)
    Try

      With _cfg

        ' Process keyboard inputs
        If e.KeyCode = Keys.F11 Then
          ' Ignore all inputs as the focus has likely just come from a message box produced when handling a system command (not nice!), and shouldn't be interrupted
          Exit Sub

        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' Ignore ALT+C as the entry of the character 'ï¿½' from the keyboard is needed by some screens
          Exit Sub

        ElseIf e.KeyCode = Keys.F4 Then
          ' Select the filter panel expand/collapse button
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0F Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub

        ElseIf e.Alt And e.KeyCode = Keys.F Then
          ' Process the filter button
          With .Fields.FilterPanelFilterButton
            ' Alt+F acts only while the filter button is enabled, so the shortcut cannot bypass an
            ' invalid filter. Focus moves to the button first, as a mouse click would.
            If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              CType(_cfg.Fields.FilterPanelFilterButton, Control).Select()
              _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End With

        ElseIf e.Alt And e.KeyCode = Keys.L Then
          ' Process the clear button
          With .Fields.FilterPanelClearButton
            If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              CType(_cfg.Fields.FilterPanelClearButton, Control).Select()
              _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End With

        End If

      End With

    Catch ce As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(Common.Structures.ScreenDataException.ErrorTypes.Exception, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#Region "Refresher Methods"

#Region "Filter Tab"

  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

    ' The grid is initialised on first use, before any data is bound to it.
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    ' Reload when the screen is not yet initialised, the grid has unsaved changes flagged as
    ' dirty, or the cached grid data is no longer valid. Otherwise the grid keeps its current
    ' rows. The grid is enabled only after a reload.
    If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not (Grid_DATA.IsValid) Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
    End If

  End Sub

#End Region

#Region "Grid Events"

  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    With _cfg.Fields

      Select Case buttonName

       Case "GRID_EDITBROKINGSTOCK_MOVEBUTTON" 'Parent Grid
         ' Rows without a ProductID do nothing for any grid button. The dialog receives
         ' MinCurrentStockID from the row.
         If IsNothing(row.Value(Fields.Grid_Columns.ProductID)) Then Exit Sub
         Dim ScreenResult As ScreenResult =
         App.MainForm.OpenDialog(GetType(Screens.BrokingStock_Move.Editor.Configuration),
         New Screens.BrokingStock_Move.Editor.SpawnParameters() With {
            .CurrentStockID = row.Value(Fields.Grid_Columns.MinCurrentStockID)
         })
         ' Same refresh rule as the add button: refresh unless cancelled, or when row-version
         ' validation was reported.
         If ScreenResult.Result <> DialogResult.Cancel OrElse ScreenResult.HasRowVersionValidation Then
        	 _cfg.Refresh()
       	 End If

       Case "GRID_EDITBROKINGSTOCK_REMOVEBUTTON" 'Parent Grid
         If IsNothing(row.Value(Fields.Grid_Columns.ProductID)) Then Exit Sub
         Dim ScreenResult As ScreenResult =
         App.MainForm.OpenDialog(GetType(Screens.BrokingStock_Remove.Editor.Configuration),
         New Screens.BrokingStock_Remove.Editor.SpawnParameters() With {
            .CurrentStockID = row.Value(Fields.Grid_Columns.MinCurrentStockID)
         })
         If ScreenResult.Result <> DialogResult.Cancel OrElse ScreenResult.HasRowVersionValidation Then
        	 _cfg.Refresh()
       	 End If

        Case "GRID_VIEWSTOCK_MOVEMENTBUTTON"
          If IsNothing(row.Value(Fields.Grid_Columns.ProductID)) Then Exit Sub
          App.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration),
            New Stock_Movement.List.SpawnParameters With
            {
              .ClientID = row.Value(Fields.Grid_Columns.ClientID),
              .IsCurrent = True,
              .IsOurStock = False,
              .LocationID = row.Value(Fields.Grid_Columns.LocationID),
              .ProductID = row.Value(Fields.Grid_Columns.ProductID),
              .ProductTypeID = row.Value(Fields.Grid_Columns.ProductTypeID),
              .StockTypeID = row.Value(Fields.Grid_Columns.StockTypeID)
            })

        Case "GRID_VIEWBROKINGCLIENTPRICEBUTTON"
          If IsNothing(row.Value(Fields.Grid_Columns.ProductID)) Then Exit Sub
          App.MainForm.OpenScreen(GetType(Screens.BrokingClientPrice.List.Configuration),
            New Screens.BrokingClientPrice.List.SpawnParameters With
            {
              .ProductID = row.Value(Fields.Grid_Columns.ProductID),
              .SellingClientID = row.Value(Fields.Grid_Columns.ClientID)
            })


      End Select


    End With
  End Sub

#End Region

#Region "Filters"

#Region "Filter Button Interaction"

  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      ' Reset the grid data
      Grid_DATA.CacheItem = Nothing

      ' Set flags on the configuration to indicate the filter button has been clicked
      _cfg.IsFilterButtonClicked = True

      ' Refresh the screen using the filters
      _cfg.Refresh()

    End With
  End Sub

  ''' <summary>
  ''' New spawn parameters stop the screen's opening filters from being reapplied on refresh. Each
  ''' filter clears both its ID and its displayed text so the two cannot disagree.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      ' Reset the grid data
      Grid_DATA.CacheItem = Nothing
      ' Reset the screens spawn parameters
      _cfg.SpawnParameters = New SpawnParameters

      ' Reset the filter values
      .ClientID = Nothing
      .ClientIDFilterSelector.Value = Nothing
      .LocationIDFilterComboBox.SelectedValue = Nothing
      .ProductID = Nothing
      .ProductIDFilterSelector.Value = Nothing

      ' Set flags on the configuration to indicate the filter button has been clicked
      _cfg.IsFilterButtonClicked = False

      ' Refresh the screen using the filters
      _cfg.Refresh()

    End With
  End Sub

  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    ' Expand the content panel
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' Focus on the content panel.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    ' Expand the filter panel
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    ' Focus on the first filter
    _cfg.SelectFirstFilter()
  End Sub

#End Region

#Region "Filter Selector Interaction"

  Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      ' Open the select dialog
      Dim ScreenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration),
          New Screens.Client.Selector.SpawnParameters() With
            {
              .ClientID = Nothing
            })

      ' Check the result
      If Not ScreenResult.Result = DialogResult.Cancel Then
        ' Apply the result
        .ClientID = CType(ScreenResult.Fields, Screens.Client.Selector.Fields).ClientID
        ' ClientID is assigned before the displayed name, so any handling triggered by the text
        ' change sees the new ID. A cancelled selection leaves the current filter unchanged.
        .ClientIDFilterSelector.Value = CType(ScreenResult.Fields, Screens.Client.Selector.Fields).ClientName
      End If

    End With
  End Sub
  Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      ' Open the select dialog
      Dim ScreenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Product.Selector.Configuration),
          New Screens.Product.Selector.SpawnParameters() With
            {
              .ProductID = Nothing
            })

      ' Check the result
      If Not ScreenResult.Result = DialogResult.Cancel Then
        ' Apply the result
        .ProductID = CType(ScreenResult.Fields, Screens.Product.Selector.Fields).ProductID
        ' ProductID is assigned before the displayed name for the same reason as the client
        ' selector.
        .ProductIDFilterSelector.Value = CType(ScreenResult.Fields, Screens.Product.Selector.Fields).ProductFullName
      End If

    End With
  End Sub

    ''' <summary>
    ''' Any filter change enables the filter button only while the filters are valid, and drops
    ''' cached grid data so rows from the old filter are never shown or exported.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' Refresh the permissions on the dialog buttons
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' Reset the grid data
                Grid_DATA.CacheItem = Nothing

                ' While the screen is still loading, the filter-clicked flag and the panel layout
                ' are left as they are.
                If _cfg.IsInitialised Then
                    ' Reset the filter button clicked flag has the data has changed and needs refreshing
                    _cfg.IsFilterButtonClicked = False

                    ' Collapse the filter panel to display the current filter value(s)
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Recalculate the state and refresh the screen
                RefreshState()

            End With

        Catch ce As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(Common.Structures.ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' Refresh the permissions on the dialog buttons
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' Reset the grid data
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    ' Reset the filter button clicked flag has the data has changed and needs refreshing
                    _cfg.IsFilterButtonClicked = False

                    ' Collapse the filter panel to display the current filter value(s)
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Recalculate the state and refresh the screen
                RefreshState()

            End With

        Catch ce As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(Common.Structures.ScreenDataException.ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub
  Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        ' Refresh the permissions on the dialog buttons
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        ' Reset the grid data
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          ' Reset the filter button clicked flag has the data has changed and needs refreshing
          _cfg.IsFilterButtonClicked = False

          ' Collapse the filter panel to display the current filter value(s)
          _cfg.SetContentPanelVisibility(False)
        End If

        ' Recalculate the state and refresh the screen
        RefreshState()

      End With

    Catch ce As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(Common.Structures.ScreenDataException.ErrorTypes.Exception, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

#End Region

#End Region

#End Region

#Region "State"

  Protected Function GetState() As State
    With _cfg.Fields
    End With

    ' HasNoGridData is true when there is no cache item, or when the cache item holds no rows.
    Return New State(Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields

        ' Recalculate the current state
        _currentState = GetState()
        ' Reset the state of the controls so state-based permissions are not compounded
        .GridTab.ControlPermissions.ResetState()
        .ExportReportButton.ControlPermissions.ResetState()

        ' Refresh the state of the controls and set permissions accordingly
        If _currentState.HasNoGridData Then
		      ' Export is allowed only when the grid has data. The grid tab has no state rule, so
		      ' after the reset it returns to its other permissions.
		      .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If

        ' Refresh the permissions on all controls
        .ExportReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch ce As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ce.ErrorType, ce.Message, , ce.ParameterText, ce.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(Common.Structures.ScreenDataException.ErrorTypes.Exception, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

End Class
End Namespace
