' Runs the aged-stock list screen. It reacts to filter controls, grid events, keyboard shortcuts
' and the export button, and reaches all controls and flags through the shared Configuration held
' in _cfg. A filter change follows a fixed sequence: enable or disable the filter button via
' DataBinder.Filters_IsValid, clear any chosen product, drop the cached grid data, hide the
' content panel once the screen is initialised, then call RefreshState so the export button
' follows whether grid data exists. The filter button drops the cache and calls _cfg.Refresh, and
' RefreshGrids_GridTab reloads the grid through the DataBinder when needed. Many handlers send
' failures to SetAbortAndClose, and a Finally block then reports a critical screen error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Enums
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Screens
Imports Security = CloudStreet.WinForms.Security
Imports View = CloudStreet.WinForms.Constants.View
Imports QUAVIRA.Common.Structures

Namespace Stock_AgedReport.List
Public Class BusinessLogic

  ''' <summary>
  ''' Screen configuration given to the constructor and never replaced. Every handler reads fields,
  ''' the data binder, spawn parameters and screen flags through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Written only by RefreshState, through its backing field, from GetState. Readers therefore see
  ''' the state from the most recent refresh, not a freshly computed one.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State

  Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#Region " ExportReportButton "

  ''' <summary>
  ''' Builds the Excel report directly from the current filter control values, not from any stored
  ''' copy of the last applied filter. RefreshState marks this button disabled whenever the grid
  ''' cache is cleared or empty, and every filter change clears that cache.
  ''' </summary>
  Public Sub ExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields

      Try

        ' Arguments are passed positionally in this order: type, producer, product, category,
        ' subcategory, then organic, biodynamic, fine wine, sparkling, vegetarian and vegan. The
        ' product comes from the ProductID field, not from the selector's displayed text.
        ' IsChecked.Value throws if a checkbox holds no value, and the general Catch below handles
        ' that.
        Dim reportHelper = New CloudStreet.Reporting.Helpers.ReportHelper(New QUAVIRA.Common.Reports.AgedStock.Excel.Report(.ProductTypeIDFilterComboBox.SelectedValue, .ProducerIDFilterComboBox.SelectedValue, .ProductID, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value))
        ' A False result is a reported failure, not an exception, so its ErrorMessage is shown
        ' without logging.
        If Not reportHelper.OpenAsExcel() Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
        End If

      Catch ex As CacheItemException
        ' Cache failures are logged and their user message is shown. Any other exception is
        ' logged and its message is shown.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "ExportReportButton_Click")
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "ExportReportButton_Click")
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
        Exit Sub
      End Try
    End With
  End Sub

#End Region

  ''' <summary>
  ''' Handles screen shortcuts in an ElseIf chain, so the first matching key wins. F11 and Alt+C
  ''' return without any action here. F4 only highlights a filter-panel button. Alt+F and Alt+L run
  ''' the filter or clear action only when that button's current permission is Enabled.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    Try
      With _cfg

        If e.KeyCode = Keys.F11 Then
          Exit Sub

        ElseIf (e.Alt = True And e.KeyCode = Keys.C) Then
          Exit Sub

        ElseIf e.KeyCode = Keys.F4 Then
          ' A zero-width expanded-filter column means the panel is collapsed, so the expand button
          ' is highlighted. Any other width highlights the collapse button.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub

        ElseIf e.Alt = True And e.KeyCode = Keys.F Then ' ..............................................................................................FilterButton
          With .Fields
            If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              ' The button is focused before its handler runs. Passing Nothing for sender and e is
              ' harmless because FilterButton_Click and ClearFilterButton_Click read neither.
              .FilterPanelFilterButton.Select()
              ' The call goes through _cfg.BusinessLogic, not Me, so it reaches whichever
              ' BusinessLogic instance the configuration holds.
              _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
          End With
          Exit Sub

        ElseIf e.Alt = True And e.KeyCode = Keys.L Then ' ..............................................................................ClearFilterButton
          With .Fields
            If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              .FilterPanelClearButton.Select()
              _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
          End With
          Exit Sub

        End If
      End With

    Catch ScreenEx As ScreenDataException
      ' ScreenDataException already carries the error type, parameter text and user message, so
      ' they are forwarded unchanged.
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      ' Any other exception is passed as an object under the fixed code 19, with the message
      ' argument left out.
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      ' The Finally runs on every path, including the early Exit Sub returns above, so the abort
      ' flag is always checked.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "KeyDown")
    End Try
  End Sub

#Region " Grid "

  ''' <summary>
  ''' Initialises the grid once, on first use. The grid is reloaded through the DataBinder when the
  ''' screen is not yet initialised, the grid is dirty, or Grid_DATA reports itself invalid. Only
  ''' after such a reload is the grid's dependency permission set to Enabled.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

    If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
    End If

  End Sub

  ''' <summary>
  ''' Only the stock-location button name is handled, and any other name falls through with no
  ''' effect. RowDoubleClick also routes here with that name.
  ''' </summary>
  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName

        Case "GRID_VIEWSTOCK_LOCATIONBUTTON"
          ' Rows without a ProductID open nothing, so an empty or summary row is ignored rather
          ' than opening an unfiltered location list.
          If row.Value(Fields.Grid_Columns.ProductID) IsNot Nothing Then
            With CloudStreet.WinForms.Base.App.MainForm
              ' The location list receives the row's product through its own spawn parameters and
              ' opens as a separate screen, not a dialog.
              Dim spawnParameters As New QUAVIRA.Main.Screens.Stock_Location.List.SpawnParameters
              spawnParameters.ProductID = row.Value(Fields.Grid_Columns.ProductID)
              .OpenScreen(GetType(QUAVIRA.Main.Screens.Stock_Location.List.Configuration), spawnParameters)
            End With
          End If

      End Select


    End With
  End Sub

  ''' <summary>
  ''' A double-click repeats the location button's action only in two cases: when that column button
  ''' is Enabled, or when it is Modal but neither a data action nor currently modal. Fields here is
  ''' the type, not _cfg.Fields, because Grid_Columns is reached through the type name.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      If Fields.Grid_Columns.ViewStock_LocationButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse (Fields.Grid_Columns.ViewStock_LocationButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal AndAlso Not Fields.Grid_Columns.ViewStock_LocationButton.IsDataAction AndAlso Not Fields.Grid_Columns.ViewStock_LocationButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_VIEWSTOCK_LOCATIONBUTTON", row)

    End With
  End Sub

#End Region

#Region " Filters "

#Region " buttons "

  ''' <summary>
  ''' Dropping the cache first means the refresh cannot reuse earlier grid data.
  ''' IsFilterButtonClicked is set before Refresh so the flag is already True while Refresh runs.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    With _cfg.Fields

      Grid_DATA.CacheItem = Nothing

      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()

    End With
  End Sub

  ''' <summary>
  ''' Resets every filter to empty and refreshes. Replacing SpawnParameters with a new instance
  ''' discards any values the screen was opened with. These assignments are not wrapped in
  ''' WFSV.IsSuppressEvents, unlike the cascading combobox loads.
  ''' </summary>
  Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields

      Grid_DATA.CacheItem = Nothing

      _cfg.SpawnParameters = New QUAVIRA.Main.Screens.Stock_AgedReport.List.SpawnParameters

      .ProductTypeIDFilterComboBox.SelectedValue = Nothing

      .ProducerIDFilterComboBox.SelectedValue = Nothing

      ' Both the ProductID field and the selector text are cleared, because the export and the
      ' filters read the field while the selector only displays the name.
      .ProductID = Nothing
      .ProductIDFilterSelector.Value = Nothing

      .ProductCategoryIDFilterComboBox.SelectedValue = Nothing

      .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing

      .IsOrganicFilterCheckBox.IsChecked = False

      .IsBiodynamicFilterCheckBox.IsChecked = False

      .IsFineWineFilterCheckBox.IsChecked = False

      .IsSparklingFilterCheckBox.IsChecked = False

      .IsVegetarianFilterCheckBox.IsChecked = False

      .IsVeganFilterCheckBox.IsChecked = False

      ' The flag is reset after all controls are cleared and before Refresh, the reverse of
      ' FilterButton_Click.
      _cfg.IsFilterButtonClicked = False

      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' After collapsing, focus moves from the first control of the content panel. That panel must be
  ''' a TableLayoutPanel with at least one control, or the cast or Controls(0) throws, and this
  ''' method has no Catch.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
  End Sub

  ''' <summary>
  ''' Expanding returns focus to the first filter, so keyboard entry resumes in the panel just
  ''' shown.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

