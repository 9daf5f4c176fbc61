Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Structures

Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids

Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PickList.Details
    ''' <summary>
    ''' Event handlers and state rules for the Pick List details screen. Every handler works through
    ''' the screen's Configuration, its Fields and its DataBinder.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once in the constructor and used by every handler in this class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " CurrentState "

        ''' <summary>
        ''' Holds the state computed by the last RefreshState call. RefreshState_Grid computes its
        ''' own copy and leaves this unchanged.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Keeps the Configuration that owns this screen, so the handlers can reach its fields and
        ''' data binder.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' Set reference back to Configuration
            _cfg = config
        End Sub

#End Region

#Region " Tab events "

        ''' <summary>
        ''' A tab switch runs a full screen refresh, so state and permissions always match the tab
        ''' now shown.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            ' Refresh state and set control permissions
            _cfg.Refresh()
        End Sub

#End Region

#Region " Button click events "

        ''' <summary>
        ''' Opens the stock movement list non-modally. It is filtered from the confirmation time
        ''' onward, at the To location, for the product and product type currently chosen in the
        ''' filter panel. RefreshState disables this button for unsaved and unconfirmed lists, so
        ''' ConfirmedDateTime is expected to be set when it is clicked.
        ''' </summary>
        Public Sub VIEWSTOCK_MOVEMENTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Spawn a non-modal instance of the Stock Movement Audit List screen.
                App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Stock_Movement.List.Configuration), New QUAVIRA.Main.Screens.Stock_Movement.List.SpawnParameters With
                    {
                        .DateFrom = _cfg.Fields.ConfirmedDateTime,
                        .IsCurrent = False,
                        .IsOurStock = False,
                        .LocationID = _cfg.Fields.ToLocationID,
                        .MovementTypeID = 12,
                        .ProductID = _cfg.Fields.ProductID,
                        .ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue
                    }, False)
            End With
        End Sub     '.VIEWSTOCK_MOVEMENTBUTTON_Click

        ''' <summary>
        ''' The result of ConfirmPickList is not used, because that method shows its own messages
        ''' and refreshes the screen.
        ''' </summary>
        Public Sub ConfirmPickListButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Confirm Pick List.
                _cfg.BusinessLogic.ConfirmPickList()
            End With
        End Sub     '.ConfirmPickListButton_Click

        ''' <summary>
        ''' The result is not used, because DiscardPickList shows its own messages and closes the
        ''' screen on success.
        ''' </summary>
        Public Sub DiscardPickListButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Discard Pick List.
                _cfg.BusinessLogic.DiscardPickList()
            End With
        End Sub     '.DiscardPickListButton_Click

#End Region

