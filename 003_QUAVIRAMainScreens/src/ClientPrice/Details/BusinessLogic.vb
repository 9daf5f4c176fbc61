' Runs the client price screen's behaviour: button clicks, keyboard shortcuts, grid edits and
' filter changes. Every handler works through the Configuration passed to the constructor, which
' holds the fields, the data binder, the refresh and the abort handling. Filter changes clear the
' cached results held in ClientPriceGrid_DATA and ClientPrice_InternalGrid_DATA, mark the filters
' as not applied, hide the content panel, and call RefreshState, which rebuilds a State from those
' caches and sets the toolbar buttons from it. Grid edits rewrite each row's validity column, and
' ClientPrice_RefreshControlPermissions then locks or unlocks the rest of the application while
' there are unsaved changes. Save goes through the data binder and then refreshes either the whole
' screen or only the grid.
Imports System.ComponentModel
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Controls
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Reports
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.SalesOrder.Details
Imports QUAVIRA.Main.Screens.Client.Selector
Imports QUAVIRA.Main.Screens.Supplier.Selector
Imports QUAVIRA.Main.Screens.Product.Selector

Namespace ClientPrice.Details
''' <summary>
''' Keeps nothing of its own beyond the configuration and the last computed State, so every handler
''' reads and writes controls through _cfg.Fields.
''' </summary>
Public Class BusinessLogic
  ''' <summary>
  ''' Screen context set once in the constructor; fields, data binder, Refresh and abort-and-close
  ''' handling are all reached through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Last State built by GetState inside RefreshState; it stays Nothing until RefreshState first
  ''' runs.
  ''' </summary>
  Private _currentState As State

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Returns the snapshot from the most recent RefreshState rather than recomputing it, so it can
  ''' lag behind the caches until the next filter change or explicit RefreshState call.
  ''' </summary>
  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property

  ''' <summary>
  ''' A tab switch reloads the screen through the configuration instead of refreshing only the tab
  ''' that became visible.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As System.EventArgs)
    _cfg.Refresh()
  End Sub