#End Region

#Region " Selectors "

  ''' <summary>
  ''' Opens the product selector as a dialog, pre-filtered by every current filter value passed in
  ''' its Main_ parameters, with no product preselected. Any result other than Cancel is treated as
  ''' a selection.
  ''' </summary>
  Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields

      Dim SelectorResult As ScreenResult

      SelectorResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Product.Selector.Configuration), New QUAVIRA.Main.Screens.Product.Selector.SpawnParameters With {.Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked, .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked, .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked, .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked, .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked, .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked, .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue, .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue, .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue, .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue, .ProductID = Nothing})

      If SelectorResult.Result <> System.Windows.Forms.DialogResult.Cancel Then

        ' The dialog's Fields are cast to the selector's Fields type; a different type throws, and
        ' this method has no Catch. The ID and the full name are stored separately, so the filter
        ' keeps the ID while the selector shows the name.
        .ProductID = CType(SelectorResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
        .ProductIDFilterSelector.Value = CType(SelectorResult.Fields, QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName

      End If

    End With
  End Sub

#End Region

#Region " comboboxes "

  ''' <summary>
  ''' Handles a change of product type and cascades it to the category. The chosen product and
  ''' category are cleared. Then either the categories for the new type are loaded and the category
  ''' combobox enabled, or, when the type is cleared, that combobox is emptied and set to Modal.
  ''' </summary>
  Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        ' Only the filter button's modal permission follows Filters_IsValid, so other permission
        ' layers on that button are left as they are.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        ' A product picked earlier may not match the new type, so the selection and its displayed
        ' name are dropped. The selector button is re-enabled so another product can be chosen.
        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        .ProductCategoryIDFilterComboBox.SelectedValue = Nothing

        If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

          ' The lookup is called with its first argument omitted and the type ID second. A failed
          ' result is wrapped in ScreenDataException, so the Catch below aborts and closes the
          ' screen instead of showing a partial list.
          FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(, .ProductTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)

          ' IsSuppressEvents is raised only for the Initialize call and lowered straight after it,
          ' so the rest of this handler runs with it False.
          WFSV.IsSuppressEvents = True
          .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
          WFSV.IsSuppressEvents = False
          .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Else

          .ProductCategoryIDFilterComboBox.Clear()
          ' With no type chosen there is nothing to list, so the category combobox is emptied and
          ' set to Modal instead of Enabled.
          .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modal

        End If

        ' A cleared cache makes GetState report no grid data, so the RefreshState call below
        ' disables the export button.
        Grid_DATA.CacheItem = Nothing

        ' Before the screen is initialised, these handlers leave IsFilterButtonClicked and the
        ' content panel untouched, so setting default values during setup does not hide the
        ' content panel.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        ' RefreshState runs last, after the cache is cleared, so the button states reflect the
        ' cleared grid.
        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "ProductTypeIDFilterComboBox_SelectedValueChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Handles a change of producer with the same steps as the type handler but with no dependent
  ''' combobox to reload.
  ''' </summary>
  Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "ProducerIDFilterComboBox_SelectedValueChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Handles a change to the product selector's text. Unlike the other filter handlers, it keeps
  ''' ProductID and the selector text, because they are the value that just changed. It only
  ''' revalidates, drops the cache and refreshes state.
  ''' </summary>
  Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "ProductIDFilterSelector_TextChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Handles a change of category and cascades it to the subcategory, in the same way the type
  ''' handler cascades to the category. The product and subcategory are cleared, and then the
  ''' subcategories are loaded for the new category, or the combobox is emptied and set to Modal.
  ''' </summary>
  Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing

        If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then

          ' The category ID is passed first and the second argument as Nothing, the reverse of the
          ' category lookup above.
          FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
          If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)

          WFSV.IsSuppressEvents = True
          .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
          WFSV.IsSuppressEvents = False
          .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Else

          .ProductSubCategoryIDFilterComboBox.Clear()
          .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modal

        End If

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "ProductCategoryIDFilterComboBox_SelectedValueChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Handles a change of subcategory, the last level of the type, category and subcategory chain,
  ''' so nothing further is reloaded.
  ''' </summary>
  Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "ProductSubCategoryIDFilterComboBox_SelectedValueChanged")
    End Try
  End Sub

