Imports System.Collections.Generic
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports.SupplierInvoice.Excel
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Supplier
Imports QUAVIRA.Main.Screens.Supplier.Selector
Imports QUAVIRA.Main.Screens.SupplierInvoice.Editor
Imports QUAVIRA.Main.Screens.SupplierInvoice_Balance.Details

Namespace SupplierInvoice.List
  ''' <summary>
  ''' Event handling and screen state for the supplier invoice list. Each filter change empties the
  ''' grid cache and updates the Filter and Export buttons. Filter and Clear trigger the refresh.
  ''' </summary>
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    Private _currentState As State

#Region "State Info"
    ''' <summary>
    ''' Replaced on every RefreshState. It is Nothing until RefreshState has run once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal config As Configuration)
      Me._cfg = config
    End Sub
#End Region

#Region "One-Time Button Event Handlers"

    Public Sub ADDSUPPLIERINVOICEBUTTON_Click(sender As Object, e As EventArgs)
      With Me._cfg.Fields
        ' The current filter supplier is passed so a new invoice can start with that supplier.
        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.SupplierID = Me._cfg.Fields.SupplierID})
        Dim editorFields As Editor.Fields = CType(result.Fields, Editor.Fields)

        ' The balance details open only after a non-cancelled dialog that ends with a supplier.
        If result.Result <> DialogResult.Cancel Then
          'Open SupplierInvoice_Balance Details Screen for the current Supplier
          If editorFields.SupplierID.HasValue Then
            MainForm.OpenScreen(GetType(SupplierInvoice_Balance.Details.Configuration),
                                New SupplierInvoice_Balance.Details.SpawnParameters() _
                                                          With {.SupplierID = editorFields.SupplierID})
          End If
        End If

      End With
    End Sub

#End Region

#Region "Repeatable Button Event handlers"

#Region "Export To Excel"
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
      Dim reportHelper As ReportHelper
      With Me._cfg.Fields
        Try
          ' The filters are read from the controls at click time. Because any filter change
          ' empties the cache and denies Export, they normally match the rows shown. The supplier
          ' comes from SupplierID, not the selector text.
          reportHelper = New ReportHelper(New Report(CStr(.DBSearchTextFilterTextBox.Value),
                                                                 .SupplierID,
                                                                 .CurrencyIDFilterComboBox.SelectedValue,
                                                                 .DateFromFilterDatePicker.Value,
                                                                 .DateToFilterDatePicker.Value))

          If Not reportHelper.OpenAsExcel() Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
          End If

        Catch ex As CacheItemException
          MainForm.LogCustomMethodException(ex)
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)

        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
        End Try
      End With
    End Sub
#End Region

    Public Sub KeyDown(e As KeyEventArgs)

      Try
        With Me._cfg
          ' F11 and Alt+C take no action on this screen.
          If e.KeyCode = Keys.F11 Then
            Exit Sub
          ElseIf ((e.Alt) And (e.KeyCode = Keys.C)) Then
            Exit Sub
          ElseIf e.KeyCode = Keys.F4 Then
            ' A zero-width expanded filter column means the panel is collapsed, so F4 points at
            ' whichever button would toggle it.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()

            End If
            Exit Sub
          ElseIf ((e.Alt) And (e.KeyCode = Keys.F)) Then
            ' The permission is checked so the shortcut cannot run a filter the Filter button
            ' itself would refuse.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType =
            CloudStreet.WinForms.Security.PermissionType.Allowed Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          ElseIf ((e.Alt) And (e.KeyCode = Keys.L)) Then
            ' Same permission guard as Alt+F, so Clear cannot be reached by shortcut when its
            ' button is denied.
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType =
            CloudStreet.WinForms.Security.PermissionType.Allowed Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If
        End With

      Catch ex As ScreenDataException
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.CommonExceptionErrorTypes.InternalError, , ex)

      Finally

        ' Both catch blocks only flag the abort. The screen is closed here, once, whichever
        ' exception occurred.
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If

      End Try

    End Sub