#Region "CUSTOM METHODS: Buttons"

  ''' <summary>
  ''' Opens the client price editor as a dialog, seeded with the client and product IDs currently
  ''' set by the filter selectors; either ID may be Nothing when no selection was made.
  ''' </summary>
  Public Sub ADDCLIENTPRICEBUTTON_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .ProductID = _cfg.Fields.ProductID})

      ' The screen is left alone after the dialog when the data binder reports unsaved changes;
      ' refresh and refocus only happen when it is clean.
      If _cfg.DataBinder.IsDirty = False Then
        ' If dialog successful then refresh the screen
        If screenResult.Result <> Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
          _cfg.Refresh()
        End If

        ' A cancelled dialog moves focus back to the first filter; when Cancel came with
        ' row-version validation, both this and the refresh above run.
        If screenResult.Result = Windows.Forms.DialogResult.Cancel Then
          _cfg.SelectFirstFilter()
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Opens the sales order generator for the currently filtered client, then opens the resulting
  ''' sales order's details screen if one was created.
  ''' </summary>
  Public Sub ADDSALESORDER_GENERATEBUTTON_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrder_Generate.Editor.Configuration), New Screens.SalesOrder_Generate.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})

      ' The cast runs before the result is checked, so it is made for cancelled dialogs too; the
      ' Cancel test below comes first in the AndAlso, so SalesOrderID is only read when the dialog
      ' was not cancelled.
      Dim generateFields As Screens.SalesOrder_Generate.Editor.Fields = CType(screenResult.Fields, Screens.SalesOrder_Generate.Editor.Fields)
      ' A dialog that finishes without Cancel but leaves SalesOrderID empty opens nothing, so both
      ' conditions are needed before navigating.
      If screenResult.Result <> Windows.Forms.DialogResult.Cancel AndAlso generateFields.SalesOrderID.HasValue Then
        MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrder.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = generateFields.SalesOrderID})
      End If
    End With
  End Sub

  ''' <summary>
  ''' Builds the client-facing Excel report from the filter controls, not from the grid rows.
  ''' RefreshState disables this button whenever the client price cache is cleared, which every
  ''' filter change does, so the values passed here normally match those that loaded the grid.
  ''' </summary>
  Public Sub ExportClientPrice_ClientReportButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      Try
        ' The report takes 22 positional arguments in this order: search text, client, price
        ' group, supplier, the four agency/Vindies flags, type, category, subcategory, six product
        ' attribute flags, producer, product, min and max strength, account manager; adding a
        ' filter means keeping this order in step with the internal report below.
        Dim reportHelper As ReportHelper = New ReportHelper(New ClientPrice_Client.Excel.Report(.DBSearchTextFilterTextBox.Value, .ClientID, .ClientPriceGroupIDFilterComboBox.SelectedValue, .SupplierID, .IsAgencyFilterCheckBox.IsChecked, .IsVindiesFilterCheckBox.IsChecked, .IsAgencyOrVindiesFilterCheckBox.IsChecked, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked, .IsBiodynamicFilterCheckBox.IsChecked, .IsFineWineFilterCheckBox.IsChecked, .IsSparklingFilterCheckBox.IsChecked, .IsVegetarianFilterCheckBox.IsChecked, .IsVeganFilterCheckBox.IsChecked, .ProducerIDFilterComboBox.SelectedValue, .ProductID, .MinProductStrengthFilterTextBox.Value, .MaxProductStrengthFilterTextBox.Value, .AccountManagerUIDFilterComboBox.SelectedValue))

        ' OpenAsExcel signals failure by returning False with ErrorMessage filled in, rather than
        ' by throwing, so both paths must be handled.
        If reportHelper.OpenAsExcel() = False Then
          MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
        End If
      Catch err As CacheItemException
        Main.MainForm.LogCustomMethodException(err)
        MessageBoxHelper.ShowOK(err.UserErrorMessage)
        Exit Sub
      Catch err As Exception
        Main.MainForm.LogCustomMethodException(err)
        MessageBoxHelper.ShowOK("The report could not be produced: " & err.Message)
        Exit Sub
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Same flow as the client report, but builds the internal report class from the identical filter
  ''' set.
  ''' </summary>
  Public Sub ExportClientPrice_InternalReportButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      Try
        ' Argument list mirrors the client report exactly; a change to one must be made to both.
        Dim reportHelper As ReportHelper = New ReportHelper(New ClientPrice_Internal.Excel.Report(.DBSearchTextFilterTextBox.Value, .ClientID, .ClientPriceGroupIDFilterComboBox.SelectedValue, .SupplierID, .IsAgencyFilterCheckBox.IsChecked, .IsVindiesFilterCheckBox.IsChecked, .IsAgencyOrVindiesFilterCheckBox.IsChecked, .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked, .IsBiodynamicFilterCheckBox.IsChecked, .IsFineWineFilterCheckBox.IsChecked, .IsSparklingFilterCheckBox.IsChecked, .IsVegetarianFilterCheckBox.IsChecked, .IsVeganFilterCheckBox.IsChecked, .ProducerIDFilterComboBox.SelectedValue, .ProductID, .MinProductStrengthFilterTextBox.Value, .MaxProductStrengthFilterTextBox.Value, .AccountManagerUIDFilterComboBox.SelectedValue))

        If reportHelper.OpenAsExcel() = False Then
          MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
        End If
      Catch err As CacheItemException
        Main.MainForm.LogCustomMethodException(err)
        MessageBoxHelper.ShowOK(err.UserErrorMessage)
        Exit Sub
      Catch err As Exception
        Main.MainForm.LogCustomMethodException(err)
        MessageBoxHelper.ShowOK("The report could not be produced: " & err.Message)
        Exit Sub
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Keyboard shortcuts: F12 and F11 only move focus to Save and Cancel, while Alt+S and Alt+C also
  ''' run them; F4 highlights expand or collapse, Alt+F applies the filters and Alt+L clears them.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        ' F12 only selects the Save button when the ClientPrice tab is showing; nothing is saved.
        If e.KeyCode = Keys.F12 Then
          If .Fields.Tabs.SelectedTab = "ClientPrice" Then
            _cfg.Fields.ClientPriceSaveButton.Select()
          End If

        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' Alt+S saves only when Save's effective permission is Enabled and the ClientPrice tab
          ' is showing, so the shortcut cannot run a save the button itself would refuse.
          If .Fields.ClientPriceSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ClientPrice" Then
            .Fields.ClientPriceSaveButton.Select()
            ' Handlers are called directly with Nothing arguments; none of the handlers called
            ' this way read sender or e.
            .BusinessLogic.ClientPriceSaveButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = Keys.F11 Then
          If .Fields.Tabs.SelectedTab = "ClientPrice" Then
            _cfg.Fields.ClientPriceCancelButton.Select()
          End If

        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' Same guard as Alt+S, applied to the Cancel button before its handler runs.
          If .Fields.ClientPriceCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "ClientPrice" Then
            .Fields.ClientPriceCancelButton.Select()
            ' CancelButton_Click only refreshes the screen, which throws away unsaved edits
            ' without asking.
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = Keys.F4 Then
          ' A zero-width expanded-filter column means the panel is collapsed, so the expand button
          ' is highlighted; any other width highlights collapse.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If

        ElseIf e.Alt And e.KeyCode = Keys.F Then
          ' Alt+F runs the filter only when the Filter button is Enabled, which includes the check
          ' from Filters_IsValid made in the change handlers.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If

        ElseIf e.Alt And e.KeyCode = Keys.L Then
          ' Alt+L clears the filters under the same Enabled check on the Clear button.
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If

        End If
      End With
    Catch datAex As ScreenDataException
      ' A data error is turned into an abort request carrying its type, parameter text and user
      ' message; the Finally block then reports it.
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      ' Any other exception is recorded as an unexpected error with the exception attached.
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      ' Runs on every path, success included, and acts only when an abort has been requested here
      ' or earlier on this configuration.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Initialises the grid the first time it is needed, then reloads its data on the first screen
  ''' load, when the grid holds edits, or when the cached grid data is no longer valid.
  ''' </summary>
  Public Sub RefreshGrids_ClientPriceTab(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      If .ClientPriceGrid.IsInitialised = False Then
        .ClientPriceGrid.Initialise()
      End If

      ' Short-circuit order means the grid's dirty flag and cache validity are only consulted once
      ' the configuration is initialised.
      If _cfg.IsInitialised = False OrElse (.ClientPriceGrid.IsDirty = True OrElse Not ClientPriceGrid_DATA.IsValid) Then
        _cfg.DataBinder.Refresh_ClientPriceGrid()

        ' The grid's dependency permission is only set after a reload; when no reload happens it
        ' keeps whatever it had before.
        .ClientPriceGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If
    End With
  End Sub

#End Region

#Region "CUSTOM METHODS: Grids"

  ''' <summary>
  ''' Every grid change rewrites the changed row's validity column and then re-evaluates the
  ''' screen-wide lock and Save/Cancel permissions.
  ''' </summary>
  Public Sub ClientPriceGrid_GridChanged(sender As Object, row As GridRow)
    ' A Nothing row skips the validity rewrite, but permissions are still refreshed.
    If row Is Nothing = False Then
      'Recalc the row's "IsValid" value
      row.Value(Fields.ClientPriceGrid_Columns.COLUMN_ISVALID) = ClientPriceGrid_RowIsValid(row)
    End If

    ' The grid's name is passed, but the permissions routine works the same whatever name it
    ' receives.
    ClientPrice_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ClientPriceGrid.Name)
  End Sub

  ''' <summary>
  ''' Handles buttons drawn inside grid rows; only the delete button is handled, and any other name
  ''' does nothing.
  ''' </summary>
  Public Sub ClientPriceGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "CLIENTPRICEGRID_DELETEBUTTON"
          'Check to see if the row has been saved before attempting to delete. Note that it's part of the biz/req to allow a new row alone to be deleted outright.
          If .ClientPriceGrid.CurrentRow.IsAdded = False AndAlso .ClientPriceGrid.CurrentRow.Value(Fields.ClientPriceGrid_Columns.ClientPriceID) Is Nothing = True Then
            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
            Exit Sub
          End If

          ' Rows without an ID (Nothing or DBNull) are removed from the grid outright; rows with
          ' an ID get their deleted flag flipped instead, so a first click sets it True and a
          ' second click sets it back to False.
          If .ClientPriceGrid.CurrentRow.Value(Fields.ClientPriceGrid_Columns.ClientPriceID) Is Nothing OrElse .ClientPriceGrid.CurrentRow.Value(Fields.ClientPriceGrid_Columns.ClientPriceID) Is DBNull.Value Then
            'Just delete from the datatable, not the database, as it's not been saved yet.
            .ClientPriceGrid.DeleteCurrentRow()
          Else
            .ClientPriceGrid.CurrentRow.Value(Fields.ClientPriceGrid_Columns.COLUMN_ISDELETED) = Not .ClientPriceGrid.CurrentRow.Value(Fields.ClientPriceGrid_Columns.COLUMN_ISDELETED)
          End If
          ' Redraws the current row so the new deleted-flag state is shown before validity is
          ' recalculated.
          .ClientPriceGrid.RepaintCurrentRow()

          ' Marking the grid dirty is what makes ClientPrice_RefreshControlPermissions switch into
          ' modal mode and enable Cancel.
          .ClientPriceGrid.IsDirty = True

          'Recalc the row's "IsValid" value
          ClientPriceGrid_GridChanged(.ClientPriceGrid, .ClientPriceGrid.CurrentRow)


      End Select
    End With
  End Sub

  ''' <summary>
  ''' Shows a row's stored error only when the error-button column is clicked on a row whose error
  ''' flag is True; other clicks do nothing.
  ''' </summary>
  Friend Sub ClientPriceGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
    With _cfg.Fields
      If column.Equals(Fields.ClientPriceGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.ClientPriceGrid_Columns.COLUMN_ERRORFLAG)) = True Then
        ' VB compares Nothing as equal to "", so a row with no error text also gets the fallback
        ' message.
        If row.Value(Fields.ClientPriceGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ClientPriceGrid_Columns.COLUMN_ERRORTEXT)))
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved")
        End If
      End If
    End With
  End Sub

