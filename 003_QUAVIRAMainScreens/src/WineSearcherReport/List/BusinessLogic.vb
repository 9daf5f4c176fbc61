' Handles the events of a product report screen that pairs a filter panel with a result grid and
' an Excel export. All screen state comes through the configuration object passed to the
' constructor: its fields, data binder and flags such as IsInitialised and IsFilterButtonClicked.
' Every filter-change handler follows the same steps: it re-checks whether the Filter button may
' be used, cascades or clears dependent filters, drops Grid_DATA.CacheItem, hides the content
' panel once the screen is initialised, and ends with RefreshState. RefreshState decides from that
' cache whether export is allowed, so emptying the cache always disables export until grid data is
' present again. The filter-change handlers, KeyDown and RefreshState send failures to
' SetAbortAndClose and then check IsAbortAndClose in Finally to raise ScreenCriticalError.
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports System.Windows.Forms
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Reports
Imports QUAVIRA.Common.Reports.WineSearcher.Excel
Imports Selector = QUAVIRA.Main.Screens.Product.Selector
Imports SETTINGS = CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Extensions

Namespace WineSearcherReport.List

    ''' <summary>
    ''' Event logic for the report list screen; it keeps no data of its own beyond the configuration
    ''' reference and the last computed State.
    ''' </summary>
    Public Class BusinessLogic