#End Region


#Region "Grid Documents Tab"

    ''' <summary>
    ''' RefreshGrids_GridTab
    ''' If grid isnt initialized, do that
    ''' If grid isnt dirty and the screen is initialized, dont refresh (no data change) so just exit
    ''' Else refresh the grid value and data
    ''' Force setting of dependency field. Grid tab tried to delay setting this but broke PermissionType.Allowed handling of other method calls withint screen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

      'Refreshes the grid if it is dirty or if it hasn't been initialised
      If Not Me._cfg.Fields.Grid.IsInitialised Then
        Me._cfg.Fields.Grid.Initialise()
      End If

      ' The grid is rebound whenever any of these fails: the screen is not yet initialised, the
      ' grid is dirty, or the cached data is not valid.
      If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
        Exit Sub
      Else
        Me._cfg.DataBinder.Refresh_Grid()
        Me._cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed 'force setting of dependency field (perm types set in config)
      End If

    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      With Me._cfg.Fields

        Select Case buttonName
          Case "GRID_EDITSUPPLIERINVOICEBUTTON"
            ' Rows with no SupplierID do nothing, even though the editor is opened by InvoiceID.
            If row.Value(Fields.Grid_Columns.SupplierID) IsNot Nothing Then
              Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.InvoiceID = CType(row.Value(Fields.Grid_Columns.InvoiceID), Integer?)})
              Dim wasUpdated As Boolean = result.Result <> DialogResult.Cancel
              ' The ?. makes a missing result.Fields give Nothing, which becomes False in a
              ' Boolean, so the balance screen is then skipped rather than failing.
              Dim isSaved As Boolean = CType(result.Fields, Editor.Fields)?.SupplierID.HasValue
              ' Both flags are needed: a non-cancel result with no SupplierID still opens nothing.
              If wasUpdated And isSaved Then
                MainForm.OpenScreen(GetType(SupplierInvoice_Balance.Details.Configuration),
                                    New SupplierInvoice_Balance.Details.SpawnParameters() _
                                                              With {.SupplierID = CType(result.Fields, Editor.Fields).SupplierID})
              End If
            End If
        End Select

      End With

    End Sub

    ''' <summary>
    ''' Grid_DoubleRowClick
    ''' Open the screen and load form
    ''' </summary>
    ''' <param name="sender"></param><param name="row"></param>
    ''' <remarks></remarks>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
      With Me._cfg.Fields
        ' AndAlso binds tighter than OrElse, so this reads as Allowed OR (AllowedModal AND not a
        ' data action AND not modal). Add parentheses before changing either side.
        If Fields.Grid_Columns.EditSupplierInvoiceButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed OrElse
           Fields.Grid_Columns.EditSupplierInvoiceButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.AllowedModal AndAlso
           Not Fields.Grid_Columns.EditSupplierInvoiceButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditSupplierInvoiceButton.ControlPermissions.IsModal Then
          Me.Grid_ButtonClick(sender, "GRID_EDITSUPPLIERINVOICEBUTTON", row)
        End If
      End With
    End Sub

#End Region