#End Region

#Region "CUSTOM METHODS: Filter Panel"

  ''' <summary>
  ''' Drops both cached grid results so Refresh has to load fresh data for the current filters, and
  ''' records that the filters were applied.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      ClientPriceGrid_DATA.CacheItem = Nothing
      ClientPrice_InternalGrid_DATA.CacheItem = Nothing

      ' Set before Refresh so the reload sees the filters as applied; any later filter change sets
      ' it back to False.
      _cfg.IsFilterButtonClicked = True

      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Puts the screen back to an unfiltered state: caches dropped, spawn parameters replaced, every
  ''' filter control reset, then a full refresh.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      ClientPriceGrid_DATA.CacheItem = Nothing
      ClientPrice_InternalGrid_DATA.CacheItem = Nothing

      ' A fresh SpawnParameters instance replaces the one the screen was opened with, discarding
      ' its values.
      _cfg.SpawnParameters = New SpawnParameters

      .DBSearchTextFilterTextBox.Value = Nothing

      ' Selector filters are cleared in two parts: the ID field that the reports and dialogs read,
      ' and the text shown in the selector control.
      .ClientID = Nothing
      .ClientIDFilterSelector.Value = Nothing
      .ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
      .SupplierID = Nothing
      .SupplierIDFilterSelector.Value = Nothing
      ' Check box filters go back to unchecked (False) rather than Nothing.
      .IsAgencyFilterCheckBox.IsChecked = False
      .IsVindiesFilterCheckBox.IsChecked = False
      .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
      .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
      .ProductTypeIDFilterComboBox.SelectedValue = Nothing
      .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
      .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
      .IsOrganicFilterCheckBox.IsChecked = False
      .IsBiodynamicFilterCheckBox.IsChecked = False
      .IsFineWineFilterCheckBox.IsChecked = False
      .IsSparklingFilterCheckBox.IsChecked = False
      .IsVegetarianFilterCheckBox.IsChecked = False
      .IsVeganFilterCheckBox.IsChecked = False
      .ProducerIDFilterComboBox.SelectedValue = Nothing
      .ProductID = Nothing
      .ProductIDFilterSelector.Value = Nothing
      .MinProductStrengthFilterTextBox.Value = Nothing
      .MaxProductStrengthFilterTextBox.Value = Nothing
      .AccountManagerUIDFilterComboBox.SelectedValue = Nothing

      ' Cleared filters count as not applied.
      _cfg.IsFilterButtonClicked = False

      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Collapses the filter panel, then moves focus into the content panel, starting from its first
  ''' child control.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' Expands the filter panel and puts focus on the first filter.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' Opens the client selector with no preselection; any result other than Cancel updates both the
  ''' stored ClientID and the name shown in the selector.
  ''' </summary>
  Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
      If screenResult.Result <> DialogResult.Cancel Then
        .ClientID = CType(screenResult.Fields, Client.Selector.Fields).ClientID
        .ClientIDFilterSelector.Value = CType(screenResult.Fields, Client.Selector.Fields).ClientName
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same flow as the client selector, storing SupplierID and showing SupplierName.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
      If screenResult.Result <> DialogResult.Cancel Then
        .SupplierID = CType(screenResult.Fields, Supplier.Selector.Fields).SupplierID
        .SupplierIDFilterSelector.Value = CType(screenResult.Fields, Supplier.Selector.Fields).SupplierName
      End If
    End With
  End Sub

  ''' <summary>
  ''' Passes the current agency, Vindies, type, category, subcategory, producer and six attribute
  ''' filters to the product selector; the combined agency flags, supplier, client, price group,
  ''' strengths and account manager are not passed.
  ''' </summary>
  Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters With {.Main_IsAgency = _cfg.Fields.IsAgencyFilterCheckBox.IsChecked, .Main_IsVindies = _cfg.Fields.IsVindiesFilterCheckBox.IsChecked, .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue, .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue, .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue, .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue, .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked, .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked, .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked, .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked, .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked, .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked, .ProductID = Nothing})
      If screenResult.Result <> DialogResult.Cancel Then
        ' The product filter stores ProductID and shows ProductFullName; the change handlers for
        ' the filters passed above, and for the two combined agency flags, clear both again.
        .ProductID = CType(screenResult.Fields, Product.Selector.Fields).ProductID
        .ProductIDFilterSelector.Value = CType(screenResult.Fields, Product.Selector.Fields).ProductFullName
      End If
    End With
  End Sub

