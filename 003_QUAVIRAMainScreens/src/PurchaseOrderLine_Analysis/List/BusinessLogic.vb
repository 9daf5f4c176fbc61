' Drives a list screen that analyses purchase order lines: the filters, the filter and clear
' buttons, keyboard shortcuts, grid buttons, the Excel export and the permission state. Every
' filter change follows the same path: re-check filter validity to enable or disable the filter
' button, drop the cached grid data in Grid_DATA, hide the content panel once the screen is
' initialised, then call RefreshState. RefreshState builds a State from whether that cache is
' missing or empty and uses it to disable or allow the export button. The configuration passed to
' the constructor is the shared hub, and every handler reaches the fields, data binder, abort
' flags and refresh logic through it.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main.Screens.PurchaseOrderLine_Analysis.List.[Partial].Fields
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrderLine_Analysis.List
''' <summary>
''' Keeps no screen data of its own besides the configuration reference and the last computed State;
''' controls and cached data are reached through _cfg and Grid_DATA.
''' </summary>
Public Class BusinessLogic


    '##############################################################################################################
    '### Declarations 
    '##############################################################################################################

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState, so it keeps its default value until RefreshState has run at
    ''' least once.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' The configuration is stored once and never replaced, so every handler of this instance works
    ''' against the same screen.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config

    End Sub

    ''' <summary> 
    ''' Exports a Purchase Order Line Analysis Report as excel
    ''' </summary>
    ''' <remarks></remarks> 
    Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The report title is built from the filters, while the report query gets the raw filter
        ' values, including the product ID rather than its display text.
        With _cfg.Fields
            Try
                ' Title example: with purchase order no 123 and a product whose selector text is
                ' "Widget", the title is "Purchase Analysis - 123 - Widget"; with neither filter
                ' set it is just "Purchase Analysis".
                Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(
                                                        New QUAVIRA.Common.Reports.PurchaseOrderLine_Analysis.Excel.Report(
                                                                                  String.Format("Purchase Analysis{0}{1}", If(.PurchaseOrderNoFilterTextBox.Value IsNot Nothing, " - " & .PurchaseOrderNoFilterTextBox.Value, ""), If(.ProductID.HasValue, " - " + .ProductIDFilterSelector.Value, "")),
                                                                                  .PurchaseOrderNoFilterTextBox.Value, .ProductID, .ProducerIDFilterComboBox.SelectedValue, .OrderStatusIDFilterComboBox.SelectedValue))
                ' OpenAsExcel reports failure through its return value and ErrorMessage rather
                ' than by throwing, so that case is shown here and not in the Catch blocks.
                If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                    MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                End If

            Catch ex As CacheItemException
                ' This catch comes before the general Exception catch, so a cache failure shows
                ' its own user message instead of the generic "could not be produced" text.
                MainForm.LogCustomMethodException(ex, _
                                                  "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", _
                                                  "ExportReportButton_Click")

                MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Exit Sub
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, _
                                                  "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", _
                                                  "ExportReportButton_Click")
                ' Any other failure is logged and then shown with the exception text appended to a
                ' fixed prefix.
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)

                Exit Sub
            End Try
        End With

    End Sub

    '##############################################################################################################
    '### Manipulators 
    '##############################################################################################################

    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                ' F11 and Alt+C are swallowed here and do nothing on this screen.
                If e.KeyCode = Keys.F11 Then Exit Sub
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub
                ' F4 only highlights a button and does not click it: the expand button when the
                ' expanded filter column has zero width (collapsed), otherwise the collapse
                ' button.
                If e.KeyCode = Keys.F4 Then
                    If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                End If
                ' Alt+F runs the same filter logic as the button, but only while the button's
                ' current permission is Enabled; selecting the button first moves focus there as a
                ' click would.
                If e.Alt And e.KeyCode = Keys.F Then
                    'Filter on Alt + F
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
                ' Alt+L mirrors Alt+F for the clear button under the same permission check.
                If e.Alt And e.KeyCode = Keys.L Then
                    'Clear filter on Alt + L
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' A screen data exception keeps its own error type, parameter text and user message,
            ' while any other exception is recorded under the generic Exception type.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
        Finally
            ' The Finally block tests the abort flag rather than whether an exception was caught,
            ' so a critical error is also raised if the flag was already set before this handler
            ' ran.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , _
                                             "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", _
                                             "KeyDown")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Initialises the grid lazily on first use, then reloads it through the data binder unless
    ''' nothing has changed.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        ' The reload is skipped only when all three hold: the screen has finished initialising,
        ' the grid has no pending changes and the cached grid data is still valid. Filter changes
        ' clear the cache, which forces the next call to reload.
        If _cfg.IsInitialised _
        AndAlso Not _cfg.Fields.Grid.IsDirty _
        AndAlso Grid_DATA.IsValid Then
            Exit Sub
        End If

        _cfg.DataBinder.Refresh_Grid()
        ' After a reload the grid is enabled through its dependency permission.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End Sub

    ''' <summary>
    ''' Opens the screen that belongs to the clicked grid dropdown button
    ''' </summary>
    ''' <param name="sender">The grid control object</param>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            ' Each case first checks the row's PurchaseOrderLineID and ignores rows without one,
            ' then opens the matching details screen keyed by the row's order, supplier or product
            ' ID. Unknown button names fall through and do nothing.
            Select Case buttonName
                Case "GRID_EDITPURCHASEORDERBUTTON"
                    If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                    App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters With {
                                                         .[PurchaseOrderID] = row.Value(Fields.Grid_Columns.PurchaseOrderID)}, False)
                Case "GRID_EDITSUPPLIERBUTTON"
                    If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                    App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.Supplier.Details.Configuration), New QUAVIRA.Main.Screens.Supplier.Details.SpawnParameters With {
                                                         .SupplierID = row.Value(Fields.Grid_Columns.SupplierID)}, False)
                Case "GRID_EDITPRODUCTBUTTON"
                    If row.Value(Fields.Grid_Columns.PurchaseOrderLineID) Is Nothing Then Exit Sub
                    App.MainForm.OpenScreen(GetType(Product.Details.Configuration), New Product.Details.SpawnParameters With {
                                                         .[ProductID] = row.Value(Fields.Grid_Columns.ProductID)}, False)
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Double-click reuses the permission of the first dropdown menu item to decide whether a
    ''' screen may be opened.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            'open screen for default dropdown menu item
            If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
            OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.CurrentPermissionType = PermissionType.Modal _
              AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).IsDataAction _
              AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.IsModal) Then
                ' Whichever item is first, the double-click always goes to the purchase order
                ' case.
                Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERBUTTON", row)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clearing the cache before Refresh makes the grid reload instead of reusing stale data, and
    ''' the flag is set first so Refresh sees that the filter was explicitly applied.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing

            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End With
    End Sub

    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing

            ' New spawn parameters replace whatever the screen was opened with, so opening values
            ' cannot reapply the old filters on refresh.
            _cfg.SpawnParameters = New SpawnParameters
            'reset field variables to defaults
            .PurchaseOrderNoFilterTextBox.Value = Nothing
            ' The product filter is stored twice, as the ID used for querying and as the text
            ' shown in the selector, and both must be cleared together.
            .ProductID = Nothing
            .ProductIDFilterSelector.Value = Nothing
            .ProducerIDFilterComboBox.SelectedValue = Nothing
            .OrderStatusIDFilterComboBox.SelectedValue = Nothing

            ' With the flag false, Refresh treats the screen as unfiltered.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With
    End Sub

    ''' <summary>
    ''' Collapse filter panel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' After collapsing, focus moves to the first child of the content panel. The cast requires
        ' that panel to be a TableLayoutPanel, and Controls(0) requires it to hold at least one
        ' control.
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)

    End Sub
    ''' <summary>
    ''' Expand filter panel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' After expanding, focus goes to the first filter so the user can type at once.
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub


    ''' <summary>
    ''' Opens the product selector dialog with no product preselected and copies the chosen product
    ''' back into the filter.
    ''' </summary>
    Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
        With _cfg.Fields
            result = App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters With {
                                                                       .ProductID = Nothing})
            ' On cancel, the existing product filter is left untouched.
            If result.Result = DialogResult.Cancel Then Exit Sub
            ' if user has not cancelled we use the results to populate the Product filter
            .ProductID = DirectCast(result.Fields, Product.Selector.Fields).ProductID
            ' The selector shows the product's full name, while the ID set just above is what the
            ' filter and report use.
            .ProductIDFilterSelector.Value = DirectCast(result.Fields, Product.Selector.Fields).ProductFullName
        End With

    End Sub

    ''' <summary>
    ''' The same sequence runs in each of the four filter change handlers, so a change to one should
    ''' be made to all.
    ''' </summary>
    Public Sub PurchaseOrderNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                ' Validity is written to the modal permission layer, so an invalid selection
                ' disables the filter button without touching its other permission layers.
                If _cfg.DataBinder.Filters_IsValid Then 'selection is valid
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    'selection is not valid - disable filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' Any filter change invalidates the displayed results: the cache is dropped so
                ' RefreshState sees no grid data and disables the export.
                Grid_DATA.CacheItem = Nothing

                ' During initial load the screen is not yet initialised, so the flag and content
                ' visibility are left as they are; afterwards old results are hidden until the
                ' user filters again.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", "PurchaseOrderNoFilterTextBox_TextChanged")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the product selector text changes, including when it is set from the dialog or
    ''' cleared by the clear button.
    ''' </summary>
    Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then 'selection is valid
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    'selection is not valid - disable filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", "ProductIDFilterSelector_TextChanged")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the producer selection changes, including when the clear button sets it to
    ''' Nothing.
    ''' </summary>
    Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then 'selection is valid
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    'selection is not valid - disable filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", "ProducerIDFilterComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the order status selection changes, including when the clear button sets it to
    ''' Nothing.
    ''' </summary>
    Public Sub OrderStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then 'selection is valid
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    'selection is not valid - disable filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", "OrderStatusIDFilterComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Range check run when the purchase order number box loses focus: a value outside MinValue to
    ''' MaxValue is reported and then cleared.
    ''' </summary>
    Public Sub PurchaseOrderNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            'check for values less than min values
            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
            .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                ' The custom format prints the bound as plain digits without grouping separators,
                ' so a MaxValue of 99999 appears as "99999".
                MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be less than {0:#################}", .PurchaseOrderNoFilterTextBox.MinValue), False)
                .PurchaseOrderNoFilterTextBox.Value = Nothing
            End If
            'check for values greater than max values
            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso
            .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Purchase Order No' cannot be greater than {0:#################}", .PurchaseOrderNoFilterTextBox.MaxValue), False)
                .PurchaseOrderNoFilterTextBox.Value = Nothing
            End If
        End With
    End Sub

    '##############################################################################################################
    '### State 
    '##############################################################################################################

    Protected Function GetState() As State
        ' Builds the single flag read back as HasNoGridData: true when there is no cache item or
        ' its data is empty.
        With _cfg.Fields
            Return New State( _
                (Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)) _
                )
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state and reapplies permissions. Each affected control is reset first and
    ''' then applied, so a restriction from an earlier state does not linger once data is present
    ''' again.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                'RESET ALL PERMISSIONS
                .GridTab.ControlPermissions.ResetState()
                ' Resetting the export button clears any earlier state-based disablement, so it is
                ' enabled again once grid data exists.
                .ExportReportButton.ControlPermissions.ResetState()

                ' Graph/Grid Features
                If CurrentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                'APPLY THE PERMISSIONS FOR ALL CONTROLS
                .ExportReportButton.ControlPermissions.ApplyPermissionType()

                ' The grid tab has no state-specific rule here; it is only reset and reapplied so
                ' its other permission layers take effect.
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' Errors are handled as in the other handlers: recorded on the configuration, then
            ' escalated in Finally if the abort flag is set.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As System.Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrderLine_Analysis\PurchaseOrderLine_Analysis.List\BusinessLogic.vb", "RefreshState")
            End If
        End Try
    End Sub

End Class
End Namespace
