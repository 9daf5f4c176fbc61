' Drives the product price list screen: it turns filter panel changes, keyboard shortcuts, grid
' edits and button clicks into calls on the shared configuration object, its Fields and its
' DataBinder. Each filter change handler clears Grid_DATA.CacheItem, hides the content panel once
' the screen is initialised and calls RefreshState, which recomputes whether the export button is
' allowed. Grid edits store a per-row validity flag, and Grid_RefreshControlPermissions uses that
' flag to switch the main form, menus and filters into a modal mode while unsaved changes exist.
' Saving ends in a full configuration Refresh on success and a grid-only reload on failure;
' cancelling is a plain Refresh.
Imports QUAVIRA.Common

Namespace ProductPrice.List

  ''' <summary>
  ''' Keeps no screen data of its own apart from the last computed State. Every handler reads and
  ''' writes controls through _cfg.Fields. The unsaved-change mode is remembered in a Static local
  ''' of Grid_RefreshControlPermissions, which in Visual Basic keeps its value per instance of this
  ''' class.
  ''' </summary>
  Public Class BusinessLogic

#Region "Fields"

    ''' <summary>
    ''' The screen configuration passed in at construction. It is the only route to the controls,
    ''' the data binder, the spawn parameters and the abort-and-close handling, so every method here
    ''' depends on it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Assigned only in RefreshState, so it is Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Gives other types in the assembly read-only access to the last computed state. It is not
    ''' recomputed on read, so it reflects the most recent RefreshState call rather than the live
    ''' filter values.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Only stores the configuration and touches no controls. The handlers below therefore rely on
    ''' the configuration's Fields already existing by the time any event fires.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      _cfg = config

    End Sub

#End Region

#Region "Methods"

#Region "Events"

#Region "Buttons"

    ''' <summary>
    ''' Opens the price export editor as a dialog seeded with the current filter values, after the
    ''' custom PreNav hook has had a chance to stop the navigation. A hook that returns Success
    ''' False ends the click, and its message is shown only when HasMessage is set. A hook that
    ''' throws also ends the click, so the dialog never opens after a failed hook.
    ''' </summary>
    Public Sub EDITEXPORTPRICESBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
        Try
          ' The hook result is stored on the configuration's CustomMethodResult rather than in a
          ' local, so it stays readable there after this method returns.
          _cfg.CustomMethodResult = _cfg.CustomMethods.EditExportPricesButton_PreNav(sender, e)
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Exit Sub
          End If
        Catch ex As Exception
          ' The exception is logged with this method's name and then swallowed. Unlike the other
          ' handlers, this path does not call SetAbortAndClose, so the screen is not aborted.
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\ProductPrice\ProductPrice.List\BusinessLogic.vb", "EDITEXPORTPRICESBUTTON_Click")
          Exit Sub
        End Try
        ' The supplier and product are taken from the hidden FilterSupplierID and ProductID fields
        ' rather than from the selector text boxes, which hold only display names. The remaining
        ' values are read from the filter combos, check boxes and search text at the moment of the
        ' click.
        result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(spawnConfiguration:=GetType(Screens.ExcelExport_ProductPrice.Editor.Configuration), spawnParameters:=New Screens.ExcelExport_ProductPrice.Editor.SpawnParameters With {
          .Main_ClientTypeID = _cfg.Fields.ClientTypeIDFilterComboBox.SelectedValue,
          .Main_DBSearchText = _cfg.Fields.DBSearchTextFilterTextBox.Value,
          .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked,
          .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked,
          .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked,
          .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked,
          .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue,
          .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
          .Main_ProductID = _cfg.Fields.ProductID,
          .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue,
          .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
          .Main_StockTypeID = _cfg.Fields.StockTypeIDFilterComboBox.SelectedValue,
          .Main_SupplierID = _cfg.Fields.FilterSupplierID
          })

        ' All post-dialog work is skipped while the screen's data binder holds unsaved edits, so
        ' neither a Refresh nor a change of focus happens on top of pending changes.
        If Not _cfg.DataBinder.IsDirty Then

          ' The screen refreshes after any result other than Cancel, and also after a Cancel when
          ' the dialog reports HasRowVersionValidation. For example, a cancelled dialog with
          ' HasRowVersionValidation set takes both branches: it refreshes here, then focuses the
          ' first filter below.
          If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
            _cfg.Refresh()
          End If

          If result.Result = DialogResult.Cancel Then
            _cfg.SelectFirstFilter()
          End If

        End If
      End With
    End Sub

    ''' <summary>
    ''' Opens the price import details screen with default spawn parameters and replaceWindow False,
    ''' so this list stays open and none of its filters are passed on.
    ''' </summary>
    Public Sub VIEWPRODUCTPRICEIMPORTBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        CloudStreet.WinForms.Base.App.MainForm.OpenScreen(spawnConfiguration:=GetType(Screens.ProductPriceImport.Details.Configuration),
                                                          spawnParameters:=New Screens.ProductPriceImport.Details.SpawnParameters, replaceWindow:=False)
      End With
    End Sub

#End Region

#End Region

#Region "Form"

    ''' <summary>
    ''' Maps keys to screen actions. Every branch ends with Exit Sub, so one key press runs at most
    ''' one action. F12 and F11 only move focus to the grid's save or cancel button, while Alt+S and
    ''' Alt+C also run the matching handler. All four act only when the selected tab is "Grid". The
    ''' Alt variants also require the button's current permission to be Normal, so the keyboard
    ''' cannot reach a button that is not enabled.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg

          If e.KeyCode = Keys.F12 Then
            If (.Fields.Tabs.SelectedTab = "Grid") Then
              _cfg.Fields.GridSaveButton.Select()
            End If
            Exit Sub
          End If


          ' GridSaveButton_Click is called with Nothing for sender and e. It ignores both
          ' arguments and repeats the Normal permission check itself.
          If e.Alt = True AndAlso e.KeyCode = Keys.S Then
            If (.Fields.GridSaveButton).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal Then
              If .Fields.Tabs.SelectedTab = "Grid" Then
                _cfg.Fields.GridSaveButton.Select()
                .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
              End If
            End If
            Exit Sub
          End If

          If e.KeyCode = Keys.F11 Then
            If (.Fields.Tabs.SelectedTab = "Grid") Then
              _cfg.Fields.GridCancelButton.Select()
            End If
            Exit Sub
          End If

          ' Alt+C mirrors Alt+S. CancelButton_Click ignores its arguments, so passing Nothing is
          ' enough.
          If e.Alt = True AndAlso e.KeyCode = Keys.C Then
            If (.Fields.GridCancelButton).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal Then
              If .Fields.Tabs.SelectedTab = "Grid" Then
                _cfg.Fields.GridCancelButton.Select()
                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End If
            End If
            Exit Sub
          End If

          ' A width of 0 for the expanded filter panel column means the panel is collapsed, so F4
          ' highlights the expand button; any other width highlights the collapse button. Neither
          ' button is clicked here.
          If e.KeyCode = Keys.F4 Then
            If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          ' Alt+F does not require the Grid tab; it is gated only by the Filter button's current
          ' permission. Grid_RefreshControlPermissions sets that button's ModalPermissionType to
          ' Disabled during unsaved edits, and the filter handlers set it to Disabled when
          ' Filters_IsValid fails.
          If e.Alt = True AndAlso e.KeyCode = Keys.F Then
            If (.Fields.FilterPanelFilterButton).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal Then
              _cfg.Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          ' Alt+L runs the clear handler, gated only by the Clear button's current permission,
          ' which Grid_RefreshControlPermissions also sets to Disabled while edits are pending.
          If e.Alt = True AndAlso e.KeyCode = Keys.L Then
            If (.Fields.FilterPanelClearButton).ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal Then
              _cfg.Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With
      Catch exdb As Structures.ScreenDataException
        ' A ScreenDataException carries its own error type, parameter text and user message, and
        ' all of them are forwarded. Any other exception is recorded with the generic Exception
        ' type and the exception object attached.
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        ' This runs whether or not an exception was caught here. An abort flag set on the
        ' configuration by a call made inside the Try therefore also leads to the critical error
        ' handling.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Refresh"

    ''' <summary>
    ''' Initialises the grid the first time the Grid tab needs it. Grid data is then reloaded when
    ''' the screen has not finished initialising, when the grid holds unsaved edits, or when
    ''' Grid_DATA reports itself invalid. After a reload the grid's dependency permission is set to
    ''' Normal; this is the only place in this class that sets it.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      With _cfg.Fields
        If Not .Grid.IsInitialised Then .Grid.Initialise()
        If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
          _cfg.DataBinder.Refresh_Grid()
          _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
        End If
      End With
    End Sub

