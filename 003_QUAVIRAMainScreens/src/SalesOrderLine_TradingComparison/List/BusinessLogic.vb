#Region "Imports"

Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Security

Imports QUAVIRA.Common.Reports.SalesOrderLine_TradingComparison.PDF
Imports QUAVIRA.Common.Reports.SalesOrderLine_TradingComparisonExcel

#End Region

#Region "Namespace QUAVIRA.Main.Screens.SalesOrderLine_TradingComparison.List"

Namespace SalesOrderLine_TradingComparison.List

''' <summary>
''' Handles button, key and filter events for the trading comparison list. It reads filter values
''' from the screen's Fields and keeps the Filter and export buttons in step with the cache.
''' </summary>
Public Class BusinessLogic

#Region "Members"

    ''' <summary>
    ''' Set once in the constructor. Every handler works through this configuration and its Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only by RefreshState, so it is Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

#End Region

#Region "Properties"

    ''' <summary>
    ''' Get the current state.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            ' Returns Nothing before the first RefreshState call.
            Return _currentState
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Custom Events"

    Public Sub ExportExcelReportButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Try
                ' The Excel report takes only the selected values, never the display text. The
                ' argument order must match the Excel.Report constructor exactly, because many of
                ' the arguments share a type and a swap would not fail to compile. Checkbox flags
                ' are read through IsChecked.Value, so each must hold a value at this point.
                Dim reportHelper As New ReportHelper(New Excel.Report(.FromDate1FilterDatePicker.Value, .ToDate1FilterDatePicker.Value, .FromDate2FilterDatePicker.Value, .ToDate2FilterDatePicker.Value, .ClientTypeIDFilterComboBox.SelectedValue, .ClientID, .AccountManagerUIDFilterComboBox.SelectedValue, .FilterSaleLocationIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, .ProductTagIDFilterComboBox.SelectedValue, .ProducerIDFilterComboBox.SelectedValue, .ProductID))

                ' A False return is shown with the helper's own ErrorMessage. Exceptions go to the
                ' Catch blocks below instead.
                If Not reportHelper.OpenAsExcel((Nothing), (Nothing)) Then
                    MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                End If
            Catch ex As CacheItemException
                ' Cache errors are logged and shown to the user with their user message. The path
                ' string is only a label for the log entry.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_TradingComparison\SalesOrderLine_TradingComparison.List\BusinessLogic.vb", "ExportExcelReportButton_Click")
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                ' Any other exception is logged and its message is shown; the export does not
                ' open.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_TradingComparison\SalesOrderLine_TradingComparison.List\BusinessLogic.vb", "ExportExcelReportButton_Click")
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                Exit Sub
            End Try
        End With

    End Sub

    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Try
                ' Unlike the Excel export, the PDF report receives the display text and the value
                ' for each combo box, plus the client and product selector text. Each text/value
                ' pair must stay adjacent and in constructor order.
                Dim reportHelper As New ReportHelper(New Report(.FromDate1FilterDatePicker.Value, .ToDate1FilterDatePicker.Value, .FromDate2FilterDatePicker.Value, .ToDate2FilterDatePicker.Value, .ClientTypeIDFilterComboBox.SelectedText, .ClientTypeIDFilterComboBox.SelectedValue, .ClientIDFilterSelector.Value, .ClientID, .AccountManagerUIDFilterComboBox.SelectedText, .AccountManagerUIDFilterComboBox.SelectedValue, .FilterSaleLocationIDFilterComboBox.SelectedText, .FilterSaleLocationIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedText, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedText, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedText, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .IsAgencyFilterCheckBox.IsChecked.Value, .IsVindiesFilterCheckBox.IsChecked.Value, .IsAgencyOrVindiesFilterCheckBox.IsChecked.Value, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked.Value, .ProductTagIDFilterComboBox.SelectedText, .ProductTagIDFilterComboBox.SelectedValue, .ProducerIDFilterComboBox.SelectedText, .ProducerIDFilterComboBox.SelectedValue, .ProductIDFilterSelector.Value, .ProductID))

                If Not reportHelper.OpenAsPDF((Nothing), (Nothing)) Then
                    MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                End If
            Catch ex As CacheItemException
                ' Same handling as the Excel export: cache errors reach the user, and others are
                ' logged with their message shown.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_TradingComparison\SalesOrderLine_TradingComparison.List\BusinessLogic.vb", "ExportReportButton_Click")
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_TradingComparison\SalesOrderLine_TradingComparison.List\BusinessLogic.vb", "ExportReportButton_Click")
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                Exit Sub
            End Try
        End With

    End Sub

