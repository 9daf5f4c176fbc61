' Event handling and validation for a list screen of broking client prices. A filter panel narrows
' a grid of price rows, each keyed by selling client and product. Every filter-change handler
' follows the same steps: recompute the Filter button's permission, discard the cached grid data,
' hide the content panel once the screen is initialised, and call RefreshState so Export is only
' enabled while grid data exists. Grid edits go through Grid_GridChanged, which stores each row's
' validity in a hidden column and then calls Grid_RefreshControlPermissions. That method locks
' filters, menus and other windows while the binder or grid is dirty, and enables Save only when
' Grid_IsValid passes. Most handlers report failures through SetAbortAndClose and, in a Finally
' block, escalate to ScreenCriticalError whenever the configuration's abort flag is set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Reports.BrokingClientPrice.Excel
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Enumerations
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Product.Selector
Imports QUAVIRA.Main.Screens.Client.Selector
Imports QUAVIRA.Main.Screens.BrokingStock.List
Namespace BrokingClientPrice.List
''' <summary>
''' Keeps no screen data of its own apart from the last State snapshot. Every handler reads and
''' writes controls through the Fields object of the Configuration given at construction, and loads
''' or saves through that configuration's DataBinder.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' The one screen this logic serves. It supplies Fields, DataBinder, SpawnParameters, the
    ''' initialised and filter-clicked flags and the abort-and-close mechanism. It is ReadOnly, so
    ''' an instance stays bound to that screen for its lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced on every RefreshState call with a fresh State from GetState. Read through
    ''' CurrentState both inside this class and by other code in the assembly.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
    ''' <summary>
    ''' Only stores the configuration. No controls are touched here, so Fields may still be
    ''' unpopulated when the object is created.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds the Excel report from the filter values currently on screen, not from the grid rows,
    ''' so unsaved grid edits never appear in the export. The client and product arguments come from
    ''' the Fields.SellingClientID and Fields.ProductID properties set by the selector dialogs, not
    ''' from the selector text boxes.
    ''' </summary>
    Sub ExportReportButton_Click(sender As Object, e As EventArgs)

        Dim f As Fields = _cfg.Fields

        Try
            Dim r = New CloudStreet.Reporting.Helpers.ReportHelper(New Report(f.DBSearchTextFilterTextBox.Value,
                                                                              f.SellingClientID,
                                                                              f.ProductTypeIDFilterComboBox.SelectedValue,
                                                                              f.ProductCategoryIDFilterComboBox.SelectedValue,
                                                                              f.ProductSubCategoryIDFilterComboBox.SelectedValue,
                                                                              f.IsOrganicFilterCheckBox.IsChecked.Value,
                                                                              f.IsBiodynamicFilterCheckBox.IsChecked.Value,
                                                                              f.IsFineWineFilterCheckBox.IsChecked.Value,
                                                                              f.IsSparklingFilterCheckBox.IsChecked.Value,
                                                                              f.IsVegetarianFilterCheckBox.IsChecked.Value,
                                                                              f.IsVeganFilterCheckBox.IsChecked.Value,
                                                                              f.ProducerIDFilterComboBox.SelectedValue,
                                                                              f.ProductID))

            ' OpenAsExcel reports failure through its return value rather than by throwing, so
            ' this path shows the helper's own ErrorMessage and is not logged.
            If Not r.OpenAsExcel() Then
                MessageBoxHelper.ShowOK(r.ErrorMessage)
            End If

        Catch ex As CacheItemException
            ' CacheItemException carries a message meant for the user, which is shown in place of
            ' the technical text. Unlike the filter handlers, export failures are logged and
            ' reported but never abort the screen.
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            ' Any other failure is logged, and its raw message is shown after a fixed prefix. Exit
            ' Sub skips the cleanup line below, which only clears a local reference.
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
            Exit Sub
        End Try

        f = Nothing
    End Sub

    ''' <summary>
    ''' Maps keyboard shortcuts onto the screen's buttons. F12 and F11 only move focus to Save or
    ''' Cancel, and only on the grid tab. Alt+S and Alt+C also run the handler, but only when that
    ''' button has Write permission, so a shortcut cannot get round a disabled button. Alt+F and
    ''' Alt+L work on any tab.
    ''' </summary>
    Sub KeyDown(e As KeyEventArgs)
        Try
            Dim c = _cfg
            ' Branches are tested in order and modifiers are not checked for the function keys, so
            ' Alt+F12 takes this first branch. In the Alt branches, And is evaluated after the
            ' comparison, giving e.Alt And (KeyCode = key).
            If e.KeyCode = Keys.F12 Then
                If c.Fields.Tabs.SelectedTab = TAB_GRID Then
                    _cfg.Fields.GridSaveButton.Select()
                End If
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' Same permission test the button itself obeys. Without a pending edit,
                ' Grid_RefreshControlPermissions leaves Save at None, so Alt+S does nothing.
                If c.Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                    If c.Fields.Tabs.SelectedTab = TAB_GRID Then
                        c.Fields.GridSaveButton.Select()
                        c.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                If c.Fields.Tabs.SelectedTab = TAB_GRID Then
                    _cfg.Fields.GridCancelButton.Select()
                End If
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If c.Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                    If c.Fields.Tabs.SelectedTab = TAB_GRID Then
                        c.Fields.GridCancelButton.Select()
                        c.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            ElseIf e.KeyCode = Keys.F4 Then
                ' A width of zero for the expanded filter panel column means the panel is
                ' collapsed, so F4 points the user at Expand; otherwise it points at Collapse.
                If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                End If
            ElseIf e.Alt And e.KeyCode = Keys.F Then
                If c.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                    c.Fields.FilterPanelFilterButton.Select()
                    c.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If
            ElseIf e.Alt And e.KeyCode = Keys.L Then
                If c.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                    c.Fields.FilterPanelClearButton.Select()
                    c.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                End If
            End If

        Catch ex As ScreenDataException
            ' ScreenDataException already carries the error type, parameter text and user message,
            ' which are passed through unchanged. Any other exception is recorded as
            ' MethodNotCoded with the exception attached.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)

        Finally
            ' Runs whether or not an exception was thrown here, so an abort flag already set on
            ' the configuration, for example by a handler invoked from a shortcut, also brings up
            ' the critical-error path.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try
    End Sub

    'Grid Events
    Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        ' The grid is built lazily the first time its tab is shown, and it must exist before the
        ' data binder fills it.
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' The reload is skipped only when all three hold: the screen is initialised, the grid has
        ' no unsaved changes, and Grid_DATA is valid. If any one of them fails, Refresh_Grid runs
        ' and the grid is given Write through its dependency permission.
        If (Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty)) OrElse (Not Grid_DATA.IsValid) Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Write
        End If
    End Sub

    Sub Grid_GridChanged(sender As Object, row As GridRow)
        If Not row Is Nothing Then
            ' The row's validity is written into the hidden COLUMN_ISVALID so that Grid_IsValid
            ' can scan the data table without revalidating every row. A Nothing row skips this,
            ' but permissions are still recomputed.
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        ' Save and Cancel availability, and the modal lock on filters and menus, depend on the
        ' state just stored, so this must follow the flag update.
        Grid_RefreshControlPermissions(UserInteractionType.Grid_Vertical, _cfg.Fields.Grid.Name)
    End Sub

    Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

        ' A local named Fields shadows the Fields type here, so Fields.Grid_Columns below is
        ' reached through the configuration's instance.
        Dim Fields As Fields = _cfg.Fields

        'set default values (new row only)
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            ' Each of the following pairs treats a row with no ProductID as new and fills only
            ' blank attribute columns from the current filters. A new row therefore starts out
            ' matching the filter, and values the user has already entered are never overwritten.
            ' The checkbox's IsChecked is stored as is.
            If row.Value(Fields.Grid_Columns.IsBiodynamic) Is Nothing Then row.Value(Fields.Grid_Columns.IsBiodynamic) = Fields.IsBiodynamicFilterCheckBox.IsChecked
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.IsFineWine) Is Nothing Then row.Value(Fields.Grid_Columns.IsFineWine) = Fields.IsFineWineFilterCheckBox.IsChecked
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.IsOrganic) Is Nothing Then row.Value(Fields.Grid_Columns.IsOrganic) = Fields.IsOrganicFilterCheckBox.IsChecked
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.IsSparkling) Is Nothing Then row.Value(Fields.Grid_Columns.IsSparkling) = Fields.IsSparklingFilterCheckBox.IsChecked
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.IsVegan) Is Nothing Then row.Value(Fields.Grid_Columns.IsVegan) = Fields.IsVeganFilterCheckBox.IsChecked
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.IsVegetarian) Is Nothing Then row.Value(Fields.Grid_Columns.IsVegetarian) = Fields.IsVegetarianFilterCheckBox.IsChecked
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.ProducerID) Is Nothing Then row.Value(Fields.Grid_Columns.ProducerID) = Fields.ProducerIDFilterComboBox.SelectedValue
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.ProductCategoryID) Is Nothing Then row.Value(Fields.Grid_Columns.ProductCategoryID) = Fields.ProductCategoryIDFilterComboBox.SelectedValue
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.ProductSubCategoryID) Is Nothing Then row.Value(Fields.Grid_Columns.ProductSubCategoryID) = Fields.ProductSubCategoryIDFilterComboBox.SelectedValue
        End If
        If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
            If row.Value(Fields.Grid_Columns.ProductTypeID) Is Nothing Then row.Value(Fields.Grid_Columns.ProductTypeID) = Fields.ProductTypeIDFilterComboBox.SelectedValue
        End If

        ' Only the client and product editors get fresh lists. Other columns keep whatever their
        ' editors were bound to.
        Dim dt As CacheItem
        Select Case column.ColumnName
            ' The client list is reloaded only for new rows. Once a product is set, the row's
            ' client editor keeps its existing binding.
            Case Fields.Grid_Columns.SellingClientID.ColumnName
                If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
                    dt = Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.Get(Nothing, True)
                    ' A failed load is raised as ScreenDataException built from the CacheItem.
                    ' This method does not catch it, so it goes to whoever raised the editor
                    ' event.
                    If Not dt.Success Then Throw New ScreenDataException(dt)
                    ' Replaces the open editor's drop-down list with the freshly loaded data
                    ' before the user picks from it.
                    Fields.Grid.RebindCombo(dt.Data)
                End If

            Case Fields.Grid_Columns.ProductID.ColumnName
                If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
                    ' Product choices likewise load only while the row has no product, so an
                    ' existing row's product is not offered for change through a rebound list.
                    dt = Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(True, False, Nothing, Nothing)
                    If Not dt.Success Then Throw New ScreenDataException(dt)
                    Fields.Grid.RebindCombo(dt.Data)
                End If
        End Select

        Fields = Nothing

    End Sub

    Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        ' Dispatches by the clicked button column's name. A name that matches neither case does
        ' nothing.
        Dim Fields As Fields = _cfg.Fields

        Select Case buttonName
            Case Fields.Grid_Columns.ViewBrokingStockButton.ColumnName
                ' A row with no product has no stock to show, so the click is ignored.
                If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
                    'Do Nothing

                Else
                    ' Opens the broking stock list screen already filtered to this row's selling
                    ' client and product.
                    App.MainForm.OpenScreen(GetType(Screens.BrokingStock.List.Configuration), New Screens.BrokingStock.List.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.SellingClientID),
                                                                                                                                             .ProductID = row.Value(Fields.Grid_Columns.ProductID)})
                End If

            ' Delete acts on Grid.CurrentRow, not on the row argument, so the grid must have moved
            ' its current row to the clicked one first.
            Case Fields.Grid_Columns.DeleteButton.ColumnName

                ' A newly added row with no product is refused with a message instead of being
                ' removed.
                If Fields.Grid.CurrentRow.IsAdded AndAlso Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
                    MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database.")
                Else
                    ' A row that is not newly added but has no product, or any row whose product
                    ' is DBNull, is removed from the grid outright. Rows with a product are only
                    ' flagged.
                    If Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.ProductID) Is Nothing OrElse Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.ProductID) Is DBNull.Value Then
                        Fields.Grid.DeleteCurrentRow()
                    Else
                        ' Toggles the deletion flag, so a second click restores the row: False
                        ' becomes True, then True becomes False again.
                        Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not CBool(Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED))
                    End If

                    Fields.Grid.RepaintCurrentRow()
                    ' Marking the grid dirty puts the screen into the modal editing state, so
                    ' Cancel becomes available even when the only change is a deletion mark.
                    Fields.Grid.IsDirty = True

                    ' Deleted rows always count as valid in Grid_RowIsValid. Revalidating here can
                    ' therefore clear an invalid row's flag and re-enable Save.
                    Grid_GridChanged(Fields.Grid, Fields.Grid.CurrentRow)
                End If
        End Select

        Fields = Nothing

    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        Dim Fields As Fields = _cfg.Fields

        ' Only a click on the error icon column of a row whose error flag is set shows anything.
        ' The error text is expected to have been stored in the row beforehand.
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
            ' An empty stored message still gets a fixed fallback, so the user never sees a blank
            ' box.
            If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved")
            End If
        End If

        Fields = Nothing
    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        ' A double-click runs the view-stock action when its button column has Write permission,
        ' or has Read while being neither a data action nor modal. The literal name passed is
        ' compared with ViewBrokingStockButton.ColumnName in Grid_ButtonClick, and it must equal
        ' that name for the action to run.
        Dim Fields As Fields = _cfg.Fields

        'Run the button's click event
        If Fields.Grid_Columns.ViewBrokingStockButton.ControlPermissions.CurrentPermissionType = PermissionType.Write OrElse (Fields.Grid_Columns.ViewBrokingStockButton.ControlPermissions.CurrentPermissionType = PermissionType.Read AndAlso Not Fields.Grid_Columns.ViewBrokingStockButton.IsDataAction AndAlso Not Fields.Grid_Columns.ViewBrokingStockButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_VIEWBROKINGSTOCKBUTTON", row)

        Fields = Nothing

    End Sub

    'Filter Panel
    Sub FilterButton_Click(sender As Object, e As EventArgs)

        Dim Fields As Fields = _cfg.Fields

        ' Dropping the cached grid data means the next refresh loads from the database with the
        ' current filters instead of showing old rows.
        Grid_DATA.CacheItem = Nothing
        ' Set before Refresh so the refresh sees that the filter was applied on purpose. The
        ' change handlers reset this flag to False.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

        Fields = Nothing

    End Sub

    Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        Dim Fields As Fields = _cfg.Fields

        Grid_DATA.CacheItem = Nothing
        ' Fresh SpawnParameters stop the values passed in when the screen was opened from being
        ' applied again on the next refresh.
        _cfg.SpawnParameters = New SpawnParameters
        Fields.DBSearchTextFilterTextBox.Value = Nothing
        ' Client and product are each held twice, as an ID property and as the selector's display
        ' text. Both must be cleared, or a hidden ID would keep filtering after the text is gone.
        Fields.SellingClientID = Nothing
        Fields.SellingClientIDFilterSelector.Value = Nothing
        Fields.ProductTypeIDFilterComboBox.SelectedValue = Nothing
        Fields.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
        Fields.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
        ' Unticked, not Nothing: cleared checkboxes filter as False.
        Fields.IsOrganicFilterCheckBox.IsChecked = False
        Fields.IsBiodynamicFilterCheckBox.IsChecked = False
        Fields.IsFineWineFilterCheckBox.IsChecked = False
        Fields.IsSparklingFilterCheckBox.IsChecked = False
        Fields.IsVegetarianFilterCheckBox.IsChecked = False
        Fields.IsVeganFilterCheckBox.IsChecked = False
        Fields.ProducerIDFilterComboBox.SelectedValue = Nothing
        Fields.ProductID = Nothing
        Fields.ProductIDFilterSelector.Value = Nothing
        ' Cleared before the refresh so the screen reloads as if no filter had been applied.
        _cfg.IsFilterButtonClicked = False

        _cfg.Refresh()

        Fields = Nothing

    End Sub

    Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        ' IsContentShowing is passed so the main form knows whether the content area is on show
        ' when it resizes the layout.
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        ' Focus moves to the first control of the content panel. This needs that panel to be a
        ' TableLayoutPanel with at least one child control.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)
    End Sub

    Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        ' Focus goes to the first filter so the user can type straight into the panel just opened.
        _cfg.SelectFirstFilter()
    End Sub

    Sub SellingClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        Dim Fields As Fields = _cfg.Fields
        ' The dialog opens with no client preselected.
        Dim result = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})

        ' Any result other than Cancel is taken as a choice, and the dialog's Fields are read for
        ' it.
        If Not (result.Result = Windows.Forms.DialogResult.Cancel) Then
            Dim desc = CType(result.Fields, Screens.Client.Selector.Fields)

            ' The ID drives filtering and the report; the name is only what the selector shows.
            Fields.SellingClientID = desc.ClientID
            Fields.SellingClientIDFilterSelector.Value = desc.ClientName
        End If

        Fields = Nothing
    End Sub

    Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        Dim Fields As Fields = _cfg.Fields
        ' The product dialog is seeded with the current attribute filters so that it offers
        ' matching products. This is why changing any of those filters clears the chosen product.
        Dim result = App.MainForm.OpenDialog(GetType(Screens.Product.Selector.Configuration), New Screens.Product.Selector.SpawnParameters With { .Main_IsBiodynamic = _cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked ,
                                                                                                                                               .Main_IsFineWine = _cfg.Fields.IsFineWineFilterCheckBox.IsChecked ,
                                                                                                                                               .Main_IsOrganic = _cfg.Fields.IsOrganicFilterCheckBox.IsChecked ,
                                                                                                                                               .Main_IsSparkling = _cfg.Fields.IsSparklingFilterCheckBox.IsChecked ,
                                                                                                                                               .Main_IsVegan = _cfg.Fields.IsVeganFilterCheckBox.IsChecked ,
                                                                                                                                               .Main_IsVegetarian = _cfg.Fields.IsVegetarianFilterCheckBox.IsChecked ,
                                                                                                                                               .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue ,
                                                                                                                                               .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue ,
                                                                                                                                               .Main_ProductSubCategoryID = _cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue ,
                                                                                                                                               .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue ,
                                                                                                                                               .ProductID = Nothing })

        If Not (result.Result = Windows.Forms.DialogResult.Cancel) Then
            Dim desc = CType(result.Fields, Screens.Product.Selector.Fields)

            ' As with the client, the ID is stored apart from the full name shown in the selector.
            Fields.ProductID = desc.ProductID
            Fields.ProductIDFilterSelector.Value = desc.ProductFullName
        End If

        Fields = Nothing
    End Sub
    Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim f = _cfg.Fields

            ' The Filter button is enabled only while the data binder accepts the current filter
            ' combination. Filters_IsValid decides this, and its rules live outside this class.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            ' Any filter change makes the loaded rows stale. With the cache cleared, GetState
            ' reports no grid data, so RefreshState turns Export off until Filter is pressed
            ' again.
            Grid_DATA.CacheItem = Nothing

            ' Before initialisation the flag and the content panel are left alone. Afterwards the
            ' grid is hidden until the new filter is applied.
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            ' Recomputes Export availability from the cache just cleared. RefreshState has its own
            ' error handling, but it can set the abort flag that the Finally block below checks.
            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub SellingClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim f = _cfg.Fields

            ' Same steps as the search-text handler. The client is not one of the product dialog's
            ' seed values, so a chosen product is kept.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            ' Product type is one of the product dialog's seed values, so a previously chosen
            ' product may no longer match. Both its ID and its text are cleared.
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            ' The product selector button is given Write through its dependency permission just
            ' above, so a new product can be picked under the changed type.
            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler. Category is also a seed of the product
            ' dialog, so the chosen product is cleared and its selector button re-enabled.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler, applied for a sub-category change.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler. A toggle of the organic box clears the
            ' chosen product because the flag is passed to the product dialog.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler, for the biodynamic flag.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler, for the fine wine flag.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler, for the sparkling flag.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler, for the vegetarian flag.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler, for the vegan flag.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            ' Same steps as the product type handler. Producer is the last of the product dialog's
            ' seed values.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            'Reset Dependent Filters
            f.ProductID = Nothing
            f.ProductIDFilterSelector.Value = Nothing

            'Set Dependent Filters permission types
            f.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            ' The product selector's own change clears nothing else. It only recomputes the Filter
            ' button, drops the cache and refreshes state.
            Dim f = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If

            RefreshState()

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    'Validation
    Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        ' A Static local in an instance method keeps its value between calls on the same instance.
        ' It starts as False, so the bulk permission block below runs only when the modal state
        ' flips. For example, the first edit makes the grid dirty and True differs from False, so
        ' everything is locked. After a save that leaves the grid clean, the next call flips
        ' everything back.
        Static _isModal As Boolean
        Dim f = _cfg.Fields
        Dim inputModalPermissionType As PermissionType
        Dim buttonModalPermissionType As PermissionType
        ' Modal means unsaved work exists either in the data binder or in the grid.
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty
        If _cfg.Fields.Grid.IsDirty Then isModal = True
        Dim isValid As Boolean = True
        ' Validity is checked on every call, not only when the modal state flips, because it gates
        ' Save on each change.
        If Not Grid_IsValid() Then isValid = False

        If Not (isModal = _isModal) Then
            _isModal = isModal
            ' Tells the main form that editing is in progress, alongside the per-control
            ' permissions set below.
            App.MainForm.IsModal = isModal
            If isModal Then
                inputModalPermissionType = PermissionType.Read
                buttonModalPermissionType = PermissionType.None
            Else
                inputModalPermissionType = PermissionType.Write
                buttonModalPermissionType = PermissionType.Write
            End If

            ' While modal, other screen windows are reduced to Read (or set back to Write
            ' afterwards), so the user cannot move to another screen with unsaved grid edits.
            App.MainForm.SetNonActiveWindows(inputModalPermissionType)

            'Get own windows to comply with the above permission
            App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = inputModalPermissionType
            ' While modal, filters and menus become read-only and buttons become unavailable
            ' (None), so the grid cannot be refiltered, cleared or exported with pending changes.
            App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.SellingClientIDFilterSelector.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.SellingClientIDFilterSelector_Button.ControlPermissions.ModalPermissionType = buttonModalPermissionType
            f.ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.ProductIDFilterSelector.ControlPermissions.ModalPermissionType = inputModalPermissionType
            f.ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = buttonModalPermissionType

            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = buttonModalPermissionType
            f.FilterPanelClearButton.ControlPermissions.ModalPermissionType = buttonModalPermissionType

            f.ExportReportButton.ControlPermissions.ModalPermissionType = buttonModalPermissionType
            ' Reached through the Fields type name, as in Grid_GridChanged. The view-stock column
            ' gets the input level, Read while modal, which Grid_RowDoubleClick also checks.
            Fields.Grid_Columns.ViewBrokingStockButton.ControlPermissions.ModalPermissionType = inputModalPermissionType

        End If

        ' Save needs both pending changes and a valid grid. For example, a dirty grid with one row
        ' whose price is negative keeps Save at None.
        If isModal AndAlso isValid Then
            f.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        Else
            f.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
        End If

        ' Cancel depends only on pending changes, so invalid edits can always be thrown away.
        If isModal Then
            f.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        Else
            f.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
        End If

        ' Pushes the permission types set above onto the grid's own state.
        f.Grid.ApplyPermissionType()

        f = Nothing
    End Sub

    Function Grid_IsValid() As Boolean
        Dim Fields As Fields = _cfg.Fields

        ' A grid with no permission, or with no DATA table, is never treated as invalid, so it
        ' cannot block Save.
        If CType(Fields.Grid, Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.None OrElse Fields.Grid.DATA Is Nothing Then
            Grid_IsValid = True
        Else
            ' Valid means no row in DATA has a False COLUMN_ISVALID flag, using the flags
            ' Grid_GridChanged stored. If no row is flagged False, the result is True and the
            ' dirty branch below is skipped.
            Grid_IsValid = Not (Fields.Grid.DATA.AsEnumerable.Any(Function(row) Not CBool(row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))))

            ' If the scan finds an invalid row while the grid is dirty, the current row is checked
            ' afresh, and every other row must still carry a valid flag.
            If Not Grid_IsValid AndAlso Fields.Grid.IsDirty Then
                ' The current row is revalidated from its live values because its stored flag may
                ' predate the latest edit.
                Dim currentRow As GridRow = Fields.Grid.CurrentRow(True)
                If Not Grid_RowIsValid(currentRow) Then Return False
                ' For example, with three rows where only the current row is flagged invalid but
                ' now passes, the count is 1. The current row's False flag reduces it to 0, so the
                ' grid is valid. If one other row is also flagged, the count is 2, reduced to 1,
                ' so the grid stays invalid.
                Dim invalidCount As Integer = Fields.Grid.DATA.AsEnumerable.Count(Function(row) Not CBool(row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)))
                If Not CBool(currentRow.Value(Fields.Grid_Columns.COLUMN_ISVALID)) Then invalidCount -= 1
                Return invalidCount <= 0
            End If
        End If

    End Function

    Function Grid_RowIsValid(row As GridRow) As Boolean
        Dim Fields As Fields = _cfg.Fields

        'Validate an individual row and return true if valid

        If row Is Nothing Then
            ' A missing row can never be valid, so Grid_GridChanged stores no True flag for it and
            ' Grid_IsValid fails on it.
            Grid_RowIsValid = False
        ElseIf CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
            ' A row marked for deletion passes without any other checks, so its own errors do not
            ' hold up saving the deletion.
            Grid_RowIsValid = True
        ElseIf row.ValidationValue(Fields.Grid_Columns.SellingClientID) Is Nothing Then
            ' Both keys of the price row, client and product, must be present. ValidationValue is
            ' read rather than Value.
            Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ProductID) Is Nothing Then
            Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ItemPriceExcVAT) < 0 Then
            ' Negative amounts fail; zero passes. An ItemPriceExcVAT of 0 is valid, while −0.01 is
            ' not, and the same check then applies to CommissionExcVAT.
            Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.CommissionExcVAT) < 0 Then
            Return False
        Else
            Grid_RowIsValid = True
        End If
    End Function
    'Screen States-related Code
    Protected Function GetState() As State
        Dim Fields As Fields = _cfg.Fields
        ' HasNoGridData is True when nothing has been loaded since the last filter change, or when
        ' the loaded data is empty by GeneralHelpers.IsEmpty.
        Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
    End Function
    Sub RefreshState()
        Try
            Dim Fields As Fields = _cfg.Fields
            ' The snapshot is taken first so that CurrentState, used below, reflects the cache as
            ' it is now.
            _currentState = GetState()

            ' Resetting first clears any state restriction left from the previous call. Without
            ' this, Export would stay disabled after data is loaded again.
            Fields.GridTab.ControlPermissions.ResetState()
            Fields.ExportReportButton.ControlPermissions.ResetState()

            ' The only state rule: no grid data means Export is unavailable.
            If CurrentState.HasNoGridData Then Fields.ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.None

            ' The new state takes effect only when applied, after the reset and the rule above.
            Fields.ExportReportButton.ControlPermissions.ApplyPermissionType()
            Fields.GridTab.ControlPermissions.ApplyPermissionType()

            Fields = Nothing
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.MethodNotCoded, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    'Grid Commands
    Sub GridSaveButton_Click(sender As Object, e As EventArgs)
        ' Save reads grid rows through the data binder. Both flags start True, so with no
        ' user-input check setting OK, the save always runs.
        Dim OK As Boolean = True            'the screen/grid is/are valid (user input)
        Dim Success As Boolean = True       'there was no database access error (data access)
        Dim partialSuccess As Boolean = False
        ' The guard just below means Alt+S or a direct call cannot save while the button is
        ' unavailable, for example with no pending edits or invalid rows.
        Dim Fields As Fields = _cfg.Fields

        'Ensure the  save button cannot be used if the button is disabled - via control permission type
        If Not Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then Exit Sub

        If OK Then 'NB ensure validation code is setting this flag
            ' Grid_Save returns False on a data access failure, which selects the grid-only
            ' refresh below.
            If Success Then Success = _cfg.DataBinder.Grid_Save()
            If Fields.Grid.IsPartialSuccess Then partialSuccess = True

            If Fields.Grid.HasError Then
                ' With two rows rejected, for example, the user is told that 2 record(s) could not
                ' be saved, and the red error icons lead to each row's text through Grid_RowClick.
                Fields.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", Fields.Grid.ErrorCount)
            Else
                Fields.Grid.SaveErrorMessage = Nothing
            End If
        End If

        If OK And Success Then
            ' On full success the whole screen is refreshed, which reloads data and ends the modal
            ' state once the grid is clean again.
            _cfg.Refresh()
        Else
            If OK Then
                ' On failure only the grid is reloaded, and the error message is shown if the grid
                ' reports errors.
                _cfg.DataBinder.Refresh_Grid()
                If Fields.Grid.HasError Then
                    MessageBoxHelper.ShowOK(Fields.Grid.SaveErrorMessage)
                End If
            End If

        End If

        Fields = Nothing

    End Sub
    Sub CancelButton_Click(sender As Object, e As EventArgs)
        Dim Fields As Fields = _cfg.Fields

        ' Cancel discards grid edits by reloading through Refresh, with no confirmation prompt.
        _cfg.Refresh()

        Fields = Nothing
    End Sub
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
        Dim Fields As Fields = _cfg.Fields

        ' Leaving the grid while it is invalid removes the current row only if it is a new,
        ' uncommitted row. Existing rows with errors are left for the user to fix or cancel.
        If Not Grid_IsValid() AndAlso Not Fields.Grid.CurrentRow Is Nothing AndAlso Fields.Grid.CurrentRow.IsNewRow Then Fields.Grid.DeleteCurrentRow()

        Fields = Nothing

    End Sub
End Class
End Namespace