#Region "Filter Panel Button Event Handlers"

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
      With Me._cfg.Fields

        Dim errorMessages As New List(Of String)

        ' Only checked when both dates are set; an open-ended range on either side passes.
        If (CType(.DateFromFilterDatePicker.Value, DateTime?).HasValue And
            CType(.DateToFilterDatePicker.Value, DateTime?).HasValue) _
            AndAlso (CType(.DateFromFilterDatePicker.Value, DateTime?) > CType(.DateToFilterDatePicker.Value, DateTime?)) Then
          ' Errors are collected and shown together in one message box before anything is
          ' refreshed.
          errorMessages.Add("'From Date' cannot be after 'To Date'")
        End If

        ' Check there are no Error messages, if there were some display them
        If errorMessages.Count > 0 Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errorMessages))
          Exit Sub
        End If

        'Remove the cache
        Grid_DATA.CacheItem = Nothing

        ' The cache was cleared just above, so Refresh cannot reuse rows loaded under the previous
        ' filters.
        Me._cfg.IsFilterButtonClicked = True
        Me._cfg.Refresh()

      End With
    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With Me._cfg.Fields

        'Remove the cache
        Grid_DATA.CacheItem = Nothing

        'Remove all parameters
        Me._cfg.SpawnParameters = New SpawnParameters()

        .DBSearchTextFilterTextBox.Value = Nothing
        ' SupplierID and the selector text are held separately, so both must be cleared together.
        .SupplierID = Nothing
        .SupplierIDFilterSelector.Value = Nothing
        .CurrencyIDFilterComboBox.SelectedValue = Nothing
        ' The default range is the 30 days up to SysDate. If SysDate is Nothing, the ?. leaves
        ' both pickers empty, which means no date limit.
        .DateFromFilterDatePicker.Value = QUAVIRA.Common.Helpers.RENNONOR.SysDate?.AddDays(-30)
        .DateToFilterDatePicker.Value = QUAVIRA.Common.Helpers.RENNONOR.SysDate
        ' Unlike FilterButton_Click, the flag is cleared before Refresh.
        Me._cfg.IsFilterButtonClicked = False

        Me._cfg.Refresh()

      End With
    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)

      ' Focus moves into the content panel so it does not stay on a control in the collapsed
      ' filter panel.
      Me._cfg.SelectNextControl(CType(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)

      ' After expanding, focus starts at the first filter.
      Me._cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "Filter Panel Selector Event Handlers"

#Region "User-interactive filters screen popups"

    Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
      With Me._cfg.Fields
        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
        If result.Result <> DialogResult.Cancel Then
          ' The ID is what the export and filters use; the name is for display only. Cancelling
          ' keeps the previous supplier.
          .SupplierID = CType(result.Fields, Supplier.Selector.Fields).SupplierID
          .SupplierIDFilterSelector.Value = CType(result.Fields, Supplier.Selector.Fields).SupplierName
        End If
      End With
    End Sub

#End Region

#Region "Textbox, Combo and auto-complete filter controls TextChanged and Validation events"

#Region "DBSearchTextFilterTextBox TextChanged event"
    ''' <summary>
    ''' Handles the TextChanged event for the 'DBSearchTextFilterTextBox' control on the CloudStreet datasource for the current screen.
    ''' Sets the permission on the control used to activate or deactivate the corresponding Filter Button depending on whether there are valid filters
    ''' </summary>
    ''' <param name="sender">The 'DBSearchTextFilterTextBox' filter text box</param>
    ''' <param name="e">The EventArgs for the event.</param>
    ''' <remarks>Should be called whenever the 'DBSearchTextFilterTextBox' property value changes</remarks>
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With Me._cfg.Fields

          ' Filter button availability follows Filters_IsValid on every change, so invalid filter
          ' input disables it at once.
          If Me._cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Denied
          End If

          'Remove the cache
          Grid_DATA.CacheItem = Nothing

          ' During screen setup, values loaded into the filters must not reset the filter flag or
          ' hide the content panel.
          If Me._cfg.IsInitialised Then
            Me._cfg.IsFilterButtonClicked = False
            Me._cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As ScreenDataException
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.CommonExceptionErrorTypes.InternalError, , ex)
      Finally
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If
      End Try
    End Sub
#End Region

#Region "SupplierIDFilterSelector TextChanged event"
    ''' <summary>
    ''' Handles the TextChanged event for the 'SupplierIDFilterSelector' control on the CloudStreet datasource for the current screen.
    ''' Sets the permission on the control used to activate or deactivate the corresponding Filter Button depending on whether there are valid filters
    ''' </summary>
    ''' <param name="sender">The 'SupplierIDFilterSelector' filter text box</param>
    ''' <param name="e">The EventArgs for the event.</param>
    ''' <remarks>Should be called whenever the 'SupplierIDFilterSelector' property value changes</remarks>
    Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With Me._cfg.Fields

          ' Same steps as DBSearchTextFilterTextBox_TextChanged. Keep the five filter handlers in
          ' step when changing one.
          If Me._cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Denied
          End If

          'Remove the cache
          Grid_DATA.CacheItem = Nothing

          If Me._cfg.IsInitialised Then
            Me._cfg.IsFilterButtonClicked = False
            Me._cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As ScreenDataException
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.CommonExceptionErrorTypes.InternalError, , ex)
      Finally
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If
      End Try
    End Sub
