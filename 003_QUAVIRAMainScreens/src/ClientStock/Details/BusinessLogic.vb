' Handles user input for the client stock movement history screen: keyboard shortcuts, grid button
' and double-click actions, and the filter panel's buttons and location filter. Every handler
' works through the shared Configuration, which owns the Fields, the DataBinder and content
' visibility, and most actions end by calling its Refresh. The filter flow relies on the
' IsFilterButtonClicked flag. Changing the location clears the flag and hides the content, and
' only the Filter button sets it again so that Refresh shows the grid. Handlers that catch errors
' pass them to SetAbortAndClose and then raise a critical screen error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Dialogs
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Data
Imports QUAVIRA.Common.Settings
Imports QUAVIRA.Common.Structures

Imports QUAVIRA.Main.Screens.PurchaseOrder.Details
Imports QUAVIRA.Main.Screens.PurchaseOrderLine.Editor
Imports QUAVIRA.Main.Screens.SalesOrder.Details
Imports QUAVIRA.Main.Screens.SalesOrderLine_Bonded.Editor
Imports QUAVIRA.Main.Screens.BondedPickList.Details

Namespace ClientStock.Details
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen state, set once by the constructor. Configuration.Initialise creates this
    ''' class after Fields and DataBinder exist.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Maps shortcut keys to filter panel actions, and keys that match no branch have no effect. A
    ''' ScreenDataException is recorded through SetAbortAndClose with its own error type and
    ''' details, and any other exception with error type 19. The Finally block then reports a
    ''' critical error whenever the abort flag is set.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                ' F11 and Alt+C return at once with no action here. In the Alt tests the
                ' comparison binds before And, so both the Alt flag and the key must hold.
                If (e.KeyCode = System.Windows.Forms.Keys.F11) Then
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.C) Then
                    Exit Sub

                ElseIf (e.KeyCode = System.Windows.Forms.Keys.F4) Then
                    ' A zero-width expanded filter column means the panel is collapsed, so F4
                    ' highlights the expand button; otherwise it highlights the collapse button.
                    If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.F) Then
                    ' Alt+F acts only when the Filter button has full permission. It moves focus
                    ' to the button and calls the same handler as a click, passing Nothing for
                    ' both unused arguments.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.L) Then
                    ' Alt+L does the same for the Clear button, again only at full permission.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Called by Refresh for the Main tab, and only while the content is showing.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
        With _cfg

            If Not .Fields.Grid.IsInitialised Then
                .Fields.Grid.Initialise()
            End If

            ' Reloads the grid when the screen is not yet initialised, the grid is dirty, or
            ' Grid_DATA is not valid. For example, an initialised screen with a clean grid and
            ' valid Grid_DATA skips the reload. After a reload the grid's dependency permission is
            ' raised to full.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
            End If

        End With
    End Sub

    ''' <summary>
    ''' Dispatches grid row buttons by name, and an unrecognised name does nothing. Each case
    ''' proceeds only when the row has a MovementID, then reads the related ID column, which
    ''' DirectCast unboxes to Integer? (Nothing stays Nothing).
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITPURCHASEORDERBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = DirectCast(row.Value(Fields.Grid_Columns.RelatedPurchaseOrderID), Integer?)}, False)
                    End If

                Case "GRID_EDITPURCHASEORDERLINEBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                        ' Line editors open as dialogs. The screen refreshes unless the dialog was
                        ' cancelled, and also after a cancel if the result reports row-version
                        ' validation.
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(PurchaseOrderLine.Editor.Configuration), New PurchaseOrderLine.Editor.SpawnParameters With {.PurchaseOrderLineID = DirectCast(row.Value(Fields.Grid_Columns.RelatedPurchaseOrderLineID), Integer?)})
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If

                Case "GRID_EDITSALESORDERBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters With {.SalesOrderID = DirectCast(row.Value(Fields.Grid_Columns.SalesOrderID), Integer?)}, False)
                    End If

                Case "GRID_EDITSALESORDERLINE_BONDEDBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(SalesOrderLine_Bonded.Editor.Configuration), New SalesOrderLine_Bonded.Editor.SpawnParameters With {.SalesOrderLineID = DirectCast(row.Value(Fields.Grid_Columns.SalesOrderLineID), Integer?)})
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If

                Case "GRID_EDITBONDEDPICKLISTBUTTON"
                    If row.Value(Fields.Grid_Columns.MovementID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(BondedPickList.Details.Configuration), New BondedPickList.Details.SpawnParameters With {.BondedPickListID = DirectCast(row.Value(Fields.Grid_Columns.BondedPickListID), Integer?)}, False)
                    End If

            End Select

        End With
    End Sub
    ''' <summary>
    ''' Double-clicking a row opens the bonded pick list, just as its button would. This happens
    ''' only when the row's HasBondedPickList is true and menu item 4 of the grid dropdown is
    ''' allowed. Because AndAlso binds tighter than OrElse, the item is allowed at full permission,
    ''' or at read-only permission when it is neither a data action nor modal. CBool turns a Nothing
    ''' flag into False.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.CurrentPermissionType = PermissionType.Full _
                OrElse Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.IsModal) _
                AndAlso CBool(row.Value(Fields.Grid_Columns.HasBondedPickList)) Then
                Grid_ButtonClick(sender, "GRID_EDITBONDEDPICKLISTBUTTON", row)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clears the grid cache item and sets IsFilterButtonClicked before Refresh, because Refresh
    ''' shows the content only when the filters are valid and that flag is set.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' Resets the spawn parameters and the location filter and clears IsFilterButtonClicked, so the
    ''' following Refresh leaves the content panel hidden.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters()
            .LocationIDFilterComboBox.SelectedValue = Nothing
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' After collapsing, focus moves to the next tab stop after the first control of the content
    ''' panel, wrapping if needed.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub
    ''' <summary>
    ''' After expanding, focus goes to the first filter after the collapse button.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Keeps the Filter button available only while the filters are valid. Once the screen is
    ''' initialised, any change of location also hides the content and clears IsFilterButtonClicked,
    ''' so the grid stays hidden until Filter is pressed. During ShowScreen, before IsInitialised is
    ''' set, the panel is left alone.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

End Class
End Namespace