#Region " Members "

        ''' <summary>
        ''' Set once in the constructor; every handler reaches the controls, the data binder and the
        ''' screen flags through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

        Public Sub New(config As Configuration)

            Me._cfg = config

        End Sub

#End Region

#Region " State "

        ''' <summary>
        ''' Assigned only by RefreshState, so it stays Nothing until RefreshState has run at least
        ''' once.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Returns the State computed by the latest RefreshState call, or Nothing if RefreshState
        ''' has not run yet.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get

                Return Me._currentState

            End Get
        End Property

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Builds the report from the live control values, not from a saved copy of the filters.
        ''' This is consistent because each filter-change handler here clears Grid_DATA.CacheItem
        ''' and calls RefreshState, which disables this button while no grid data is cached.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As System.EventArgs)

            With Me._cfg.Fields

                Try
                    ' The Report constructor takes its arguments by position, so their order must
                    ' match its parameter list. The product comes from Fields.ProductID, which the
                    ' selector dialog fills, rather than from the selector's display text.
                    Dim reporter As New ReportHelper(New Report(.ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value, .IsVeganFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .ProductID, .StockTypeIDFilterComboBox.SelectedValue, .HasSellingPriceFilterCheckBox.IsChecked.Value, .HasNoSellingPriceFilterCheckBox.IsChecked.Value))

                    ' Failure that OpenAsExcel reports through its return value is shown from
                    ' ErrorMessage, without any exception and without closing the screen.
                    If Not reporter.OpenAsExcel() Then MessageBoxHelper.ShowOK(reporter.ErrorMessage)

                Catch ex As CacheItemException

                    ' CacheItemException carries its own message written for the user, so that
                    ' message is shown instead of the technical one.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Return

                Catch ex As Exception

                    ' Unlike the filter handlers, an export failure only logs and shows a message;
                    ' the screen stays open.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                    Return

                End Try

            End With

        End Sub

        ''' <summary>
        ''' Handles keyboard shortcuts for the filter panel. Each recognised key returns at once, so
        ''' a single key press triggers at most one action.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try

                With Me._cfg

                    ' F11 and Alt+C are recognised but do nothing in this method.
                    If e.KeyCode = Keys.F11 Then Return

                    ' Comparison binds tighter than And in Visual Basic, so this reads as e.Alt
                    ' And (e.KeyCode = Keys.C).
                    If e.Alt And e.KeyCode = Keys.C Then Return

                    If e.KeyCode = Keys.F4 Then

                        ' A width of 0 for the expanded filter panel's column is treated as
                        ' collapsed, so F4 highlights the Expand button; any other width
                        ' highlights the Collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            .Fields.FilterPanelExpandButton.Highlight()
                        Else
                            .Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Return

                    End If

                    If e.Alt And e.KeyCode = Keys.F Then

                        ' The shortcut works only while the Filter button has Full permission. The
                        ' filter-change handlers set that permission from Filters_IsValid, so the
                        ' keyboard cannot run a filter the button would refuse.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Called with Nothing for sender and e; FilterButton_Click does not
                            ' read either argument.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        Return

                    End If

                    If e.Alt And e.KeyCode = Keys.L Then

                        ' Same guard as Alt+F: Alt+L clears the filters only when the Clear button
                        ' itself would be usable.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                        Return

                    End If

                End With

            Catch ex As ScreenDataException

                ' ScreenDataException already holds the error type, parameter text and user
                ' message, so they are passed through unchanged.
                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Any other exception is passed with error type 19 and the exception object itself
                ' instead of a message.
                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                ' Runs whether or not an exception was caught, so a screen already flagged
                ' IsAbortAndClose is also handed to ScreenCriticalError.
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' The grid is initialised lazily the first time this runs, before any reload is attempted.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

            If Not Me._cfg.Fields.Grid.IsInitialised Then Me._cfg.Fields.Grid.Initialise()

            ' The grid reloads unless all three hold: the screen is initialised, the grid is not
            ' dirty, and Grid_DATA is valid. For example, initialised, clean and valid gives
            ' Not(True AndAlso True) OrElse False, which is False, so nothing reloads. A dirty
            ' grid or invalid data forces a reload.
            If Not ((Me._cfg.IsInitialised) AndAlso (Not Me._cfg.Fields.Grid.IsDirty)) OrElse Grid_DATA.IsValid() = False Then
                Me._cfg.DataBinder.Refresh_Grid()
                ' The grid gets Full dependency permission only after a reload has been requested
                ' here.
                Me._cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
            End If

        End Sub

        ''' <summary>
        ''' Starting a filter run empties the cached grid data first, so Refresh does not work from
        ''' the previous result.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)

            With Me._cfg.Fields

                Grid_DATA.CacheItem = Nothing
                ' Set before Refresh is called, so the flag is already True while Refresh runs.
                Me._cfg.IsFilterButtonClicked = True
                Me._cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Returns the screen to an unfiltered state: cached data, spawn parameters and every
        ''' filter control are reset, and then the screen is refreshed.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)

            With Me._cfg.Fields

                Grid_DATA.CacheItem = Nothing
                ' A new SpawnParameters object discards any values the screen was opened with, so
                ' they cannot come back on the next refresh.
                Me._cfg.SpawnParameters = New SpawnParameters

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
                .LocationIDFilterComboBox.SelectedValue = Nothing
                ' ProductID holds the chosen product and the selector shows only its name, so both
                ' are cleared together to keep them in step.
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .StockTypeIDFilterComboBox.SelectedValue = Nothing
                .HasSellingPriceFilterCheckBox.IsChecked = False
                .HasNoSellingPriceFilterCheckBox.IsChecked = False

                ' Set to False before Refresh, the opposite of FilterButton_Click, so Refresh runs
                ' with the flag showing that no filter run was requested.
                Me._cfg.IsFilterButtonClicked = False

                Me._cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' After collapsing, focus moves on from the first control in the content panel. That panel
        ''' must cast to TableLayoutPanel and contain at least one child, or the cast or Item(0)
        ''' throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)

            App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)
            Me._cfg.SelectNextControl(CType(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)

        End Sub

        ''' <summary>
        ''' The order matters: the panel is expanded first, so the first filter is visible when it
        ''' receives focus.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)

            App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)
            Me._cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' Opens the product selector pre-filtered by type, category, subcategory, producer and the
        ''' wine-property check boxes, and passes no product ID. The location, stock type and
        ''' selling-price filters are not passed.
        ''' </summary>
        Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)

            With Me._cfg.Fields

                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Selector.Configuration), New Selector.SpawnParameters With {.Main_IsBiodynamic = Me._cfg.Fields.IsBiodynamicFilterCheckBox.IsChecked, .Main_IsFineWine = Me._cfg.Fields.IsFineWineFilterCheckBox.IsChecked, .Main_IsOrganic = Me._cfg.Fields.IsOrganicFilterCheckBox.IsChecked, .Main_IsSparkling = Me._cfg.Fields.IsSparklingFilterCheckBox.IsChecked, .Main_IsVegan = Me._cfg.Fields.IsVeganFilterCheckBox.IsChecked, .Main_IsVegetarian = Me._cfg.Fields.IsVegetarianFilterCheckBox.IsChecked, .Main_ProducerID = Me._cfg.Fields.ProducerIDFilterComboBox.SelectedValue, .Main_ProductCategoryID = Me._cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue, .Main_ProductSubCategoryID = Me._cfg.Fields.ProductSubCategoryIDFilterComboBox.SelectedValue, .Main_ProductTypeID = Me._cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue, .ProductID = Nothing})

                ' Any result other than Cancel is taken as a choice, and the selected product is
                ' read from the dialog's Fields.
                If result.Result <> DialogResult.Cancel Then
                    ' The ID goes to Fields.ProductID, which export and filtering use, and the
                    ' display name goes to the selector text.
                    .ProductID = CType(result.Fields, Selector.Fields).ProductID
                    .ProductIDFilterSelector.Value = CType(result.Fields, Selector.Fields).ProductFullName
                End If

            End With

        End Sub

        ''' <summary>
        ''' Top of the type, category and subcategory cascade: a type change rebuilds the category
        ''' list, and it also takes the steps every filter handler shares.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    ' Validity is checked before the category is cleared below, so it reflects the
                    ' filters as they stood when the type changed.
                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Categories depend on the type, so the previous category choice is dropped
                    ' before the list is rebuilt.
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Loads the categories for the chosen type; the type goes in the second
                        ' argument, and the first is Nothing.
                        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                        ' A failed load becomes a ScreenDataException built from the cache item,
                        ' which the catch below turns into an abort of the screen.
                        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)

                        ' The shared IsSuppressEvents flag is raised only while the combo box is
                        ' repopulated, then lowered before its permission changes.
                        SETTINGS.WFSV.IsSuppressEvents = True
                        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                        SETTINGS.WFSV.IsSuppressEvents = False
                        ' The category box can be edited only while a type is chosen; with no type
                        ' it is emptied and made ReadOnly.
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                    Else
                        .ProductCategoryIDFilterComboBox.Clear()
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    ' The selector dialog is opened with these filters, so a product chosen
                    ' earlier is discarded whenever a filter it depends on changes.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    ' Emptying the cache makes GetState report no grid data, so the RefreshState
                    ' call below disables export.
                    Grid_DATA.CacheItem = Nothing

                    ' Before the screen reports IsInitialised, the flag and the content panel are
                    ' left untouched; afterwards, any filter change hides the results until Filter
                    ' is pressed again.
                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    ' Must come after the cache is cleared, or the export button would keep the
                    ' permission based on the old data.
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                ' Same error routing as KeyDown: screen data errors keep their details, anything
                ' else is sent with type 19.
                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Second level of the cascade: a category change rebuilds the subcategory list, using the
        ''' same steps as the type handler one level down.
        ''' </summary>
        Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Here the parent ID goes in the first argument and the second is Nothing,
                        ' the reverse of the category lookup above.
                        FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
                        If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)

                        ' Suppression covers only the repopulation, as for the category box.
                        SETTINGS.WFSV.IsSuppressEvents = True
                        .ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
                        SETTINGS.WFSV.IsSuppressEvents = False
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                    Else
                        ' With no category chosen, the subcategory box is emptied and made
                        ' ReadOnly, so it cannot hold a value without a parent.
                        .ProductSubCategoryIDFilterComboBox.Clear()
                        .ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Last level of the cascade: nothing depends on the subcategory except the product
        ''' selection, which is discarded.
        ''' </summary>
        Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' A check-box filter: it has no cascade, but because the selector dialog receives this
        ''' value, the chosen product is discarded.
        ''' </summary>
        Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the organic check box; the biodynamic value is also passed to the selector
        ''' dialog.
        ''' </summary>
        Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the other wine-property check boxes; the fine-wine value is passed to the
        ''' selector dialog.
        ''' </summary>
        Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the other wine-property check boxes; the sparkling value is passed to the
        ''' selector dialog.
        ''' </summary>
        Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the other wine-property check boxes; the vegetarian value is passed to the
        ''' selector dialog.
        ''' </summary>
        Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same steps as the other wine-property check boxes; the vegan value is passed to the
        ''' selector dialog.
        ''' </summary>
        Public Sub IsVeganFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' The producer is passed to the selector dialog, so a change here also discards the chosen
        ''' product.
        ''' </summary>
        Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Full

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Location is not passed to the selector dialog, so the chosen product is kept; only
        ''' validity, cache and state are updated.
        ''' </summary>
        Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Runs when the product text changes. ProductID is not touched here, and the button and
        ''' dialog handler keeps it in step with this text.
        ''' </summary>
        Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Stock type is not passed to the selector dialog, so the chosen product survives this
        ''' change.
        ''' </summary>
        Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' The selling-price check box does not affect the product selection; it only re-checks
        ''' validity and drops the cached grid data.
        ''' </summary>
        Public Sub HasSellingPriceFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

        ''' <summary>
        ''' This check box is separate from HasSellingPrice, so both can be ticked at once;
        ''' Filters_IsValid decides whether that combination allows filtering.
        ''' </summary>
        Public Sub HasNoSellingPriceFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With Me._cfg.Fields

                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

#End Region

#Region " State Logic "

        ''' <summary>
        ''' The single Boolean passed is True when no grid result is cached or the cached data is
        ''' empty. OrElse stops before .Data is read when the cache is Nothing. For example, a
        ''' cleared cache gives True, and a cache holding rows gives False.
        ''' </summary>
        Protected Function GetState() As State

            With Me._cfg.Fields

                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            End With

        End Function

        ''' <summary>
        ''' Recomputes the state, then rebuilds the state-based permissions of the grid tab and the
        ''' export button from scratch.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With Me._cfg.Fields

                    Me._currentState = GetState()

                    ' Both controls are reset before the rule below runs, so each call starts from
                    ' ResetState rather than from the previous call's settings. Once data arrives,
                    ' an earlier Disabled is not carried over.
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' With no grid data, export is disabled; this is the only state rule this
                    ' method applies.
                    If Me._currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Permissions are applied only after every state rule is set; the grid tab is
                    ' reset and applied with no rule of its own in between.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException

                ' Handled like the event handlers, so a failure while refreshing state also aborts
                ' and closes the screen.
                Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                Me._cfg.SetAbortAndClose(19, Nothing, ex)

            Finally

                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)

            End Try

        End Sub

#End Region

    End Class

End Namespace