#Region " KeyDown "

        ''' <summary>
        ''' Each branch ends with Exit Sub, so one key press triggers at most one action. F12 and
        ''' F11 only move focus to the Save or Cancel button. ALT+S and ALT+C also run the handler,
        ''' but only when that button is enabled and its tab is selected.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' KEYBOARD SHORTCUTS
                    ' ==================
                    ' F7        Previous control
                    ' F8        Next control
                    ' F12       Save screen
                    ' ALT + S   Save screen
                    ' F11       Cancel screen
                    ' ALT + C   Cancel screen
                    ' F4        Expand/Collapse Filter Panel
                    ' ALT + F   Filter grid
                    ' ALT + L   Clear filter


                    If e.KeyCode = Keys.F7 Then
                        ' PREVIOUS CONTROL
                        ' ----------------
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F8 Then
                        ' NEXT CONTROL
                        ' ------------
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' SAVE
                        ' ----
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            ' Main tab.
                            _cfg.Fields.MainSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "Notes" Then
                            ' Notes tab.
                            _cfg.Fields.NotesSaveButton.Select()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' SAVE (ALT+S)
                        ' ----
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            ' Focus moves to the button first, so the active control is left
                            ' before the save runs.
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.NotesSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Notes" Then
                            .Fields.NotesSaveButton.Select()
                            .BusinessLogic.NotesSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F11 Then
                        ' CANCEL
                        ' ------
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            ' Main tab.
                            _cfg.Fields.MainCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "Notes" Then
                            ' Notes tab.
                            _cfg.Fields.NotesCancelButton.Select()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' CANCEL (ALT+C)
                        ' ------
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            ' Main tab.
                            .Fields.MainCancelButton.Select()
                            ' Both tabs share CancelButton_Click.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.NotesCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Notes" Then
                            ' Notes tab.
                            .Fields.NotesCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' EXPAND/COLLAPSE FILTER PANEL
                        ' ----------------------------
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            ' Expand Filter Panel.
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            ' Collapse Filter Panel.
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' FILTER
                        ' ------
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' CLEAR FILTER
                        ' ------------
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type and user message, and both are
                ' passed on.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is passed on whole, with no user message.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    ' Finally also runs after the Exit Sub branches. It reacts to IsAbortAndClose
                    ' being set by any earlier call, not only by this one.
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " RefreshGrids events "

        ''' <summary>
        ''' The steps run in order. The grid is initialised once, then its permissions are set from
        ''' state, then it is reloaded only when needed. The grid is enabled only after a reload;
        ''' otherwise it keeps its current dependency permission.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            ' Initialise Grid, if it has not already been done.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' Set the control permissions, according to the current state of the screen.
            _cfg.BusinessLogic.RefreshState_Grid()

            ' Reload the grid if the screen has not been initialised, the grid is dirty or the grid data is not valid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' Enable the grid.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Applies the state rules to the grid and its two editable columns. It computes its own
        ''' state and does not update CurrentState.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    ' Set the current state of the screen.
                    ' This value is calculated in overridable function where different combinations of the underlying
                    ' data are used to determine the state.
                    Dim screenState As State = GetState()

                    ' Re-calculate each item's current permission type, based on control permission rules and current state (and validation in some cases).
                    .Grid.ControlPermissions.ResetState()

                    ' Also reset column level permissions (may not be required but needed if it is).
                    Fields.Grid_Columns.ActualItemQty.ControlPermissions.ResetState()
                    Fields.Grid_Columns.Notes.ControlPermissions.ResetState()

                    ' A confirmed pick list is not editable.
                    If screenState.IsNotUnconfirmed Then .Grid.ControlPermissions.StatePermissionType = PermissionType.View
                    ' Keep these assignments between ResetState and ApplyPermissionType. Once the
                    ' list is not unconfirmed, the grid, ActualItemQty and Notes become view-only.
                    If screenState.IsNotUnconfirmed Then Fields.Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = PermissionType.View
                    If screenState.IsNotUnconfirmed Then Fields.Grid_Columns.Notes.ControlPermissions.StatePermissionType = PermissionType.View

                    ' Apply control permission rules.
                    Fields.Grid_Columns.ActualItemQty.ControlPermissions.ApplyPermissionType()
                    Fields.Grid_Columns.Notes.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any errors that occur in this process can't be talked back to the user in English, so
                ' don't pass in a user error message just pass the exception itself and the standard
                ' error message will be shown.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " Grid events "

        ''' <summary>
        ''' Called after a grid change. The row's result is written into COLUMN_ISVALID, which
        ''' Grid_IsValid later scans instead of revalidating every row. With no row, only the
        ''' permissions are refreshed.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As Object, row As GridRow)
            ' Refresh the validation value for the passed grid row.
            If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            ' Refresh the control permissions based on the current user interaction.
            Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)
        End Sub

        ''' <summary>
        ''' Only a click on the error button column of a row flagged with an error shows anything.
        ''' An empty error text gets a fixed fallback message.
        ''' </summary>
        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                ' Show the error text in a MessageBox when the user clicks the error glyph.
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

#Region " Filter and Clear Filter button events "

        ''' <summary>
        ''' Clears the cached grid data and marks the filter as applied, then refreshes so the grid
        ''' reloads with the current filter values.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Reset the translated grid data ready to reload the grid.
                Grid_DATA.CacheItem = Nothing

                ' This must be set before refreshing the screen.
                _cfg.IsFilterButtonClicked = True

                ' Refresh the screen.
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Restores every filter to its default and clears the spawn parameters, then refreshes.
        ''' Without clearing the spawn parameters, the refresh could apply the values the screen was
        ''' opened with again.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Reset the translated grid data ready to reload the grid.
                Grid_DATA.CacheItem = Nothing

                ' Reset the SpawnParameters back to defaults.
                _cfg.SpawnParameters = New SpawnParameters

                ' Reset filters back to their default values.
                .DBSearchTextFilterTextBox.Value = Nothing
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                .IsOrganicFilterCheckBox.IsChecked = False
                .IsBiodynamicFilterCheckBox.IsChecked = False
                .IsFineWineFilterCheckBox.IsChecked = False
                .IsSparklingFilterCheckBox.IsChecked = False
                .IsVegetarianFilterCheckBox.IsChecked = False
                .IsVeganFilterCheckBox.IsChecked = False
                ' HasStock and IsNotZero default to checked, unlike the other flag filters.
                .HasStockFilterCheckBox.IsChecked = True
                .IsNotZeroFilterCheckBox.IsChecked = True

                ' Set the state of the clear button (false because it is not used).
                _cfg.IsFilterButtonClicked = False

                ' Refresh the screen.
                _cfg.Refresh()
            End With
        End Sub