#End Region

#Region " checkboxes "

  ''' <summary>
  ''' Each flag checkbox handler runs the same sequence. Clearing the product matters because the
  ''' selector dialog was filtered with the old flag values passed in its Main_ parameters.
  ''' </summary>
  Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "IsOrganicFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the organic handler, for the biodynamic flag.
  ''' </summary>
  Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "IsBiodynamicFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the organic handler, for the fine wine flag.
  ''' </summary>
  Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "IsFineWineFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the organic handler, for the sparkling flag.
  ''' </summary>
  Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "IsSparklingFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the organic handler, for the vegetarian flag.
  ''' </summary>
  Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "IsVegetarianFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the organic handler, for the vegan flag.
  ''' </summary>
  Public Sub IsVeganFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Try

      With _cfg.Fields

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

        RefreshState()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "IsVeganFilterCheckBox_ToggleStateChanged")
    End Try
  End Sub

#End Region

#End Region

#Region " State "

  ''' <summary>
  ''' Builds the State from one Boolean: True when the grid cache is Nothing or its Data is empty
  ''' according to IsEmpty. For example, right after any filter change the cache is Nothing, so the
  ''' result is True even if the grid still shows rows.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields

      Return New State(Grid_DATA.CacheItem Is Nothing OrElse QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
    End With
  End Function

  ''' <summary>
  ''' Recomputes CurrentState and re-derives the permissions of the grid tab and the export button.
  ''' Both are reset before anything is applied, so a Disabled state from an earlier call does not
  ''' stick once data exists.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()

        .GridTab.ControlPermissions.ResetState()
        .ExportReportButton.ControlPermissions.ResetState()

        ' Export is the only control with a state rule: it is disabled when there is no grid data.
        ' The grid tab is reset and reapplied with no state-based change.
        If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        ' ApplyPermissionType comes after the StatePermissionType assignment so the new state
        ' takes effect in the same call.
        .ExportReportButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()

      End With

    Catch ScreenEx As ScreenDataException
      _cfg.SetAbortAndClose(ScreenEx.ErrorType, ScreenEx.Message, Nothing, ScreenEx.ParameterText, ScreenEx.UserErrorMessage)

    Catch Ex As Exception
      _cfg.SetAbortAndClose(19, , Ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Stock_AgedReport\Stock_AgedReport.List\BusinessLogic.vb", "RefreshState")
    End Try
  End Sub

#End Region

End Class
End Namespace