#End Region

#Region "CurrencyIDFilterComboBox SelectedValueChanged event"
    ''' <summary>
    ''' Handles the SelectedValueChanged event for the 'CurrencyIDFilterComboBox' control on the CloudStreet datasource for the current screen.
    ''' Sets the permission on the control used to activate or deactivate the corresponding Filter Button depending on whether there are valid filters
    ''' </summary>
    ''' <param name="sender">The 'CurrencyIDFilterComboBox' filter text box</param>
    ''' <param name="e">The EventArgs for the event.</param>
    ''' <remarks>Should be called whenever the 'CurrencyIDFilterComboBox' property value changes</remarks>
    Public Sub CurrencyIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With Me._cfg.Fields

          If Me._cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Denied
          End If

          'Remove the cache
          Grid_DATA.CacheItem = Nothing

          If Me._cfg.IsInitialised Then
            Me._cfg.IsFilterButtonClicked = False
            Me._cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As ScreenDataException
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.CommonExceptionErrorTypes.InternalError, , ex)
      Finally
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If
      End Try
    End Sub
#End Region

#Region "DateFromFilterDatePicker ValueChanged event"
    ''' <summary>
    ''' Handles the ValueChanged event for the 'DateFromFilterDatePicker' control on the CloudStreet datasource for the current screen.
    ''' Sets the permission on the control used to activate or deactivate the corresponding Filter Button depending on whether there are valid filters
    ''' </summary>
    ''' <param name="sender">The 'DateFromFilterDatePicker' filter text box</param>
    ''' <param name="e">The EventArgs for the event.</param>
    ''' <remarks>Should be called whenever the 'DateFromFilterDatePicker' property value changes</remarks>
    Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With Me._cfg.Fields

          If Me._cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Denied
          End If

          'Remove the cache
          Grid_DATA.CacheItem = Nothing

          If Me._cfg.IsInitialised Then
            Me._cfg.IsFilterButtonClicked = False
            Me._cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As ScreenDataException
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.CommonExceptionErrorTypes.InternalError, , ex)
      Finally
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If
      End Try
    End Sub
#End Region