#Region "CUSTOM METHODS: Filters - Control Events"

  ''' <summary>
  ''' Common pattern for every filter change handler: re-check filter validity to enable or disable
  ''' Filter, drop both cached grid results, and once the screen is initialised mark the filters
  ''' unapplied and hide the content panel, then call RefreshState.
  ''' </summary>
  Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        ' Both this handler and ClientPrice_RefreshControlPermissions write the Filter button's
        ' ModalPermissionType, so whichever runs last decides it.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Dropping the caches makes Refresh load again when Filter is next pressed.
        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        ' Before the screen is initialised, the filter flag and content panel visibility are left
        ' as they are, so setting filter defaults during load does not hide the content.
        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        ' With both caches now Nothing, both flags GetState computes are True, so RefreshState
        ' disables Add, Generate and both exports until the grid is loaded again.
        RefreshState()
      End With
    Catch datAex As ScreenDataException
      ' Errors in any filter handler end in abort-and-close, unlike the report handlers, which
      ' only show a message.
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Runs when the selector's shown text changes; ClientID itself is set by the selector button
  ''' handler or by the clear action.
  ''' </summary>
  Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the search text handler; a price group change has no dependent filters to
  ''' clear.
  ''' </summary>
  Public Sub ClientPriceGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Supplier text changes only invalidate results; SupplierID is set by the supplier selector
  ''' button.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Product type drives a cascade: the category list is rebuilt for the new type, and the chosen
  ''' product is cleared, on top of the common pattern.
  ''' </summary>
  Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' The category selection is cleared whatever the new type is, so a category from the
        ' previous type never survives.
        .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        ' With a type chosen, categories for that type are fetched and loaded; with no type, the
        ' category list is emptied and made read-only.
        If .ProductTypeIDFilterComboBox.SelectedValue Is Nothing = False Then
          ' ProductCategory.Get takes Nothing first and the type ID second, while
          ' ProductSubCategory.Get below takes the category ID first, so the argument positions
          ' differ between the two.
          FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
          ' A failed fetch is raised as ScreenDataException and handled by the catch below, which
          ' aborts the screen.
          If FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success = False Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
          End If

          ' WFSV.IsSuppressEvents is True only around Initialize, so filling the list does not run
          ' the category change handler part-way through.
          WFSV.IsSuppressEvents = True
          .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
          WFSV.IsSuppressEvents = False
          ' Loaded categories become selectable through the dependency layer, separately from the
          ' modal layer set during edits.
          .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        Else
          .ProductCategoryIDFilterComboBox.Clear()
          .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If

        ' The chosen product is cleared and its selector button re-enabled through the dependency
        ' layer.
        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Category repeats the type cascade one level down: the subcategory selection is cleared, and
  ''' the list is reloaded for the new category or emptied and made read-only when none is chosen.
  ''' </summary>
  Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        If .ProductCategoryIDFilterComboBox.SelectedValue Is Nothing = False Then
          ' Subcategories are fetched by category ID in the first argument, with Nothing in the
          ' second.
          FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
          If FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success = False Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
          End If

          ' Events are suppressed only while the subcategory list is filled, as with the category
          ' list above.
          WFSV.IsSuppressEvents = True
          .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
          WFSV.IsSuppressEvents = False
          .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        Else
          .ProductSubCategoryIDFilterComboBox.Clear()
          .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If

        ' The chosen product is cleared again, as with every product-defining filter.
        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The last level of the cascade: it has no child list, so it only clears the chosen product and
  ''' applies the common pattern.
  ''' </summary>
  Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Product attribute flags follow the common pattern and also clear the chosen product; Agency,
  ''' Vindies, the combined flags and the other attributes below do the same.
  ''' </summary>
  Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The Agency flag is also passed to the product selector, so changing it clears the stored
  ''' product.
  ''' </summary>
  Public Sub IsAgencyFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The Vindies flag is passed to the product selector as well; changing it clears the product.
  ''' </summary>
  Public Sub IsVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The combined flag is not passed to the product selector, yet changing it still clears the
  ''' chosen product.
  ''' </summary>
  Public Sub IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same as the combined flag above: not passed to the product selector, but it still clears the
  ''' product.
  ''' </summary>
  Public Sub IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Biodynamic follows the attribute-flag pattern.
  ''' </summary>
  Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Fine wine follows the attribute-flag pattern.
  ''' </summary>
  Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Sparkling follows the attribute-flag pattern.
  ''' </summary>
  Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Vegetarian follows the attribute-flag pattern.
  ''' </summary>
  Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Vegan follows the attribute-flag pattern.
  ''' </summary>
  Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Producer is passed to the product selector, so a change clears the chosen product as well as
  ''' the results.
  ''' </summary>
  Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Product text changes only invalidate results; it does not clear ProductID, since the product
  ''' selector sets both together.
  ''' </summary>
  Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Only invalidates results; the range check for this box runs when focus leaves it.
  ''' </summary>
  Public Sub MinProductStrengthFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same as the min strength handler; the range check runs in
  ''' MaxProductStrengthFilterTextBox_Leave.
  ''' </summary>
  Public Sub MaxProductStrengthFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Account manager has no dependent filters; it only applies the common pattern.
  ''' </summary>
  Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ClientPriceGrid_DATA.CacheItem = Nothing
        ClientPrice_InternalGrid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised() Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If


        RefreshState()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "CUSTOM METHODS: Filters - Leave Events"

  ''' <summary>
  ''' Range check when focus leaves the box: a value below MinValue or above MaxValue is reported
  ''' and cleared. {0:p2} multiplies by 100, so a MaxValue of 0.5 would be shown as 50.00 with a
  ''' percent sign.
  ''' </summary>
  Public Sub MinProductStrengthFilterTextBox_Leave(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      ' The checks run in order; when the first one clears the value, the second sees Nothing and
      ' is skipped.
      If .MinProductStrengthFilterTextBox.Value Is Nothing = False AndAlso .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue Then
        MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be less than {0:p2}", .MinProductStrengthFilterTextBox.MinValue))
        .MinProductStrengthFilterTextBox.Value = Nothing
      End If
      If .MinProductStrengthFilterTextBox.Value Is Nothing = False AndAlso .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be greater than {0:p2}", .MinProductStrengthFilterTextBox.MaxValue))
        .MinProductStrengthFilterTextBox.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same range check for the max strength box against its own MinValue and MaxValue.
  ''' </summary>
  Public Sub MaxProductStrengthFilterTextBox_Leave(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      If .MaxProductStrengthFilterTextBox.Value Is Nothing = False AndAlso .MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue Then
        MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be less than {0:p2}", .MaxProductStrengthFilterTextBox.MinValue))
        .MaxProductStrengthFilterTextBox.Value = Nothing
      End If
      If .MaxProductStrengthFilterTextBox.Value Is Nothing = False AndAlso .MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be greater than {0:p2}", .MaxProductStrengthFilterTextBox.MaxValue))
        .MaxProductStrengthFilterTextBox.Value = Nothing
      End If
    End With
  End Sub

#End Region

#End Region

#Region "CUSTOM METHODS: Control Permissions"

  ''' <summary>
  ''' Modal mode is on while the data binder or the grid is dirty. The rest of the application is
  ''' only locked or unlocked when that state flips, but Save and Cancel are re-evaluated on every
  ''' call.
  ''' </summary>
  Public Sub ClientPrice_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      Dim NewModalVal As Boolean = _cfg.DataBinder.IsDirty
      ' A dirty grid forces modal mode even when the data binder itself is clean.
      If _cfg.Fields.ClientPriceGrid.IsDirty = True Then NewModalVal = True

      Dim IsGridValid As Boolean = True
      ' Grid validity only affects Save; it does not change whether the screen is modal.
      If ClientPriceGrid_IsValid() = False Then IsGridValid = False

      ' A Static local in an instance method keeps its value between calls on this instance and
      ' starts False, so the first call with nothing dirty changes nothing, and the lock is
      ' applied or lifted only when the dirty state changes.
      Static OldModalVal As Boolean
      If NewModalVal <> OldModalVal Then
        OldModalVal = NewModalVal
        ' Setting IsModal on the main form is paired with the permission changes below, which lock
        ' the other windows and both menus.
        App.MainForm.IsModal = NewModalVal

        ' Inputs become ReadOnly while modal and buttons become Disabled; both go back to Enabled
        ' when modal mode ends. For example, making the grid dirty turns the client selector
        ' ReadOnly and its button Disabled.
        Dim ModalVal As PermissionType = If(NewModalVal = True, PermissionType.ReadOnly, PermissionType.Enabled)
        Dim ModalValPlus As PermissionType = If(NewModalVal = True, PermissionType.Disabled, PermissionType.Enabled)

        App.MainForm.SetNonActiveWindows(ModalVal)
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = ModalVal
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = ModalVal
        ' Passing "ClientPrice" as the excluded tab keeps this screen's own tab untouched.
        SetScreenTabModalPermissionType("ClientPrice", ModalVal)

        .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = ModalVal
        .ClientIDFilterSelector.ControlPermissions.ModalPermissionType = ModalVal
        ' Selector buttons take the button value (Disabled), while the selector text boxes beside
        ' them only go ReadOnly.
        .ClientIDFilterSelector_Button.ControlPermissions.ModalPermissionType = ModalValPlus
        .ClientPriceGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = ModalVal
        .SupplierIDFilterSelector.ControlPermissions.ModalPermissionType = ModalVal
        .SupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = ModalValPlus
        .IsAgencyFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = ModalVal
        .ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = ModalVal
        .ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = ModalVal
        .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = ModalVal
        .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = ModalVal
        .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = ModalValPlus
        .MinProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = ModalVal
        .MaxProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = ModalVal
        .AccountManagerUIDFilterComboBox.ControlPermissions.ModalPermissionType = ModalVal


        ' The Filter button's ModalPermissionType is also written by the filter change handlers
        ' from Filters_IsValid.
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = ModalValPlus
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = ModalValPlus

        ' Add, Generate and both exports are locked while editing, on the modal layer, in addition
        ' to the state layer RefreshState sets.
        .AddClientPriceButton.ControlPermissions.ModalPermissionType = ModalValPlus
        .AddSalesOrder_GenerateButton.ControlPermissions.ModalPermissionType = ModalValPlus
        .ExportClientPrice_ClientReportButton.ControlPermissions.ModalPermissionType = ModalValPlus
        .ExportClientPrice_InternalReportButton.ControlPermissions.ModalPermissionType = ModalValPlus

      End If

      ' Save needs both unsaved changes and a valid grid; for example, a dirty grid with one row
      ' whose ItemPrice is negative leaves Save disabled.
      If NewModalVal = True AndAlso IsGridValid = True Then
        .ClientPriceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .ClientPriceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      ' Cancel is enabled whenever there are changes, even with invalid rows, so edits can always
      ' be abandoned.
      If NewModalVal = True Then
        .ClientPriceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .ClientPriceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
      ' Re-applies the grid's permissions after the modal values above may have changed.
      .ClientPriceGrid.ApplyPermissionType()

    End With

  End Sub


  ''' <summary>
  ''' Applies the permission to screen tabs other than the named one; ClientPriceTab is the only tab
  ''' handled, so calling it with "ClientPrice" leaves every tab unchanged.
  ''' </summary>
  Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
    With _cfg.Fields
      If excludeScreenTab <> "ClientPrice" Then
        .ClientPriceTab.ControlPermissions.ModalPermissionType = permissionType
      End If
    End With
  End Sub

  ''' <summary>
  ''' A disabled grid, or one without data, counts as valid. Otherwise the grid fails if any stored
  ''' row has a validity column that is not True, or if, when dirty, the current row fails
  ''' ClientPriceGrid_RowIsValid.
  ''' </summary>
  Public Function ClientPriceGrid_IsValid() As Boolean
    With _cfg.Fields
      If .ClientPriceGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .ClientPriceGrid.Data Is Nothing Then Return True

      'Detect if there's a row in an edit state. This will ensure the save button becomes available while the current edit row is still "IN PROGRESS". This mirrors the grid's ability to enable/disable the save button as its data entry status changes.
      Dim HasInvalidEntry As Boolean = .ClientPriceGrid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientPriceGrid_Columns.COLUMN_ISVALID.ColumnName))
      ' CurrentRow(True) is checked with ClientPriceGrid_RowIsValid, which reads validation
      ' values, so a row still being edited can decide the result before its validity column is
      ' written.
      If HasInvalidEntry = False AndAlso .ClientPriceGrid.IsDirty = True Then HasInvalidEntry = Not ClientPriceGrid_RowIsValid(.ClientPriceGrid.CurrentRow(True))
      Return Not HasInvalidEntry
    End With
  End Function

  ''' <summary>
  ''' Decides a row's validity from ValidationValue rather than Value. A Nothing row is invalid, and
  ''' a row flagged as deleted is always valid whatever its prices.
  ''' </summary>
  Public Function ClientPriceGrid_RowIsValid(row As GridRow) As Boolean
    With _cfg.Fields
      If row Is Nothing Then Return False
      ' Deleted rows skip the price checks, so marking a bad row for deletion can make the grid
      ' valid again.
      If CBool(row.ValidationValue(Fields.ClientPriceGrid_Columns.COLUMN_ISDELETED)) = True Then Return True

      'Test for each field's state.
      If row.ValidationValue(Fields.ClientPriceGrid_Columns.ItemPrice) Is Nothing Then Return False
      ' ItemPrice must be present and zero or more; for example, ItemPrice 0 passes and -1 fails.
      If row.ValidationValue(Fields.ClientPriceGrid_Columns.ItemPrice) < 0 Then Return False
      ' ClientResalePrice has no presence check; a Nothing value compares as zero in VB and so
      ' passes, and only a negative value fails.
      If row.ValidationValue(Fields.ClientPriceGrid_Columns.ClientResalePrice) < 0 Then Return False

      Return True
    End With
  End Function