#End Region

#Region "Grid"

#Region "Events"

#Region "Cells"

    ''' <summary>
    ''' Runs after a grid edit or a delete click. The row's hidden COLUMN_ISVALID cell is rewritten
    ''' from Grid_RowIsValid so that Grid_IsValid can later scan the stored flags without rechecking
    ''' every field. A Nothing row skips that step, but the control permissions are still refreshed.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      If row IsNot Nothing Then
        row.Value(ProductPrice.List.Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      End If
      Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.EnterRow, _cfg.Fields.Grid.Name)
    End Sub

    ''' <summary>
    ''' Seeds a new row with the filter panel's current values. A row whose ProductPriceID is
    ''' Nothing has no database key, and each of its empty cells takes the matching filter value.
    ''' Cells that already hold a value are left alone, so this can run for every cell editor
    ''' without overwriting what the user typed. For example, with the Organic filter ticked, a new
    ''' row starts with IsOrganic True.
    ''' </summary>
    Public Sub Grid_CellEditorInitialised(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.FilterSupplierID) Is Nothing Then
            row.Value(Fields.Grid_Columns.FilterSupplierID) = .FilterSupplierID
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsAgency) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsAgency) = .IsAgencyFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsAgencyOrVindies) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsAgencyOrVindies) = .IsAgencyOrVindiesFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsBiodynamic) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsBiodynamic) = .IsBiodynamicFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsFineWine) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsFineWine) = .IsFineWineFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsNotAgencyAndNotVindies) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsNotAgencyAndNotVindies) = .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsOrganic) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsOrganic) = .IsOrganicFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsSparkling) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsSparkling) = .IsSparklingFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsVegan) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsVegan) = .IsVeganFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsVegetarian) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsVegetarian) = .IsVegetarianFilterCheckBox.IsChecked
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsVindies) Is Nothing Then
            row.Value(Fields.Grid_Columns.IsVindies) = .IsVindiesFilterCheckBox.IsChecked
          End If
        End If

        ' The strength limits are copied from the filter text boxes, so a new row starts with the
        ' same minimum and maximum strength as the current filter, including Nothing when the
        ' boxes are empty.
        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.MaxProductStrength) Is Nothing Then
            row.Value(Fields.Grid_Columns.MaxProductStrength) = .MaxProductStrengthFilterTextBox.Value
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.MinProductStrength) Is Nothing Then
            row.Value(Fields.Grid_Columns.MinProductStrength) = .MinProductStrengthFilterTextBox.Value
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.ProducerID) Is Nothing Then
            row.Value(Fields.Grid_Columns.ProducerID) = .ProducerIDFilterComboBox.SelectedValue
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.ProductCategoryID) Is Nothing Then
            row.Value(Fields.Grid_Columns.ProductCategoryID) = .ProductCategoryIDFilterComboBox.SelectedValue
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.ProductSubCategoryID) Is Nothing Then
            row.Value(Fields.Grid_Columns.ProductSubCategoryID) = .ProductSubCategoryIDFilterComboBox.SelectedValue
          End If
        End If

        If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.ProductTypeID) Is Nothing Then
            row.Value(Fields.Grid_Columns.ProductTypeID) = .ProductTypeIDFilterComboBox.SelectedValue
          End If
        End If

        ' Only the ProductID column needs extra work. For a new row its combo is rebound to the
        ' list returned by Product_SimpleList.Get; rows that already have a ProductPriceID keep
        ' whatever the combo already holds.
        Select Case (column.ColumnName)

          Case Fields.Grid_Columns.ProductID.ColumnName
            If row.Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
              Dim cacheItemProductList = Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get()
              If Not cacheItemProductList.Success Then
                ' This handler has no Try, so the ScreenDataException built from the failed result
                ' propagates to whatever raised the cell editor event.
                Throw New Structures.ScreenDataException(cacheItemProductList)
              End If
              .Grid.RebindCombo(cacheItemProductList.Data)
            End If

        End Select
      End With

    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Handles the per-row delete button. A row without a key is removed from the grid outright,
    ''' while a row with a key is toggled between deleted and not deleted through COLUMN_ISDELETED,
    ''' so a second click restores it. A row that was not added here and still has no ProductPriceID
    ''' is refused with a message.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_DELETEBUTTON"
            If Not .Grid.CurrentRow(False).IsAdded Then
              If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProductPriceID) Is Nothing Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                Exit Sub
              End If
            End If
            ' A key that is Nothing or DBNull means the row exists only in the grid, so it is
            ' removed rather than flagged.
            If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProductPriceID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProductPriceID) Is DBNull.Value Then
              .Grid.DeleteCurrentRow()
            Else
              ' Flagging instead of removing keeps the row visible so it can be undeleted.
              ' Grid_RowIsValid treats flagged rows as valid, so a deleted row with missing fields
              ' no longer blocks saving.
              .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
            End If
            .Grid.RepaintCurrentRow()
            ' The grid is marked dirty explicitly so that Grid_RefreshControlPermissions, called
            ' from Grid_GridChanged on the next line, sees pending changes even when only the
            ' delete flag moved.
            .Grid.IsDirty = True
            Me.Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Shows the stored save error for a row when its error button cell is clicked. Clicks on any
    ''' other column, or on a row whose COLUMN_ERRORFLAG is not set, do nothing; CBool turns a
    ''' Nothing flag into False.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) Then
          If CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
            If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
              CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
            Else
              CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
            End If
          End If
        End If
      End With
    End Sub