#End Region

#Region " Collapse and Expand button events "

        ''' <summary>
        ''' FindPanelById must return a TableLayoutPanel with at least one control, or the cast or
        ''' the Controls(0) index throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' Clicking the Collapse Filter button on the content panel (does the same thing as the Collapse Filter button on the Filter Panel).
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Select the first control of the content panel.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Focus goes to the first filter so typing can start immediately.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' Clicking the Expand Filter button on the Filter panel will expand the filter panel.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            ' Select the first filter.
            _cfg.SelectFirstFilter()
        End Sub

#End Region

#Region " Filter, TextChanged, SelectedValueChanged and ToggleStateChanged events "

        ''' <summary>
        ''' Opens the product selector pre-filtered with the current type, category, subcategory and
        ''' product flags. ProductID is passed as Nothing so no product is preselected.
        ''' </summary>
        Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Open a SingleSearchSelector for the Product FilterSelector.
                Dim sr As ScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration),
                    New QUAVIRA.Main.Screens.Product.Selector.SpawnParameters With
                        {
                            .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked,
                            .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked,
                            .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked,
                            .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked,
                            .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked,
                            .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked,
                            .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
                            .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue,
                            .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                            .ProductID = Nothing
                        })

                ' Any result other than Cancel is taken as a selection. Cancel keeps the current
                ' product filter unchanged.
                If sr.Result <> Windows.Forms.DialogResult.Cancel Then
                    ' Update the Filter value and text box, ahead of the filter applying.
                    .ProductID = CType(sr.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
                    .ProductIDFilterSelector.Value = CType(sr.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName
                End If
            End With
        End Sub

        ''' <summary>
        ''' All filter change handlers follow this pattern. The Filter button is enabled only while
        ''' Filters_IsValid holds, and the grid cache is cleared. Once the screen is initialised,
        ''' the content panel is hidden until Filter is clicked, so the grid never shows rows for
        ''' filters it was not loaded with.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    ' Before initialisation only the button and cache are updated, so values set
                    ' while the screen loads do not hide the content panel.
                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' A product type change clears the chosen product and rebuilds the category list for the
        ''' new type. A product picked under the old type may not match the new one.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Parent-child filter logic.
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    ' The category is set to Nothing above while events are still enabled. This
                    ' means the category handler's own reset of the subcategory filter can run
                    ' from that line.
                    If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' The categories are fetched for the selected type. A failed fetch throws
                        ' ScreenDataException, which the Catch below turns into an abort and close
                        ' of the screen.
                        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                        If FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM, False, False)
                        ' Setting IsSuppressEvents to true disables the control's Changed and Changing events.
                        WFSV.IsSuppressEvents = True
                        ' Events are suppressed while the new items load. Otherwise the category
                        ' handler would run for a value the user did not pick, clearing the
                        ' product filter again and fetching subcategories.
                        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                        ' Setting IsSuppressEvents to false enables the control's Changed and Changing events.
                        WFSV.IsSuppressEvents = False
                        ' Set the permission type of the Child ComboBox (Enabled if a filter has been selected).
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' With no type chosen, the category list is emptied and left view-only, so
                        ' no category can be picked without a type.
                        .ProductCategoryIDFilterComboBox.Clear()
                        ' Reset the permission type of the Child ComboBox (View only if no filter has been selected).
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
                    End If

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Mirrors the product type handler one level down: a category change clears the chosen
        ''' product and rebuilds the subcategory list.
        ''' </summary>
        Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Parent-child filter logic.
                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' The subcategories are fetched for the selected category. A failed fetch
                        ' aborts and closes the screen through the Catch below.
                        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                        If FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM, False, False)
                        ' Setting IsSuppressEvents to true disables the control's Changed and Changing events.
                        WFSV.IsSuppressEvents = True
                        .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                        ' Setting IsSuppressEvents to false enables the control's Changed and Changing events.
                        WFSV.IsSuppressEvents = False
                        ' Set the permission type of the Child ComboBox (Enabled if a filter has been selected).
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' With no category chosen, the subcategory list is emptied and left
                        ' view-only.
                        .ProductSubCategoryIDFilterComboBox.Clear()
                        ' Reset the permission type of the Child ComboBox (View only if no filter has been selected).
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
                    End If

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The subcategory is the lowest level, so there is no child list to rebuild. The chosen
        ''' product is still cleared, because the subcategory is passed to the product selector.
        ''' </summary>
        Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The organic, biodynamic, fine wine, sparkling, vegetarian and vegan flags are all passed
        ''' to the product selector. Changing one therefore clears the chosen product, as the type
        ''' and category handlers do.
        ''' </summary>
        Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the search filter.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    ' Set the permission type of the ProductIDFilterSelector_Button (dependency permision type only because it has an associated label button
                    ' that is not standard to Telerik controls) according to the Reset.
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Unlike the other flag filters, this one does not clear the chosen product, because the
        ''' stock flags are not passed to the product selector.
        ''' </summary>
        Public Sub HasStockFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' As with HasStock, the chosen product is kept, because this flag is not passed to the
        ''' product selector.
        ''' </summary>
        Public Sub IsNotZeroFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Set Filter button permission type based on filter validation checks, ahead of the filter applying.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Reset the translated grid data ready to reload the grid.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Set the state of the filter and clear buttons (false because the grid is not being refreshed automatically).
                        _cfg.IsFilterButtonClicked = False

                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Any change to the notes marks the screen dirty. The Notes tab's own permission refresh
        ''' then enables Notes Save and locks the rest of the screen.
        ''' </summary>
        Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Dirty the screen ready to refresh control permissions.
                    _cfg.DataBinder.IsDirty = True

                    ' Refresh control permissions levels.
                    Notes_RefreshControlPermissions(UserInteractionType.Keyboard, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' If we get to here then something is really badly wrong so raise critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        Public Sub Main_RefreshControlPermissions(ByVal interactionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Static, so the value is kept per screen instance between calls and starts at False.
            ' The large block below runs only when the combined dirty flag changes. For example,
            ' it runs on False to True at the first grid edit and on True to False after a save or
            ' cancel. Calls in between only re-evaluate the Save and Cancel buttons at the bottom.
            Static lastIsDirty As Boolean
            Dim buttonModalPermissionType As PermissionType
            Dim buttonDialogModalPermissionType As PermissionType
            With _cfg.Fields
                ' Dirty Data values.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Dirty Grid values.
                If _cfg.Fields.Grid.IsDirty Then
                    ' If the Grid is dirty set Screen to dirty.
                    isDirty = True
                End If
                ' Valid values.
                Dim isValid As Boolean = True
                If Grid_IsValid() = False Then
                    isValid = False
                End If

                ' Define the modal state of the screen when the screen become dirty/not-dirty.
                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                    ' Set the modal behaviour of the screen in relation to bubble windows (like KPI).
                    App.MainForm.IsModal = isDirty
                    ' Dirty: navigation controls and filters become View, and buttons that open
                    ' dialogs or run actions become Disabled. Clean: both become Enabled. Filters
                    ' go to View rather than Disabled, so their values stay readable while editing
                    ' is blocked.
                    If isDirty = True Then
                        buttonModalPermissionType = PermissionType.View
                        buttonDialogModalPermissionType = PermissionType.Disabled
                    Else
                        buttonModalPermissionType = PermissionType.Enabled
                        buttonDialogModalPermissionType = PermissionType.Enabled
                    End If

                    ' Refresh non-active windows according to screen's modal state.
                    App.MainForm.SetNonActiveWindows(buttonModalPermissionType)

                    ' Refresh the left and top menu bars.
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = buttonModalPermissionType

                    ' Set screen tabs modal permission type (except current tab).
                    SetScreenTabModalPermissionType("Main", buttonModalPermissionType)

                    ' Refresh the Filter panel controls.
                    .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType
                    .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .HasStockFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsNotZeroFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType

                    ' Refresh the Filter and Clear buttons on the Filter Panel.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType

                    ' Set control rule permissions for controls that are not linked to a
                    ' field, data binding, grid or filter.

                    ' Confirm Pick List button.
                    .ConfirmPickListButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType

                    ' Discard Pick List button.
                    .DiscardPickListButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType

                    ' View Stock Movement Audit Button.
                    .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType

                    ' Refresh the Grid.
                    If interactionType = UserInteractionType.Grid Then

                    ElseIf interactionType = UserInteractionType.Keyboard Then
                        ' The Grid branch above is left empty. An edit made in the grid therefore
                        ' never switches the grid's own modal permission to View while the user is
                        ' still editing it. Keyboard and save/cancel interactions do set it.
                        .Grid.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    ElseIf interactionType = UserInteractionType.MenuSaveCancel Then
                        .Grid.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    End If
                End If

                ' Save behaviour differs between Main and Tab screen areas.
                If isDirty AndAlso isValid Then
                    ' Save needs the screen both dirty and valid. A negative ActualItemQty in any
                    ' grid row keeps it disabled even after other edits.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' Cancel behaviour differs between Main and Tab screen areas.
                ' Don't use Add state as this only applies to the Main screen area.
                If isDirty OrElse .PickListID Is Nothing Then
                    ' An unsaved pick list keeps Cancel enabled even when nothing is dirty,
                    ' because CancelButton_Click closes the screen in that case.
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Refresh grid rows control permissions.
                .Grid.ApplyPermissionType()
            End With


        End Sub

        Public Sub Notes_RefreshControlPermissions(ByVal interactionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Static locals in an instance method are kept per screen instance and survive between
            ' calls. This lastIsDirty is separate from the one in Main_RefreshControlPermissions,
            ' so each method tracks its own dirty transitions. It starts at False, so the modal
            ' block below first runs when the notes become dirty.
            Static lastIsDirty As Boolean
            Dim buttonModalPermissionType As PermissionType
            Dim buttonDialogModalPermissionType As PermissionType
            With _cfg.Fields
                ' Dirty values.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                ' Valid values.
                Dim isValid As Boolean = True

                ' Define the modal state of the screen when the screen become dirty/not-dirty.
                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty

                    ' Set the modal behaviour of the screen in relation to bubble windows (like KPI).
                    App.MainForm.IsModal = isDirty
                    If isDirty = True Then
                        buttonModalPermissionType = PermissionType.View
                        buttonDialogModalPermissionType = PermissionType.Disabled
                    Else
                        buttonModalPermissionType = PermissionType.Enabled
                        buttonDialogModalPermissionType = PermissionType.Enabled
                    End If

                    ' Refresh non-active windows according to screen's modal state.
                    App.MainForm.SetNonActiveWindows(buttonModalPermissionType)

                    ' Refresh the left and top menu bars.
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = buttonModalPermissionType

                    ' Set screen tabs modal permission type (except current tab).
                    SetScreenTabModalPermissionType("Notes", buttonModalPermissionType)

                    ' Refresh the Filter panel controls.
                    .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType
                    .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .HasStockFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType
                    .IsNotZeroFilterCheckBox.ControlPermissions.ModalPermissionType = buttonModalPermissionType

                    ' Refresh the Filter and Clear buttons on the Filter Panel.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType

                    ' Set control rule permissions for controls that are not linked to a
                    ' field, data binding, grid or filter.

                    ' Confirm Pick List button.
                    .ConfirmPickListButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType

                    ' Discard Pick List button.
                    .DiscardPickListButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType

                    ' View Stock Movement Audit Button.
                    .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = buttonDialogModalPermissionType
                End If

                ' Save behaviour differs between Main and Tab screen areas.
                If isDirty AndAlso isValid Then
                    ' isValid is never changed from True in this method, so Notes Save follows the
                    ' dirty flag alone. Unlike the Main version, grid dirtiness is not taken into
                    ' account here.
                    .NotesSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .NotesSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' Cancel behaviour differs between Main and Tab screen areas.
                ' Don't use Add state as this only applies to the Main screen area.
                If isDirty OrElse .PickListID Is Nothing Then
                    ' An unsaved pick list keeps Cancel enabled even when clean, matching the Main
                    ' tab rule.
                    .NotesCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .NotesCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
            End With
        End Sub

        ''' <summary>
        ''' Sets the modal permission on every screen tab except the named one, so the user can keep
        ''' working in the current tab. The names are matched literally; any other string applies
        ''' the permission to all three tabs.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, tabPermissionType As PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = tabPermissionType
                End If
                If excludeScreenTab <> "Notes" Then
                    .NotesTab.ControlPermissions.ModalPermissionType = tabPermissionType
                End If
                If excludeScreenTab <> "PickListItemReport" Then
                    .PickListItemReportTab.ControlPermissions.ModalPermissionType = tabPermissionType
                End If
            End With
        End Sub

#Region " Validation functions "

        ''' <summary>
        ''' Reports whether the grid may be saved.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean
            With _cfg.Fields
                ' Short-circuit validation if the control permissions are disabled.
                If _
                    .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled _
                    OrElse .Grid.Data Is Nothing Then
                    ' A disabled grid or a grid with no data table counts as valid, so it never
                    ' blocks Save.
                    Return True
                End If

                ' Scan the grid for any invalid rows in the datasource table from a previous validation check
                Dim invalidRowsExist = .Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                ' Row validity is cached in COLUMN_ISVALID by Grid_GridChanged. For example,
                ' cached flags True, True, False give invalidRowsExist = True, and the method
                ' returns False without rechecking anything. If all are True and the grid is
                ' dirty, the current row is checked again, because its cached flag may predate the
                ' latest edit.
                If Not invalidRowsExist AndAlso .Grid.IsDirty Then
                    ' Only need to validate the current row if no invalid rows exist including the previous state of the current row
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                End If

                Return Not invalidRowsExist
            End With
        End Function

        ''' <summary>
        ''' Validates one grid row. The only rule is that ActualItemQty must not be negative.
        ''' </summary>
        Public Function Grid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields
                ' No row on which to validate
                If row Is Nothing Then
                    ' With no current row this returns False. As a result, Grid_IsValid reports
                    ' invalid for a dirty grid that has no current row.
                    Return False
                End If

                ' The actual quantity cannot be negative.
                If row.ValidationValue(Fields.Grid_Columns.ActualItemQty) < 0 Then
                    Return False
                End If
            End With

            Return True
        End Function

#End Region

#Region " Refresh state "

        ' State logic and evaluation.
        Protected Function GetState() As State
            With _cfg.Fields

                ' Add is true only when PickListID is Nothing. The two IsUnconfirmed arguments are
                ' compared separately against False and True, not derived from each other, so a
                ' state can have neither set.
                Return New State((.PickListID Is Nothing), _
                                        (.PickListID IsNot Nothing), _
                                        GeneralHelpers.ExactMatch(.IsUnconfirmed, False), _
                                        GeneralHelpers.ExactMatch(.IsUnconfirmed, True))

            End With
        End Function

        ' State rules.
        Public Sub RefreshState()
            ' Recomputes the stored state and applies the state rules for the tabs and the three
            ' action buttons. Each control goes through ResetState, then any state assignment,
            ' then ApplyPermissionType. A state assignment moved outside that bracket is lost or
            ' not applied.
            Try
                With _cfg.Fields
                    ' Set the current state of the screen.
                    ' This value is calculated in overridable function where different combinations of the underlying
                    ' data are used to determine the state.
                    _currentState = GetState()

                    ' Re-calculate each item's current permission type, based on control permission rules and current state (and validation in some cases).
                    .MainTab.ControlPermissions.ResetState()
                    .NotesTab.ControlPermissions.ResetState()
                    .PickListItemReportTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .NotesTab.Name Then .NotesTab.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .NotesTab.Name Then .NotesSaveButton.ControlPermissions.ResetState()
                    If .Tabs.SelectedTab = .PickListItemReportTab.Name Then .PickListItemReportTab.ControlPermissions.ResetState()
                    .ConfirmPickListButton.ControlPermissions.ResetState()
                    .DiscardPickListButton.ControlPermissions.ResetState()
                    .ViewStock_MovementButton.ControlPermissions.ResetState()

                    ' A new Pick List hasn't been saved and so can't be actioned for the following options,
                    ' or have notes added to it nor can have it's underlying movement (viewed from the
                    ' Pick List Item report).
                    If _currentState.Add Then
                        ' In the Add state the Notes tab cannot be used. If it is selected, the
                        ' screen falls back to the default tab.
                        .NotesTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                        If .Tabs.SelectedTab = .NotesTab.Name Then .Tabs.SelectDefaultTab(False)
                        If .Tabs.SelectedTab = .NotesTab.Name Then .NotesSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.Add Then
                        .PickListItemReportTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                        If .Tabs.SelectedTab = .PickListItemReportTab.Name Then .Tabs.SelectDefaultTab(False)
                    End If

                    ' Taken together, these rules mean Confirm and Discard are available only for
                    ' a saved, unconfirmed list. View Stock Movement is available only for a saved
                    ' list that is not unconfirmed.
                    If _currentState.Add Then .ConfirmPickListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsNotUnconfirmed Then .ConfirmPickListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.Add Then .DiscardPickListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsNotUnconfirmed Then .DiscardPickListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.Add Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsUnconfirmed Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    ' Apply control permission rules.
                    .ConfirmPickListButton.ControlPermissions.ApplyPermissionType()
                    .DiscardPickListButton.ControlPermissions.ApplyPermissionType()
                    .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()

                    ' Apply control permission rules.
                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .NotesTab.ControlPermissions.ApplyPermissionType()
                    .PickListItemReportTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .NotesTab.Name Then .NotesTab.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .NotesTab.Name Then .NotesSaveButton.ControlPermissions.ApplyPermissionType()
                    If .Tabs.SelectedTab = .PickListItemReportTab.Name Then .PickListItemReportTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any errors that occur in this process can't be talked back to the user in English, so
                ' don't pass in a user error message just pass the exception itself and the standard
                ' error message will be shown.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " Save and Cancel events "

        ''' <summary>
        ''' Saves the whole grid in one go. A full refresh runs only when every row saved. Otherwise
        ''' only the grid is reloaded and the failed row count is shown.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            ' This screen may record multiple inserts, updates or deletes upon invoking save.
            ' The grid is saved and any rows that could not be saved are reported to the user.

            ' Set default values.
            Dim recordSaveDone As Boolean = True
            Dim isSuccess As Boolean = True
            Dim isPartialSuccess As Boolean = False

            With _cfg.Fields
                ' This check repeats the permission test, so a call with Nothing arguments from a
                ' shortcut still honours a disabled Save button.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
                    Exit Sub
                End If

                If recordSaveDone Then
                    ' Save the grid.
                    If isSuccess Then isSuccess = _cfg.DataBinder.Grid_Save()
                    If .Grid.IsPartialSuccess Then isPartialSuccess = True

                    If .Grid.HasError Then
                        ' For example, an ErrorCount of 3 gives "3 record(s) could not be saved.
                        ' …". The message is cleared when the grid has no errors.
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                ' recordSaveDone is always True here, so the branch is decided by isSuccess alone.
                If recordSaveDone And isSuccess Then
                    ' Refresh the screen.
                    _cfg.Refresh()

                ElseIf recordSaveDone Then
                    ' Reload the grid.
                    _cfg.DataBinder.Refresh_Grid()

                    ' Show main 'Save' grid error message
                    If .Grid.HasError = True Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Saves the pick list notes. If Notes_PreSave fails, nothing is saved. The screen
        ''' refreshes only when Notes_Save succeeds; on failure it is left as it is and no message
        ''' is shown here.
        ''' </summary>
        Public Sub NotesSaveButton_Click(sender As Object, e As EventArgs)
            ' Save the notes of the Pick List.

            ' Set default values.
            Dim recordSaveDone As Boolean = True
            Dim isSuccess As Boolean = True
            Dim isPartialSuccess As Boolean = False

            With _cfg.Fields
                If .NotesSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
                    Exit Sub
                End If

                ' Notes_PreSave returning False stops the save before anything is written.
                If _cfg.DataBinder.Notes_PreSave = False Then
                    Exit Sub
                End If

                ' Notes tab.

                ' Save record.
                recordSaveDone = _cfg.DataBinder.Notes_Save
                If recordSaveDone Then isPartialSuccess = True

                ' The refresh runs only when Notes_Save returned True.
                If recordSaveDone And isSuccess Then
                    ' Refresh the screen now that the notes have been saved.
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Used by the Cancel buttons of both tabs and by ALT+C on either tab. For an unsaved list,
        ''' IsDirty is cleared and permissions are refreshed before CloseScreen. That lets the
        ''' dirty-to-clean transition switch App.MainForm.IsModal off and re-enable the menus and
        ''' other windows. Closing without this step skips that transition. For a saved list,
        ''' Refresh reloads it and drops unsaved edits.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Main tab.

                ' For a new Pick List that hasn't been saved yet close the screen, otherwise
                ' reload the Pick List from the database.
                If .PickListID Is Nothing Then
                    ' Undirty screen.
                    _cfg.DataBinder.IsDirty = False

                    ' Refresh control permissions now that the screen is not dirty.
                    Main_RefreshControlPermissions(UserInteractionType.MenuSaveCancel, Nothing)

                    ' Close screen.
                    App.MainForm.CloseScreen(_cfg)
                Else
                    ' Reload record.
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Runs when focus leaves the grid.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' If the current row is invalid and it's a new row then delete it
                If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
                    .Grid.DeleteCurrentRow()
                End If
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Asks for confirmation, then runs three database steps in a fixed order. First it
        ''' confirms the pick list, then it repopulates current stock at the From location, then at
        ''' the To location. It returns True only if all three succeed.
        ''' </summary>
        Friend Function ConfirmPickList() As Boolean
            With _cfg.Fields
                ' Are you sure you want to confirm this Pick List prompt.
                Dim msg As String = "Are you sure you want to confirm this Pick List?"

                ' msg is always non-empty, so the prompt always shows. Only an explicit No stops
                ' the confirmation.
                If (Not String.IsNullOrEmpty(msg)) AndAlso MessageBoxHelper.ShowYesNo(msg, False) = Windows.Forms.DialogResult.No Then
                    ' If not confirmed then quit.
                    Return False
                End If

                Dim success As Boolean = True
                Dim procResult As ProcResult

                ' Confirm the Pick List.
                procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList_Confirm.Execute(.PickListID)
                If procResult.Success = False Then
                    success = False
                    ' Validation failures are shown to the user but not logged. Other failures are
                    ' logged and then shown.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                    ' We can essentially do a complete refresh of the whole screen, since the pick list changing to
                    ' Confirmed means its greatly impacted the whole screen
                    _cfg.Refresh()
                    Return False

                Else
                    ' Repopulate the current stock at the From (source) Location.
                    procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, .FromLocationID, Nothing, Nothing, Nothing, False)
                    If procResult.Success = False Then
                        success = False
                        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                        MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                        ' We can essentially do a complete refresh of the whole screen, since the pick list changing to
                        ' Confirmed means its greatly impacted the whole screen
                        _cfg.Refresh()
                        Return False
                    Else
                        ' Repopulate the current stock at the To (destination) Location.
                        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, .ToLocationID, Nothing, Nothing, Nothing, False)
                        If procResult.Success = False Then
                            success = False
                            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                            MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                            ' We can essentially do a complete refresh of the whole screen, since the pick list changing to
                            ' Confirmed means its greatly impacted the whole screen
                            _cfg.Refresh()
                            Return False
                        Else
                            ' Changes have been made best to refresh entire screen and update screen tab groups with new data.
                            _cfg.Refresh()
                            ' Refresh runs before the message, so the confirmed state is already
                            ' on screen when the user reads it.
                            If success Then
                                MessageBoxHelper.ShowOK("The Pick List has been confirmed", False)
                            End If
                            Return success
                        End If
                    End If
                End If
            End With
        End Function

        ''' <summary>
        ''' This method does not check the pick list's state itself. The Discard button is disabled
        ''' by RefreshState for unsaved lists and for lists that are not unconfirmed, and that is
        ''' what limits when it can run. It returns True only when the delete succeeded.
        ''' </summary>
        Friend Function DiscardPickList() As Boolean
            With _cfg.Fields

                ' This action will permanently remove this Pick List and all its items prompt.
                Dim msg As String = "This action will permanently remove this Pick List and all its items. Are you sure you want to discard this Pick List?"

                ' Ask user if the want to discard the Pick List.
                If (Not String.IsNullOrEmpty(msg)) AndAlso MessageBoxHelper.ShowYesNo(msg, False) = Windows.Forms.DialogResult.No Then
                    Return False
                End If

                Dim success As Boolean = True
                Dim procResult As ProcResult

                ' Delete the Pick List.
                procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList.Delete(.PickListID)
                If procResult.Success = False Then
                    success = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                    ' On failure the screen stays open and is not refreshed, so the user can retry
                    ' or cancel.
                    Return False
                End If

                ' The screen closes before the success message appears, so the message is shown
                ' with the screen already gone.
                If success Then
                    ' Close the screen.
                    MainForm.CloseScreen(_cfg)
                End If
                If success Then
                    MessageBoxHelper.ShowOK("The Pick List has been discarded", False)
                End If
                Return success
            End With
        End Function

    End Class

End Namespace