#End Region

#Region "CUSTOM METHODS: General"

  ''' <summary>
  ''' Builds State from two flags: whether both grid caches are empty, and whether the client price
  ''' cache is missing or holds no data.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      ' For example, after filtering returns no rows the client price cache exists but is empty,
      ' so the first flag is False and the second is True.
      Return New State(ClientPriceGrid_DATA.CacheItem Is Nothing AndAlso ClientPrice_InternalGrid_DATA.CacheItem Is Nothing, ClientPriceGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(ClientPriceGrid_DATA.CacheItem.Data))
    End With
  End Function

  ''' <summary>
  ''' Rebuilds the State and sets the state layer of the tab and the four toolbar buttons; the state
  ''' layer is separate from the modal and dependency layers set elsewhere.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = Me.GetState()

        ' The tab's state is reset here and re-applied at the end, with no state value set for it
        ' in between.
        .ClientPriceTab.ControlPermissions.ResetState()

        ' Each button's state layer is reset before the State is applied, so a Disabled left from
        ' an earlier call does not persist.
        .AddClientPriceButton.ControlPermissions.ResetState()
        .AddSalesOrder_GenerateButton.ControlPermissions.ResetState()
        .ExportClientPrice_ClientReportButton.ControlPermissions.ResetState()
        .ExportClientPrice_InternalReportButton.ControlPermissions.ResetState()

        ' Add and Generate are disabled when State reports an invalid grid, which follows from
        ' both caches being Nothing.
        If _currentState.HasInvalidGrid = True Then .AddClientPriceButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasInvalidGrid = True Then .AddSalesOrder_GenerateButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Both exports are disabled when State reports no client price data, so an empty result
        ' cannot be exported.
        If _currentState.HasNoClientPriceGridData = True Then .ExportClientPrice_ClientReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasNoClientPriceGridData = True Then .ExportClientPrice_InternalReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

        ' Apply runs after all the layers are set, so the controls update once with their combined
        ' permission.
        .AddClientPriceButton.ControlPermissions.ApplyPermissionType()
        .AddSalesOrder_GenerateButton.ControlPermissions.ApplyPermissionType()
        .ExportClientPrice_ClientReportButton.ControlPermissions.ApplyPermissionType()
        .ExportClientPrice_InternalReportButton.ControlPermissions.ApplyPermissionType()

        .ClientPriceTab.ControlPermissions.ApplyPermissionType()
      End With
    Catch datAex As ScreenDataException
      _cfg.SetAbortAndClose(datAex.ErrorType, datAex.Message, Nothing, datAex.ParameterText, datAex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ERROR_TYPE.Unexpected, Nothing, ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "SAVE and CANCEL"

  ''' <summary>
  ''' Saves grid edits through the data binder, records a count-based error message when some rows
  ''' fail, then refreshes the whole screen on success or only the grid on failure.
  ''' </summary>
  Public Sub ClientPriceSaveButton_Click(sender As Object, e As System.EventArgs)
    Dim AllSuccess As Boolean = True
    Dim SaveClientPriceData As Boolean = True
    Dim InfoMessage As Boolean = False

    With _cfg.Fields
      ' Repeats the permission check so that the Alt+S shortcut or any direct call cannot save
      ' while Save is disabled.
      If .ClientPriceSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
      If AllSuccess Then
        If SaveClientPriceData Then
          ' ClientPriceGrid_Save reports overall success as a Boolean, which selects the refresh
          ' path below.
          SaveClientPriceData = _cfg.DataBinder.ClientPriceGrid_Save()
        End If

        If .ClientPriceGrid.IsPartialSuccess = True Then InfoMessage = True
        ' The grid's error count is put into the message; for example, an ErrorCount of 2 reads '2
        ' record(s) could not be saved...'; with no errors the message is cleared.
        If .ClientPriceGrid.HasError Then
          .ClientPriceGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ClientPriceGrid.ErrorCount)
        Else
          .ClientPriceGrid.SaveErrorMessage = Nothing
        End If
      End If

      ' Full success reloads the whole screen through Refresh.
      If AllSuccess And SaveClientPriceData Then
        _cfg.Refresh()
      Else
        If AllSuccess Then
          ' On failure only the grid is reloaded, leaving the filters and the rest of the screen
          ' as they are, and the saved error text is shown when the grid has errors.
          _cfg.DataBinder.Refresh_ClientPriceGrid()

          If .ClientPriceGrid.HasError Then MessageBoxHelper.ShowOK(.ClientPriceGrid.SaveErrorMessage)
        End If
      End If
    End With
  End Sub


  ''' <summary>
  ''' Discards unsaved changes by refreshing the whole screen, with no confirmation.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Leaving the grid while it is invalid deletes the current row only when it is the grid's
  ''' new-entry row; other invalid rows stay and keep Save disabled.
  ''' </summary>
  Friend Sub ClientPriceGrid_Leave(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      If ClientPriceGrid_IsValid() = False AndAlso .ClientPriceGrid.CurrentRow Is Nothing = False AndAlso .ClientPriceGrid.CurrentRow.IsNewRow Then .ClientPriceGrid.DeleteCurrentRow()
    End With
  End Sub

#End Region


End Class
End Namespace