#End Region

#End Region

#End Region

#Region "FilterPanel"

#Region "Events"

#Region "Buttons"

    ''' <summary>
    ''' Clears the cached grid data so the next load fetches rows for the current filters, records
    ''' that the Filter button was pressed, and refreshes the screen. Every filter change handler
    ''' sets IsFilterButtonClicked back to False, so any later filter change clears the flag again.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' Resets every filter to empty and reloads. SpawnParameters is also replaced with a new
    ''' instance, so the Refresh that follows sees default spawn parameters instead of the ones the
    ''' screen was opened with. Selector filters keep the key in a field and the display text in the
    ''' selector box, so both halves are cleared. IsFilterButtonClicked is set to False before the
    ''' Refresh, the opposite of FilterButton_Click.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters() 'Reset the spawnFilterValuesParameters 
        .DBSearchTextFilterTextBox.Value = Nothing
        .ClientTypeIDFilterComboBox.SelectedValue = Nothing
        .StockTypeIDFilterComboBox.SelectedValue = Nothing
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
        .FilterSupplierID = Nothing
        .FilterSupplierIDFilterSelector.Value = Nothing
        .IsAgencyFilterCheckBox.IsChecked = False
        .IsVindiesFilterCheckBox.IsChecked = False
        .IsAgencyOrVindiesFilterCheckBox.IsChecked = False
        .IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .MinProductStrengthFilterTextBox.Value = Nothing
        .MaxProductStrengthFilterTextBox.Value = Nothing

        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel and moves focus to the first control inside the content panel, so
    ''' keyboard input continues in the content area. The cast requires the content panel to be a
    ''' TableLayoutPanel that contains at least one control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

      CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and then focuses the first filter, the reverse of the collapse
    ''' handler.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

      CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Opens the supplier selector with no supplier preselected. On any result other than Cancel,
    ''' the chosen SupplierID is kept in FilterSupplierID, which the export dialog and new grid rows
    ''' read, and the supplier name goes into the selector box for display. A Cancel leaves both
    ''' unchanged.
    ''' </summary>
    Public Sub FilterSupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
        result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(spawnConfiguration:=GetType(Screens.Supplier.Selector.Configuration),
                                                                   spawnParameters:=New Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
        If Not result.Result = DialogResult.Cancel Then
          .FilterSupplierID = CType(result.Fields, Screens.Supplier.Selector.Fields).SupplierID
          .FilterSupplierIDFilterSelector.Value = CType(result.Fields, Screens.Supplier.Selector.Fields).SupplierName
        End If
      End With
    End Sub
    ''' <summary>
    ''' Works like the supplier selector, except that the product selector's spawn parameters
    ''' receive the current filter values, including the agency and Vindies flags. The ProductID
    ''' field holds the chosen key, and the selector box shows ProductFullName.
    ''' </summary>
    Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult
        result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(spawnConfiguration:=GetType(Screens.Product.Selector.Configuration),
                                                                   spawnParameters:=New Screens.Product.Selector.SpawnParameters With {.Main_IsAgency = _cfg.Fields.IsAgencyFilterCheckBox.IsChecked,
          .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked,
          .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked,
          .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked,
          .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked,
          .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked,
          .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked,
          .Main_IsVindies = _cfg.Fields.IsVindiesFilterCheckBox.IsChecked,
          .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue,
          .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
          .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue,
          .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
          .ProductID = Nothing})
        If Not result.Result = DialogResult.Cancel Then
          .ProductID = CType(result.Fields, Screens.Product.Selector.Fields).ProductID
          .ProductIDFilterSelector.Value = CType(result.Fields, Screens.Product.Selector.Fields).ProductFullName
        End If
      End With
    End Sub