#Region "DateToFilterDatePicker ValueChanged event"
    ''' <summary>
    ''' Handles the ValueChanged event for the 'DateToFilterDatePicker' control on the CloudStreet datasource for the current screen.
    ''' Sets the permission on the control used to activate or deactivate the corresponding Filter Button depending on whether there are valid filters
    ''' </summary>
    ''' <param name="sender">The 'DateToFilterDatePicker' filter text box</param>
    ''' <param name="e">The EventArgs for the event.</param>
    ''' <remarks>Should be called whenever the 'DateToFilterDatePicker' property value changes</remarks>
    Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With Me._cfg.Fields

          If Me._cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Denied
          End If

          'Remove the cache
          Grid_DATA.CacheItem = Nothing

          If Me._cfg.IsInitialised Then
            Me._cfg.IsFilterButtonClicked = False
            Me._cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch ex As ScreenDataException
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.CommonExceptionErrorTypes.InternalError, , ex)
      Finally
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If
      End Try
    End Sub
#End Region

#Region "DateFromFilterDatePicker Leave event"
    ''' <summary>
    ''' Handles the Leave event for the 'DateFromFilterDatePicker' control on the CloudStreet datasource for the current screen.
    ''' Check the value is not earlier than MinValue or later than MaxValue
    ''' </summary>
    ''' <param name="sender">The 'DateFromFilterDatePicker' filter text box</param>
    ''' <param name="e">The EventArgs for the event.</param>
    ''' <remarks>Should be called whenever the 'DateFromFilterDatePicker' control loses focus</remarks>
    Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With Me._cfg.Fields

        'Complain if the value is earlier than MinValue or later than MaxValue.
        If CType(.DateFromFilterDatePicker.Value, DateTime?) IsNot Nothing AndAlso CType(.DateFromFilterDatePicker.Value, DateTime?) <
           CType(.DateFromFilterDatePicker.MinValue, DateTime) Then
          ' The date is shown as dd/MM/yyyy whatever the user's culture.
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", CType(.DateFromFilterDatePicker.MinValue, DateTime)))
          .DateFromFilterDatePicker.Value = Nothing
        End If

        If CType(.DateFromFilterDatePicker.Value, DateTime?) IsNot Nothing AndAlso CType(.DateFromFilterDatePicker.Value, DateTime?) >
           CType(.DateFromFilterDatePicker.MaxValue, DateTime) Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", CType(.DateFromFilterDatePicker.MaxValue, DateTime)))
          .DateFromFilterDatePicker.Value = Nothing
        End If

      End With
    End Sub
#End Region

#Region "DateToFilterDatePicker Leave event"
    ''' <summary>
    ''' Handles the Leave event for the 'DateToFilterDatePicker' control on the CloudStreet datasource for the current screen.
    ''' Check the value is not earlier than MinValue or later than MaxValue
    ''' </summary>
    ''' <param name="sender">The 'DateToFilterDatePicker' filter text box</param>
    ''' <param name="e">The EventArgs for the event.</param>
    ''' <remarks>Should be called whenever the 'DateToFilterDatePicker' control loses focus</remarks>
    Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
      With Me._cfg.Fields

        'Complain if the value is earlier than MinValue or later than MaxValue.
        If CType(.DateToFilterDatePicker.Value, DateTime?) IsNot Nothing AndAlso CType(.DateToFilterDatePicker.Value, DateTime?) <
           CType(.DateToFilterDatePicker.MinValue, DateTime) Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", CType(.DateToFilterDatePicker.MinValue, DateTime)))
          .DateToFilterDatePicker.Value = Nothing
        End If

        If CType(.DateToFilterDatePicker.Value, DateTime?) IsNot Nothing AndAlso CType(.DateToFilterDatePicker.Value, DateTime?) >
           CType(.DateToFilterDatePicker.MaxValue, DateTime) Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", CType(.DateToFilterDatePicker.MaxValue, DateTime)))
          .DateToFilterDatePicker.Value = Nothing
        End If

      End With
    End Sub
#End Region

#End Region

#End Region


#Region "Screen State"

    Protected Function GetState() As State
      With Me._cfg.Fields
        Return New State(
    Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
      End With
    End Function

    Public Sub RefreshState()

      Try
        With Me._cfg.Fields

          Me._currentState = GetState()

          ' Reset comes first so a denial left over from an earlier empty grid is lifted once data
          ' exists again.
          .GridTab.ControlPermissions.ResetState()
          .ExportReportButton.ControlPermissions.ResetState()

          ' Export is only available while the grid holds data.
          If Me._currentState.HasNoGridData Then
            .ExportReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Denied
          End If

          ' Apply runs after StatePermissionType is set, otherwise the denial would not show on
          ' the button.
          .ExportReportButton.ControlPermissions.ApplyPermissionType()
          .GridTab.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As ScreenDataException
        Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me._cfg.SetAbortAndClose(CloudStreet.CommonExceptionErrorTypes.InternalError, , ex)
      Finally
        If Me._cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me._cfg)
        End If
      End Try
    End Sub

#End Region

  End Class
End Namespace