#End Region

#Region "Standard Events"
#Region "Screen Events"

    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg
                ' F11 and Alt+C are left alone here and return without action. In VB, = binds
                ' tighter than And, so the Alt test reads as Alt and (KeyCode = C).
                If e.KeyCode = Keys.F11 Then Return
                If e.Alt And e.KeyCode = Keys.C Then Return ' Expand/Collapse screens buttons
                If e.KeyCode = Keys.F4 Then
                    ' F4 does not toggle the panel; it only highlights the button that would. A
                    ' filter column width of 0 means the panel is collapsed, so the expand button
                    ' is highlighted.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        .Fields.FilterPanelExpandButton.Highlight()
                    Else
                        .Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Return
                End If
                If e.Alt And e.KeyCode = Keys.F Then 'Filter Filter Filter Button
                    ' The shortcut only acts when the button has Full permission. Alt+F therefore
                    ' does nothing while the button is hidden by failed validation, and a shortcut
                    ' never does more than clicking the button would.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.L Then 'Filter Filter Clear Button
                    ' Same rule as Alt+F: the clear shortcut follows the Clear button's
                    ' permission.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

            End With
        Catch ex As ScreenDataException
            ' Data errors keep their own type and user message. Anything else becomes a status
            ' line message carrying the exception.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            ' Checking the flag in Finally reports an abort set by either Catch block, as well as
            ' one set by handlers called from the shortcuts above.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

        With _cfg
            ' The grid is initialised once, on first use. Data is reloaded when the screen is not
            ' yet initialised, when the grid is dirty, or when the cached data is no longer valid.
            ' Otherwise the cached rows are shown as they are.
            If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()
            ' Do not reload the grids if the data is still valid in cache
            If Not (.IsInitialised AndAlso Not .Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                ' Reload the grids
                .DataBinder.Refresh_Grid()
                ' The grid is given Full dependency permission only after a reload, so it is not
                ' enabled over data that was never loaded.
                .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
            End If
        End With

    End Sub

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            ' Set custom filtering errors
            Dim customErrors As List(Of String) = New List(Of String)
            ' Both dates are nullable. If either is empty, the comparison gives Nothing, which If
            ' treats as False, so empty dates pass this check. Equal dates are accepted, so a
            ' one-day period such as 05/03 to 05/03 is valid.
            If .FromDate1FilterDatePicker.Value > .ToDate1FilterDatePicker.Value Then
                customErrors.Add("'1st From Date' cannot be after '1st To Date'")
            End If
            If .FromDate2FilterDatePicker.Value > .ToDate2FilterDatePicker.Value Then
                customErrors.Add("'2nd From Date' cannot be after '2nd To Date'")
            End If
            ' Validate custom filters
            If customErrors.Count > 0 Then
                ' All date errors are shown in one message, one per line, and nothing is reloaded.
                ' The previous grid and cache are left as they were.
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, customErrors))
                Exit Sub
            End If

            ' Force reload, even when the filters have not been changed
            Grid_DATA.CacheItem = Nothing

            ' The flag is set only here. Every filter change and the Clear button reset it to
            ' False, so it is True only while the grid reflects an explicit Filter click.
            _cfg.IsFilterButtonClicked = True

            ' Reload the screen
            _cfg.Refresh()
        End With

    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' The cache is dropped first, so the refresh below cannot show rows loaded under the
            ' old filters.
            Grid_DATA.CacheItem = Nothing

            ' A new SpawnParameters instance replaces the one the screen holds, so values passed
            ' in when the screen was opened are not reapplied.
            _cfg.SpawnParameters = New SpawnParameters()
            .FromDate1FilterDatePicker.Value = Nothing
            .ToDate1FilterDatePicker.Value = Nothing
            .FromDate2FilterDatePicker.Value = Nothing
            .ToDate2FilterDatePicker.Value = Nothing
            .ClientTypeIDFilterComboBox.SelectedValue = Nothing
            ' ClientID is the value passed to both reports, while the selector only shows the
            ' name. The two must always be cleared or set together.
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
            ' The sale location combo is reset to -1, not Nothing like the other combo boxes. Keep
            ' this value in step with what the reports receive as its SelectedValue.
            .FilterSaleLocationIDFilterComboBox.SelectedValue = -1

            .ProductTypeIDFilterComboBox.SelectedValue = Nothing
            .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
            .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
            .IsOrganicFilterCheckBox.IsChecked = False
            .IsBiodynamicFilterCheckBox.IsChecked = False
            .IsFineWineFilterCheckBox.IsChecked = False
            .IsSparklingFilterCheckBox.IsChecked = False
            .IsVegetarianFilterCheckBox.IsChecked = False
            .IsVeganFilterCheckBox.IsChecked = False
            .IsAgencyFilterCheckBox.IsChecked = False
            .IsVindiesFilterCheckBox.IsChecked = False
            .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
            .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
            .ProductTagIDFilterComboBox.SelectedValue = Nothing
            .ProducerIDFilterComboBox.SelectedValue = Nothing

            ' ProductID and the selector text are a pair, as with the client fields.
            .ProductID = Nothing
            .ProductIDFilterSelector.Value = Nothing

            ' Cleared filters have not been applied yet, so the flag goes back to False before the
            ' refresh.
            _cfg.IsFilterButtonClicked = False

            ' Reload the screen
            _cfg.Refresh()
        End With

    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' Focus moves to the first control of the content panel. That panel must be a
        ' TableLayoutPanel with at least one control, or the cast or Item(0) throws.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        ' After expanding, focus goes to the first filter so keyboard entry can start immediately.
        _cfg.SelectFirstFilter()

    End Sub