#End Region

#Region "TextChanged"

    ''' <summary>
    ''' All filter change handlers below follow this pattern. They enable or disable the Filter
    ''' button from DataBinder.Filters_IsValid and drop Grid_DATA.CacheItem. Once the screen is
    ''' initialised, they also clear IsFilterButtonClicked and hide the content panel, so rows
    ''' fetched for the old filters are not left on show. RefreshState then rebuilds the state with
    ''' the cache now empty. While IsInitialised is still False during screen set-up, the content
    ''' panel is left as it is.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The code is the same as the search text handler. Client type feeds no dependent filter, so
    ''' no list is reloaded and the chosen product is kept.
    ''' </summary>
    Public Sub ClientTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The code is the same as the search text handler. Stock type feeds no dependent list and
    ''' leaves the chosen product in place.
    ''' </summary>
    Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Product type is the top of a cascade. Changing it empties the category, reloads the category
    ''' list for the new type and clears any chosen product. With no type selected, the category
    ''' combo is cleared and its dependency permission is set to Modal instead of Normal.
    ''' </summary>
    Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
          If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
            ' The category list comes from ProductCategory.Get, filtered by the selected type, and
            ' is kept in FILTER_PANEL_DATA. A failed fetch throws a ScreenDataException, which the
            ' Catch below turns into an abort-and-close of the screen.
            FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(productTypeID:=.ProductTypeIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then
              Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
            End If
            ' IsSuppressEvents is switched on only around the Initialize call and off again
            ' straight after. It is read through the WFSV type name rather than through this
            ' screen, so it is not limited to this screen.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .ProductCategoryIDFilterComboBox.Clear()
            .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal
          End If
          ' Clearing both ProductID and the selector text keeps the key and its display name in
          ' step. The product selector button is then set to Normal so that a new product can be
          ' picked.
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' This is the second level of the cascade. It repeats the product type steps one level down,
    ''' reloading subcategories for the chosen category and setting Modal dependency permission when
    ''' no category is selected.
    ''' </summary>
    Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
          If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
            ' A failed subcategory fetch throws, so the subcategory combo is only initialised with
            ' data from a successful result.
            FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(productCategoryID:=.ProductCategoryIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then
              Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
            End If
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .ProductSubCategoryIDFilterComboBox.Clear()
            .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal
          End If
          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' This is the bottom of the cascade. Subcategory has no dependent combo, so only the chosen
    ''' product is cleared before the usual cache and panel reset.
    ''' </summary>
    Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Unlike the search text, client type and stock type handlers, this handler also clears the
    ''' chosen product and re-enables the product selector button, in addition to the usual cache
    ''' and panel reset.
    ''' </summary>
    Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The code is the same as the organic flag handler.
    ''' </summary>
    Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The code is the same as the organic flag handler.
    ''' </summary>
    Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The code is the same as the organic flag handler.
    ''' </summary>
    Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The code is the same as the organic flag handler.
    ''' </summary>
    Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The code is the same as the organic flag handler.
    ''' </summary>
    Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' A new producer clears the chosen product, just as the attribute flags do.
    ''' </summary>
    Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          .ProductID = Nothing
          .ProductIDFilterSelector.Value = Nothing
          .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' A change to the supplier selector text leaves the chosen product alone. It only re-evaluates
    ''' the Filter button, drops the cache, hides the content panel and refreshes the state.
    ''' </summary>
    Public Sub FilterSupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With
      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' This handler does not touch ProductID. ProductIDFilterSelector_Button_Click sets the
    ''' selector text right after storing the key, so clearing the key here would lose the selection
    ''' just made.
    ''' </summary>
    Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The strength boxes re-evaluate the Filter button on every text change. Range checks run
    ''' separately when focus leaves the box.
    ''' </summary>
    Public Sub MinProductStrengthFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub MaxProductStrengthFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()
        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Checks the minimum strength against the text box's own MinValue and MaxValue when focus
    ''' leaves, and blanks an out-of-range entry after telling the user. The limits are formatted
    ''' with p2, so a MinValue of 0.05 would appear as 5.00 with a percent sign. The second test
    ''' sees the possibly cleared value, so at most one message appears per leave.
    ''' </summary>
    Public Sub MinProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be less than {0:p2}", .MinProductStrengthFilterTextBox.MinValue))
          .MinProductStrengthFilterTextBox.Value = Nothing
        End If

        If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be greater than {0:p2}", .MinProductStrengthFilterTextBox.MaxValue))
          .MinProductStrengthFilterTextBox.Value = Nothing
        End If

      End With
    End Sub

    ''' <summary>
    ''' Applies the same two range checks, with the same one-message behaviour, to the maximum
    ''' strength box using its own MinValue and MaxValue.
    ''' </summary>
    Public Sub MaxProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be less than {0:p2}", .MaxProductStrengthFilterTextBox.MinValue))
          .MaxProductStrengthFilterTextBox.Value = Nothing
        End If

        If .MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be greater than {0:p2}", .MaxProductStrengthFilterTextBox.MaxValue))
          .MaxProductStrengthFilterTextBox.Value = Nothing
        End If

      End With
    End Sub

#End Region

#End Region

#End Region

#Region "Grid"

#Region "Functions"

#Region "PermissionType"

    ''' <summary>
    ''' Switches the screen into or out of modal mode and then sets the grid's save and cancel
    ''' buttons. Modal mode applies while either the screen's data binder or the grid is dirty. In
    ''' that mode the other windows, both menus and the filter inputs are set to Modal, while the
    ''' Filter, Clear, export, import and selector buttons are set to Disabled.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)


      Dim mainFormAndFilterPermissionType As CloudStreet.WinForms.Security.PermissionType
      Dim filterButtonPermissionType As CloudStreet.WinForms.Security.PermissionType


      ' This Static local keeps its value between calls on this instance and starts as False, so
      ' the bulk permission block runs only when the mode actually changes. For example, a first
      ' call on a clean grid finds IsAdding False, equal to isModal, and skips the block. The
      ' first edit makes IsAdding True and switches everything to Modal. A later call with the
      ' grid still dirty skips the block again.
      Static isModal As Boolean

      With _cfg.Fields

        'Determine if we are in a modal state
        Dim IsAdding = _cfg.DataBinder.IsDirty

        'Check for newrow's
        If _cfg.Fields.Grid.IsDirty Then
          IsAdding = True
        End If

        Dim GridIsValid As Boolean = True
        If Not Grid_IsValid() Then GridIsValid = False


        If IsAdding <> isModal Then

          isModal = IsAdding

          CloudStreet.WinForms.Base.App.MainForm.IsModal = IsAdding

          If IsAdding Then
            mainFormAndFilterPermissionType = CloudStreet.WinForms.Security.PermissionType.Modal
            filterButtonPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          Else
            mainFormAndFilterPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
            filterButtonPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          End If

          CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(mainFormAndFilterPermissionType)
          CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          '======================================
          'Time that needs to be greyed out START
          '======================================
          .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .ClientTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .StockTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .FilterSupplierIDFilterSelector.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          ' Selector buttons use filterButtonPermissionType, so during edits they become Disabled
          ' like the Filter and Clear buttons, while their text boxes become Modal like the other
          ' inputs.
          .FilterSupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = filterButtonPermissionType
          .IsAgencyFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = filterButtonPermissionType
          .MinProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .MaxProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = mainFormAndFilterPermissionType
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = filterButtonPermissionType
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = filterButtonPermissionType
          .EditExportPricesButton.ControlPermissions.ModalPermissionType = filterButtonPermissionType
          .ViewProductPriceImportButton.ControlPermissions.ModalPermissionType = filterButtonPermissionType
          '======================================
          'Time that needs to be greyed out END
          '======================================


        End If

        ' Save and cancel are recalculated on every call, not only on a mode change. Save is
        ' Normal only while changes are pending and Grid_IsValid passes, and Cancel is Normal
        ' whenever changes are pending. For example, a new row without a ProductID leaves Save
        ' Disabled but Cancel Normal.
        If IsAdding Then
          If GridIsValid Then
            .GridSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
          Else
            .GridSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If
        Else
          .GridSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

        If IsAdding Then
          .GridCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
        Else
          .GridCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

        ' The grid's own permissions are applied last, after both buttons have been set.
        .Grid.ApplyPermissionType()

      End With

    End Sub

#End Region

    ''' <summary>
    ''' A disabled grid, or one without data, counts as valid. Otherwise the result comes from the
    ''' COLUMN_ISVALID values that Grid_GridChanged writes into each row, not from rechecking
    ''' fields: any row not marked valid makes the whole grid invalid.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

      With _cfg.Fields
        If .Grid.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

        Dim gridHasInvalidRows = .Grid.Data.AsEnumerable().Any(Function(ByVal row As DataRow) As Boolean
                                                                 Return Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
                                                               End Function)

        ' When every stored row is marked valid but the grid is dirty, the result depends on the
        ' current row alone, which is validated afresh through Grid_RowIsValid using
        ' CurrentRow(True).
        If Not gridHasInvalidRows AndAlso .Grid.IsDirty Then
          'Need to validate the current (dirty) row as it is no longer in the Grid.Data.DefaultView
          Return Grid_RowIsValid(.Grid.CurrentRow(True))
        Else
          Return Not gridHasInvalidRows
        End If

      End With

    End Function

    ''' <summary>
    ''' A Nothing row is invalid. A row flagged as deleted is always valid, whatever its fields
    ''' hold. Any other row needs a client type, stock type, product and item price, and the price
    ''' must not be negative. For example, a price of 0 passes and a price of -0.01 fails.
    ''' </summary>
    Public Function Grid_RowIsValid(row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean

      With _cfg.Fields
        If row Is Nothing Then Return False
        If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

        If row.ValidationValue(Fields.Grid_Columns.ClientTypeID) Is Nothing Then Return False
        If row.ValidationValue(Fields.Grid_Columns.StockTypeID) Is Nothing Then Return False
        If row.ValidationValue(Fields.Grid_Columns.ProductID) Is Nothing Then Return False
        If row.ValidationValue(Fields.Grid_Columns.ItemPrice) Is Nothing Then Return False
        If row.ValidationValue(Fields.Grid_Columns.ItemPrice) < 0 Then Return False

        Return True
      End With

    End Function

#End Region

#End Region

#Region "State"

    ''' <summary>
    ''' Builds a new State from whether Grid_DATA.CacheItem is empty. The filter handlers empty the
    ''' cache, so after any filter change the State is built with True.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        Return New State(Grid_DATA.CacheItem Is Nothing)

      End With

    End Function

    ''' <summary>
    ''' Recomputes the state and reapplies the permissions that depend on it. The state permissions
    ''' of the Grid tab and the export button are reset first, so the Disabled applied below
    ''' reflects only the current state. The export button is disabled while HasInvalidGrid is set,
    ''' and the Grid tab is only reset and reapplied.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields
          _currentState = GetState()

          .GridTab.ControlPermissions.ResetState()
          .EditExportPricesButton.ControlPermissions.ResetState()

          If _currentState.HasInvalidGrid Then .EditExportPricesButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          .EditExportPricesButton.ControlPermissions.ApplyPermissionType()

          .GridTab.ControlPermissions.ApplyPermissionType()

        End With

      Catch exdb As Structures.ScreenDataException
        _cfg.SetAbortAndClose(exdb.ErrorType, exdb.Message, parameterText:=exdb.ParameterText, userErrorMessage:=exdb.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, exception:=ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Actions"

#Region "Saves"

    ''' <summary>
    ''' Saves the grid through DataBinder.Grid_Save. Nothing happens unless the save button's
    ''' current permission is Normal, and that check also covers the Alt+S shortcut. On full success
    ''' the whole screen is refreshed. Otherwise only the grid is reloaded through Refresh_Grid, and
    ''' SaveErrorMessage is shown when the grid reports errors.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

      Dim isValidationSuccessful As Boolean = True
      Dim saveSuccess As Boolean = True

      Dim isSomeChangesSaved As Boolean = False

      With _cfg.Fields
        If .GridSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Normal Then Exit Sub

        If isValidationSuccessful Then
          If saveSuccess Then saveSuccess = _cfg.DataBinder.Grid_Save()
          If .Grid.IsPartialSuccess Then isSomeChangesSaved = True


          If .Grid.HasError Then
            ' With an ErrorCount of 3 the message begins "3 record(s) could not be saved". The
            ' text is stored on the grid in SaveErrorMessage and is reset to Nothing after a save
            ' attempt that reports no errors.
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            .Grid.SaveErrorMessage = Nothing
          End If

        End If

        If isValidationSuccessful And saveSuccess Then
          _cfg.Refresh()
        Else
          If isValidationSuccessful Then
            _cfg.DataBinder.Refresh_Grid()
            If .Grid.HasError Then
              CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
            End If

          End If
        End If
      End With

    End Sub

    ''' <summary>
    ''' Cancelling is done entirely by the configuration's Refresh; no row is reverted individually
    ''' here.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' When focus leaves an invalid grid and the current row is the grid's new-row placeholder,
    ''' that row is deleted so an unfinished new row is not left behind. Rows that are not new rows
    ''' are never removed here, even when invalid.
    ''' </summary>
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If Not Grid_IsValid() Then
          If .Grid.CurrentRow(OKToAddRows:=False) IsNot Nothing Then
            If .Grid.CurrentRow(OKToAddRows:=False).IsNewRow Then
              .Grid.DeleteCurrentRow()
            End If
          End If
        End If
      End With
    End Sub

#End Region

#End Region

#End Region

  End Class

End Namespace