#End Region
#Region "Event Handlers"

    Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' The dialog opens with no client preselected. Any result other than Cancel is taken
            ' as a pick.
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})
            If result.Result <> DialogResult.Cancel Then
                ' Both the ID and the display name come from the dialog's fields. Cancel leaves
                ' the previous client filter untouched.
                .ClientID = CType(result.Fields, Screens.Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(result.Fields, Screens.Client.Selector.Fields).ClientName
            End If
        End With
    End Sub

    Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' The product selector is opened with the current product filters as Main_ values and
            ' no product preselected. This is why every change to those filters clears the product
            ' pick.
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Product.Selector.Configuration), New Screens.Product.Selector.SpawnParameters With {.Main_IsAgency = _cfg.Fields.IsAgencyFilterCheckBox.IsChecked, .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked, .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked, .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked, .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked, .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked, .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked, .Main_IsVindies = _cfg.Fields.IsVindiesFilterCheckBox.IsChecked, .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue, .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue, .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue, .Main_ProductTagID = _cfg.Fields.ProductTagIDFilterComboBox.SelectedValue, .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue, .ProductID = Nothing})
            If result.Result <> DialogResult.Cancel Then
                ' ProductID is the filter value, and ProductFullName is only what the selector
                ' displays.
                .ProductID = CType(result.Fields, Screens.Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = CType(result.Fields, Screens.Product.Selector.Fields).ProductFullName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Every filter change handler follows the same steps. It shows or hides the Filter button from
    ''' Filters_IsValid, drops the cached grid data, hides the results once the screen is
    ''' initialised, then refreshes state. The cache is Nothing afterwards, so RefreshState hides
    ''' both export buttons until Filter is pressed again. Exports are therefore only offered for
    ''' the filters last applied to the grid.
    ''' </summary>
    Public Sub FromDate1FilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' A hidden Filter button also blocks the Alt+F shortcut in KeyDown, which checks
                ' for Full permission before acting.
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    ' This is skipped before initialisation, so filling the filters while the
                    ' screen is set up does not hide the panel or reset the flag.
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the FromDate1 handler: the date pair is checked by Filters_IsValid, and the
    ''' cache and results are dropped.
    ''' </summary>
    Public Sub ToDate1FilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub FromDate2FilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ToDate2FilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the date handlers. The client type has no dependent combo to reload.
    ''' </summary>
    Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Like the product selector handler, this one does not clear ClientID, because the text
    ''' changes when a client is picked.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the other filter handlers. The sale location has no dependent filters.
    ''' </summary>
    Public Sub FilterSaleLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If

                ' Category is cleared before its list is rebuilt, so a category chosen under the
                ' previous product type never stays selected. Subcategory is handled the same way
                ' when category changes.
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Categories are loaded for the selected product type only. The result is kept
                    ' in FILTER_PANEL_DATA so it can be checked before use.
                    FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                    ' A failed load is raised as ScreenDataException. The Catch below turns it
                    ' into abort-and-close, and the Finally reports it as a critical screen error.
                    If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
                    End If
                    ' IsSuppressEvents is raised only around the Initialize call and lowered on
                    ' the line after it. Any code added between the two runs with it raised.
                    WFSV.IsSuppressEvents = True
                    .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                    WFSV.IsSuppressEvents = False
                    ' Category becomes editable only once a product type is chosen. Without a type
                    ' it is cleared and read-only below.
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Else
                    ' No product type means no category list at all, not an unfiltered one.
                    .ProductCategoryIDFilterComboBox.Clear()
                    .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Readonly
                End If
                ' The product pick is cleared because the product selector is opened with the
                ' current product filters. A product chosen under the old filters may not match
                ' the new ones. The selector button stays enabled, so a new pick can be made
                ' straight away.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If

                ' Same cascade as product type: subcategory is cleared before its list is rebuilt
                ' for the new category.
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Subcategories are loaded for the selected category only. A failure aborts
                    ' the screen the same way as the category load.
                    FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                    If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
                    End If
                    ' Suppression covers only Initialize, as in the product type handler.
                    WFSV.IsSuppressEvents = True
                    .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                    WFSV.IsSuppressEvents = False
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Else
                    ' Without a category, subcategory is emptied and made read-only.
                    .ProductSubCategoryIDFilterComboBox.Clear()
                    .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Readonly
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Subcategory has nothing depending on it except the product pick, so only that is
                ' cleared here.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Each product attribute checkbox clears the product pick, because these flags are
                ' passed to the product selector as Main_ values.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ProductTagIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other product filter handlers, this one does not clear ProductID. It reacts to
    ''' the product pick itself, and clearing it here would undo the selection just made.
    ''' </summary>
    Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If Not _cfg.DataBinder.Filters_IsValid Then
                    ' Validation rules not met. Disable Filter button
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                Else
                    ' Validation rules met. Enable/Show Filter button. (Leave to 'Filter' button handler to decide whether or not transmission to cache datalayer is necessary)
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                End If
                ' Force reload, even when the filters have not been changed
                Grid_DATA.CacheItem = Nothing

                ' Hide the main tab if it is showing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Update all values that could influence the status
                Me.RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Out-of-range dates are caught when focus leaves the picker, not on every keystroke. With a
    ''' MinValue of 01/01/2000, an entry of 31/12/1999 shows "cannot be before 01/01/2000" and
    ''' empties the field.
    ''' </summary>
    Public Sub FromDate1FilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Handle validation within valid criteria
            If .FromDate1FilterDatePicker.Value.HasValue AndAlso .FromDate1FilterDatePicker.Value < .FromDate1FilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'1st From Date' cannot be before {0:dd/MM/yyyy}", .FromDate1FilterDatePicker.MinValue))
                ' Once the value is cleared, HasValue is False, so the upper-bound check below is
                ' skipped. The user never gets two messages for one entry.
                .FromDate1FilterDatePicker.Value = Nothing
            End If
            If .FromDate1FilterDatePicker.Value.HasValue AndAlso .FromDate1FilterDatePicker.Value > .FromDate1FilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'1st From Date' cannot be after {0:dd/MM/yyyy}", .FromDate1FilterDatePicker.MaxValue))
                .FromDate1FilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same bounds check as FromDate1, using this picker's own MinValue and MaxValue.
    ''' </summary>
    Public Sub ToDate1FilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Handle validation within valid criteria
            If .ToDate1FilterDatePicker.Value.HasValue AndAlso .ToDate1FilterDatePicker.Value < .ToDate1FilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'1st To Date' cannot be before {0:dd/MM/yyyy}", .ToDate1FilterDatePicker.MinValue))
                .ToDate1FilterDatePicker.Value = Nothing
            End If
            If .ToDate1FilterDatePicker.Value.HasValue AndAlso .ToDate1FilterDatePicker.Value > .ToDate1FilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'1st To Date' cannot be after {0:dd/MM/yyyy}", .ToDate1FilterDatePicker.MaxValue))
                .ToDate1FilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same bounds check for the second period's start date.
    ''' </summary>
    Public Sub FromDate2FilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Handle validation within valid criteria
            If .FromDate2FilterDatePicker.Value.HasValue AndAlso .FromDate2FilterDatePicker.Value < .FromDate2FilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'2nd From Date' cannot be before {0:dd/MM/yyyy}", .FromDate2FilterDatePicker.MinValue))
                .FromDate2FilterDatePicker.Value = Nothing
            End If
            If .FromDate2FilterDatePicker.Value.HasValue AndAlso .FromDate2FilterDatePicker.Value > .FromDate2FilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'2nd From Date' cannot be after {0:dd/MM/yyyy}", .FromDate2FilterDatePicker.MaxValue))
                .FromDate2FilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same bounds check for the second period's end date.
    ''' </summary>
    Public Sub ToDate2FilterDatePicker_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Handle validation within valid criteria
            If .ToDate2FilterDatePicker.Value.HasValue AndAlso .ToDate2FilterDatePicker.Value < .ToDate2FilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'2nd To Date' cannot be before {0:dd/MM/yyyy}", .ToDate2FilterDatePicker.MinValue))
                .ToDate2FilterDatePicker.Value = Nothing
            End If
            If .ToDate2FilterDatePicker.Value.HasValue AndAlso .ToDate2FilterDatePicker.Value > .ToDate2FilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'2nd To Date' cannot be after {0:dd/MM/yyyy}", .ToDate2FilterDatePicker.MaxValue))
                .ToDate2FilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

#End Region
#End Region

#Region "State"

    ''' <summary>
    ''' The state depends only on whether grid data is cached and non-empty, not on which filters
    ''' are set.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            ' The flag is True when nothing is cached or the cached data is empty. After any
            ' filter change or Clear, the cache is Nothing, so it is True until the next reload.
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
        End With

    End Function

    ''' <summary>
    ''' Permissions follow a fixed order: reset, set state restrictions, then apply. Applying
    ''' without the reset would keep a Hidden state from an earlier call after data arrives.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields
                ' Gather current screen state
                _currentState = GetState()

                ' Reset permissions
                .MainTab.ControlPermissions.ResetState()

                ' Resetting first lets the export buttons reappear once data is loaded.
                .ExportExcelReportButton.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()

                ' If no data to print or export disable export buttons
                If _currentState.HasNoGridData Then .ExportExcelReportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                ' With no grid data, both exports are hidden, so a report is only offered when
                ' there are rows to print.
                If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                ' Apply permissions to effect state
                .ExportExcelReportButton.ControlPermissions.ApplyPermissionType()
                ' The state set above has no effect on the button until it is applied.
                .ExportReportButton.ControlPermissions.ApplyPermissionType()

                ' MainTab is reset first and applied last, after the export buttons it contains.
                .MainTab.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.StatusLineInfoMessage, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

End Class

End Namespace

#End Region
