Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common.Structures
Namespace Product_Flag.List
''' <summary>
''' This class holds the behaviour of the product flag list screen. All state lives on the
''' Configuration passed in, apart from the Static dirty-toggle flag in
''' Grid_RefreshControlPermissions.
''' </summary>
Public Class BusinessLogic

#Region "Fields"

	Private ReadOnly _cfg As Configuration

#End Region


#Region "Constructor"

	''' <param name="config">Screen Configuration</param>
	Public Sub New(ByVal config As Configuration)
		' The configuration is fixed for the life of this instance.
		_cfg = config
	End Sub

#End Region


#Region "Methods"

	''' <summary>
	''' Handle keystroke events sent to the screen.
	''' </summary>
	''' <param name="e">The KeyEventArgs.</param>
	Public Sub KeyDown(ByVal e As KeyEventArgs)
		Try
			With _cfg
				If e.KeyCode = Keys.F12		Then
					' F12 only moves focus to Save and does not save. It does nothing outside the
					' Grid tab.
					If .Fields.Tabs.SelectedTab				= "Grid" Then _cfg.Fields.GridSaveButton.Select()
					Exit Sub
				End If

				' Alt+S both focuses and runs Save, but only on the Grid tab and only when Save is
				' enabled. Each key branch ends with Exit Sub, so one keystroke triggers at most
				' one action.
				If e.Alt And e.KeyCode = Keys.S		Then
					If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType	= PermissionType.Enabled _
						AndAlso .Fields.Tabs.SelectedTab				= "Grid" Then
						.Fields.GridSaveButton.Select()
						' Sender and event args are passed as Nothing. The click handlers do not
						' read them.
						.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

				If e.KeyCode = Keys.F11		Then
					' F11 only moves focus to Cancel, on the Grid tab only.
					If .Fields.Tabs.SelectedTab				= "Grid" Then _cfg.Fields.GridCancelButton.Select()
					Exit Sub
				End If

				If e.Alt And e.KeyCode = Keys.C		Then
					If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType	= PermissionType.Enabled _
						AndAlso .Fields.Tabs.SelectedTab				= "Grid" Then
						.Fields.GridCancelButton.Select()
						' Alt+C runs the Cancel handler, which refreshes the whole screen.
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

				If e.KeyCode = Keys.F4		Then
					' A width of zero on the expanded-filter column means the panel is collapsed.
					' The key then highlights Expand, otherwise Collapse.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0F Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Exit Sub
				End If

				If e.Alt And e.KeyCode = Keys.F		Then
					' Alt+F and Alt+L work from either tab, but only while the matching
					' filter-panel button is enabled.
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType	= PermissionType.Enabled Then

						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)

					End If
					Exit Sub
				End If

				If e.Alt And e.KeyCode = Keys.L		Then
					If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType	= PermissionType.Enabled Then

						.Fields.FilterPanelClearButton.Select()
						.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

					End If
					Exit Sub
				End If

			End With
		Catch ex As ScreenDataException
			' Handled screen errors mark the configuration for abort-and-close.
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			' The Finally block shows the critical error whenever the abort flag is set, whichever
			' catch set it.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' If the grid hasn't got data and its tab hasn't been initialised, do so.
	''' </summary>
	Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' The grid is initialised once, the first time its tab is refreshed.
		If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

		' Data is reloaded when the screen is not yet initialised, when the grid has unsaved
		' edits, or when the cached grid data is no longer valid. Otherwise the existing rows are
		' kept.
		If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
			_cfg.DataBinder.Refresh_Grid()

			' The grid is enabled only after a reload. Before that its dependency permission is
			' left as it was.
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
		End If
	End Sub

	''' <summary>
	''' Enable / Disable controls ON THE ACTIVE FORM whenever the <see cref="Grid_RefreshControlPermissions">GRID IS CHANGED</see>.
	''' </summary>
	''' <param name="sender">The object that called this.</param>
	''' <remarks>
	''' Companion rules: <see cref="Grid_RefreshControlPermissions">Runs whenever the grid is changed.</see>
	''' </remarks>
	Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
		If row IsNot Nothing Then
			' The row's validity is stored in COLUMN_ISVALID before permissions are refreshed.
			' Grid_IsValid reads that column, so the Save button reflects this edit straight away.
			row.Value(Fields.Grid_Columns.COLUMN_ISVALID)	= Grid_RowIsValid(row)
		End If

		Grid_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.Grid.Name)
	End Sub


	''' <summary>
	''' Handle the event when a cell value is changed.
	''' </summary>
	''' <param name="sender">The object that called this.</param>
	''' <remarks>
	''' Companion rules: <see cref="Grid_RefreshControlPermissions">Runs whenever the grid is changed.</see>
	''' </remarks>
	Public Sub Grid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
		With _cfg.Fields
			'Currently this method needs to exist on the BusinessLogic class
			Grid_GridChanged(sender, row)

			' Any exception from the custom hook is caught below and only logged. That includes
			' the ScreenDataException thrown on the next lines, so a failing hook never closes the
			' screen from here.
			Try
				_cfg.CustomMethodResult	= _cfg.CustomMethods.Grid_CellValueChanged(sender, column, row)
				If _cfg.CustomMethodResult.IsScreenDataException Then
					Throw New ScreenDataException(_cfg.CustomMethodResult)
				ElseIf _cfg.CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
			End Try

		End With
	End Sub

	''' <summary>
	''' A button on the GridViewComboBoxColumn has been clicked.
	''' </summary>
	''' <param name="buttonName">The name of the button that's been clicked.</param>
	''' <param name="row">The row of the button that's been clicked</param>
	Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case "GRID_EDITPRODUCTBUTTON"
					' A row without a ProductID, such as one not yet saved, opens nothing.
					If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then Exit Sub

					' The product details screen is opened directly on its notes tab.
					Dim sp As New Screens.Product.Details.SpawnParameters With {
						.IsProductNotesTab = True,
						.ProductID = row.Value(Fields.Grid_Columns.ProductID)
					}
					App.MainForm.OpenScreen(GetType(Screens.Product.Details.Configuration), sp)
			End Select
		End With
	End Sub

	Friend Sub Grid_RowClick(ByVal sender As System.Object, ByVal column As GridColumn, ByVal row As GridRow)
		With _cfg.Fields
			' The error text is shown only when the error-button cell is clicked on a row whose
			' error flag is set.
			If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
				If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
					MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
				Else
					' An empty error text gets a fixed message instead of a blank box.
					MessageBoxHelper.ShowOK("The error message could not be retrieved")
				End If
			End If
		End With
	End Sub

	Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As GridRow)

		With _cfg.Fields
			' A double-click acts as the edit button when that button is enabled. It also acts
			' when the button is read-only but is neither a data action nor modal.
			If Fields.Grid_Columns.EditProductButton.ControlPermissions.CurrentPermissionType	= PermissionType.Enabled _
				OrElse (Fields.Grid_Columns.EditProductButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
					AndAlso Not Fields.Grid_Columns.EditProductButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditProductButton.ControlPermissions.IsModal) Then
				'EditProduct Button Clicked
				Grid_ButtonClick(sender, "GRID_EDITPRODUCTBUTTON", row)

			End If

		End With
	End Sub

	''' <summary>
	''' The filter button has been clicked.
	''' </summary>
	Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		With _cfg.Fields

			' The cache is dropped so that the refresh below reloads grid data under the current
			' filters.
			Grid_DATA.CacheItem	= Nothing

			'refresh the screen
			_cfg.IsFilterButtonClicked	= True
			' The flag is set before the refresh so the refresh knows the user asked for results.
			_cfg.Refresh()

		End With
	End Sub

	''' <summary>
	''' The Clear button on the FilterPanel has been clicked.
	''' </summary>
	Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		With _cfg.Fields

			Grid_DATA.CacheItem	= Nothing

			' The spawn parameters are replaced with defaults. Values the screen was opened with
			' are not re-applied on the refresh below.
			_cfg.SpawnParameters	= New SpawnParameters

			.DBSearchTextFilterTextBox.Value = Nothing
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
			.SearchRegionIDFilterComboBox.SelectedValue = Nothing
			' The supplier filter is held in two places: the ID and the name shown in the
			' selector. Both must be cleared together, as they are set together when a supplier is
			' picked.
			.SupplierID = Nothing
			.SupplierIDFilterSelector.Value = Nothing
			.IsAgencyFilterCheckBox.IsChecked = False
			.IsVindiesFilterCheckBox.IsChecked = False
			.IsAgencyOrVindiesFilterCheckBox.IsChecked = False
			.IsNotAgencyAndNotVindiesFilterCheckBox.IsChecked = False
			.ProductTagIDFilterComboBox.SelectedValue = Nothing
			.ProductVarietyIDFilterComboBox.SelectedValue = Nothing
			.ColourIDFilterComboBox.SelectedValue = Nothing
			.VintageFilterTextBox.Value = Nothing
			.ExciseCodeIDFilterComboBox.SelectedValue = Nothing
			.AddedDateFromFilterDatePicker.Value = Nothing
			.IsPendingFilterCheckBox.IsChecked = False
			.IsWebAlwaysFilterCheckBox.IsChecked = False
			.IsWebIfStockFilterCheckBox.IsChecked = False
			.IsWebBondedFilterCheckBox.IsChecked = False
			.IsWebDutyPaidFilterCheckBox.IsChecked = False
			' Clearing does not mean "no filter". Has Stock and Is Active go back to ticked, so
			' the cleared screen still lists only active products with stock.
			.HasStockFilterCheckBox.IsChecked = True
			.IsActiveFilterCheckBox.IsChecked = True

			.IsNotSelectionFilter = True

			'refresh the screen
			_cfg.IsFilterButtonClicked	= False
			_cfg.Refresh()
		End With

	End Sub

	''' <summary>
	''' Collapse the Filter Panel.
	''' </summary>
	''' <param name="sender">Representation of the collapse button.</param>
	''' <param name="e">The EventArgs for the click event.</param>
	''' <remarks>
	''' Companion rules:
	'''		<see cref="ExpandFilterButton_Click">
	'''			Expand the Filter Panel.
	'''		</see>
	''' </remarks>
	Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		' Focus moves to the first control of the content panel so it does not stay on the hidden
		' filters. The panel found must be a TableLayoutPanel with at least one control.
		_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
	End Sub

	''' <summary>
	''' Expand the Filter Panel.
	''' </summary>
	''' <param name="sender">Representation of the expand button.</param>
	''' <param name="e">The EventArgs for the click event.</param>
	''' <remarks>
	''' Companion rules:
	'''		<see cref="CollapseFilterButton_Click">
	'''			Collapse the Filter Panel.
	'''		</see>
	''' </remarks>
	Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		' After expanding, focus goes to the first filter.
		_cfg.SelectFirstFilter()
	End Sub

	''' <summary>
	''' Open a Supplier and assign its value to this filter.
	''' </summary>
	''' <param name="sender">The FilterPanel reference to the Supplier Selector.</param>
	''' <param name="e">The EventArgs for the click event.</param>
	Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			Dim supplierResult As ScreenResult

			supplierResult	= App.MainForm.OpenDialog(GetType(Screens.Supplier.Selector.Configuration), New Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
			' A cancelled dialog leaves the current supplier filter as it was.
			If supplierResult.Result = DialogResult.Cancel Then Exit Sub

			' The dialog's fields are cast to the Supplier Selector's Fields type. The ID drives
			' the filter and the name is only displayed.
			.SupplierID			= CType(supplierResult.Fields, Screens.Supplier.Selector.Fields).SupplierID
			.SupplierIDFilterSelector.Value	= CType(supplierResult.Fields, Screens.Supplier.Selector.Fields).SupplierName

		End With
	End Sub	    'SupplierIDFilterSelector_Button_Click

#Region "Filters"

	''' <summary>
	''' The text in the filter has been changed.
	''' </summary>
	Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					' The Filter button is usable only while the whole set of filters is valid.
					' Every filter change re-checks this.
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				' The content is hidden and the filter-clicked flag reset only after the screen is
				' initialised. Values set while the screen is being built do not hide anything.
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Handle event when selected value of the Product Type ID filter changed.
	''' </summary>
	Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid  Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				' The child selection is cleared before its list is rebuilt. A category from the
				' previous product type can therefore never stay selected.
				.ProductCategoryIDFilterComboBox.SelectedValue	= Nothing
				If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
					' Categories are fetched for the chosen product type only. The first argument
					' is left Nothing.
					FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM	= QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
					' A failed lookup is raised as a ScreenDataException. The Catch and Finally
					' blocks below then close the screen through the critical-error path.
					If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success		Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)

					' Events are suppressed while the category list is refilled. Loading the items
					' then does not run the category handler and clear the grid part-way through.
					WFSV.IsSuppressEvents		= True
					.ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, Silos.ProductCategory.Fields.PRODUCTCATEGORYID, Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
					WFSV.IsSuppressEvents		= False

					.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType	= PermissionType.Enabled
				Else
					.ProductCategoryIDFilterComboBox.Clear()

					' With no product type selected, the category box is emptied and made
					' read-only. A category cannot be chosen without its parent.
					.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType	= PermissionType.ReadOnly
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Handle event when selected value of the Product Category ID filter changed.
	''' </summary>
	''' <remarks>
	''' Companion rules: <br/>
	'''		<see cref="ProductTypeIDFilterComboBox_SelectedValueChanged">When the Product Type ID filter changed </see>
	'''			- Wipe down the further filtered controls and reset their values to Nothing.
	''' </remarks>
	Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid  Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				.ProductSubCategoryIDFilterComboBox.SelectedValue	= Nothing
				If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
					' Sub-categories are fetched for the chosen category only. The second argument
					' is left Nothing.
					FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM	= QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue, Nothing)
					If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success		Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)

					WFSV.IsSuppressEvents		= True
					.ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
					WFSV.IsSuppressEvents		= False

					.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType	= PermissionType.Enabled
				Else
					.ProductSubCategoryIDFilterComboBox.Clear()

					' With no category selected, the sub-category box is emptied and made
					' read-only, matching the type and category rule above.
					.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType	= PermissionType.ReadOnly
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Handle event when selected value of the Product Sub Category ID filter changed.
	''' </summary>
	''' <remarks>
	''' Companion rules: <br/>
	'''		<see cref="ProductCategoryIDFilterComboBox_SelectedValueChanged">When the Product Category ID filter changed </see>
	'''			- Wipe down the further filtered controls and reset their values to Nothing.
	''' </remarks>
	Public Sub ProductSubCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid  Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' IsOrganicFilterCheckBox filter state changed
	''' </summary>
	Public Sub IsOrganicFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' IsBiodynamicFilterCheckBox filter state changed
	''' </summary>
	Public Sub IsBiodynamicFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' IsFineWineFilterCheckBox filter state changed
	''' </summary>
	Public Sub IsFineWineFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' IsSparklingFilterCheckBox filter state changed
	''' </summary>
	Public Sub IsSparklingFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' IsVegetarianFilterCheckBox filter state changed
	''' </summary>
	Public Sub IsVegetarianFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' IsVeganFilterCheckBox filter state changed
	''' </summary>
	Public Sub IsVeganFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' ProducerIDFilterComboBox_SelectedValueChanged changed
	''' </summary>
	Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' SearchRegionIDFilterComboBox_SelectedValueChanged changed
	''' </summary>
	Public Sub SearchRegionIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' SupplierIDFilterSelector_TextChanged
	''' </summary>
	Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If


				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' ProductTagIDFilterComboBox_SelectedValueChanged changed
	''' </summary>
	Public Sub ProductTagIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' ProductVarietyIDFilterComboBox_SelectedValueChanged changed
	''' </summary>
	Public Sub ProductVarietyIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If


				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' ColourIDFilterComboBox_SelectedValueChanged changed
	''' </summary>
	Public Sub ColourIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' VintageFilterTextBox changed
	''' </summary>
	Public Sub VintageFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If


				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' ExciseCodeIDFilterComboBox_SelectedValueChanged changed
	''' </summary>
	Public Sub ExciseCodeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' AddedDateFromFilterDatePicker changed
	''' </summary>
	Public Sub AddedDateFromFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' HasStockFilterCheckBox filter state changed
	''' </summary>
	Public Sub HasStockFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' IsActiveFilterCheckBox filter state changed
	''' </summary>
	Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				'perform data validation here
				If _cfg.DataBinder.Filters_IsValid		Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				'clear grid if in try mode
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked	= False
					_cfg.SetContentPanelVisibility(False)
				End If

			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ErrorType.ExceptionCaught, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Perform validation on the filters.
	''' </summary>
	''' <remarks>
	''' Companion rules: <br/>
	'''	    <see cref="VintageFilterTextBox_TextChanged">VintageFilterTextBox_TextChanged</see>
	''' </remarks>
	Public Sub VintageFilterTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

		With _cfg.Fields
			' The Nothing check comes first because the bound comparison needs a value.
			If Not .VintageFilterTextBox.Value Is Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
				' The '#' format prints the bound as a whole number with no separators, so 1899.6
				' would appear as 1900.
				MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be less than {0:#################}", .VintageFilterTextBox.MinValue))
				.VintageFilterTextBox.Value	= Nothing
			End If
			' If the first check has already reset the value, this check is skipped because the
			' value is now Nothing.
			If Not .VintageFilterTextBox.Value Is Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Vintage' cannot be greater than {0:#################}", .VintageFilterTextBox.MaxValue))
				.VintageFilterTextBox.Value	= Nothing
			End If
		End With
	End Sub	    'VintageFilterTextBox_Leave

	''' <summary>
	''' Perform validation on the filters.
	''' </summary>
	''' <remarks>
	''' Companion rules: <br/>
	'''				<see cref="AddedDateFromFilterDatePicker_ValueChanged">AddedDateFromFilterDatePicker_ValueChanged</see>
	''' </remarks>
	Public Sub AddedDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

		With _cfg.Fields
			If .AddedDateFromFilterDatePicker.Value.HasValue AndAlso .AddedDateFromFilterDatePicker.Value < .AddedDateFromFilterDatePicker.MinValue Then
				' In this format '/' prints the current culture's date separator, so the text
				' follows regional settings.
				MessageBoxHelper.ShowOK(String.Format("'Added Since Date' cannot be before {0:dd/MM/yyyy}", .AddedDateFromFilterDatePicker.MinValue))
				.AddedDateFromFilterDatePicker.Value	= Nothing
			End If

			If .AddedDateFromFilterDatePicker.Value.HasValue AndAlso .AddedDateFromFilterDatePicker.Value > .AddedDateFromFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Added Since Date' cannot be after {0:dd/MM/yyyy}", .AddedDateFromFilterDatePicker.MaxValue))
				.AddedDateFromFilterDatePicker.Value	= Nothing
			End If
		End With
	End Sub	    'AddedDateFromFilterDatePicker_Leave

#End Region

	''' <summary>
	'''	Enable or disable controls on the form if the underlying data is saved or has unsaved data.
	''' </summary>
	''' <param name="userInteractionType">The nature of the user's interaction with the Grid.</param>
	''' <param name="gridName">The name of the grid that has changed.</param>
	''' <remarks>
	''' Companion rules: <see cref="Grid_GridChanged">Handles the Grid.GridChanged event.</see>
	''' </remarks>
	Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
		' The Static flag keeps its value between calls on this instance and starts False. The
		' modal block below runs only when the dirty state differs from the last call. On the
		' first call with clean data it is skipped, so controls keep whatever permissions they
		' already had.
		Static s_toggleButtons As Boolean

		With _cfg.Fields
			Dim isDirty			As Boolean  = _cfg.DataBinder.IsDirty
			Dim isGridValid		As Boolean  = True
			Dim guiEnabled	    As PermissionType
			Dim guiDisabled	    As PermissionType

			' Either the data binder or the grid itself being dirty counts as unsaved work.
			If _cfg.Fields.Grid.IsDirty Then isDirty	= True

			If Not Grid_IsValid() Then isGridValid	= False

			' Freeze/Enable Controls, if necessary.
			If isDirty <> s_toggleButtons	Then
				'Toggle trigger is changed. Save, Cancel, and filter controls should toggle.
				s_toggleButtons = isDirty

				'Set Modal State for all Panels and Windows
				App.MainForm.IsModal = isDirty

				'Set Tickbox field and Select Button states
				If isDirty Then
					' While unsaved edits exist, filters become read-only and the buttons that use
					' guiDisabled become disabled. The filters cannot be changed under pending
					' grid edits.
					guiEnabled = PermissionType.ReadOnly
					guiDisabled = PermissionType.Disabled
				Else
					' Once the data is clean again, both states go back to Enabled. The Supplier
					' selector button, Filter button and Clear button then behave like the other
					' filters.
					guiEnabled = PermissionType.Enabled
					guiDisabled = PermissionType.Enabled
				End If

				'Set Tickbox field and Select Button states of non active forms
				App.MainForm.SetNonActiveWindows(guiEnabled)

				'Set MenuBar states
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType	= guiEnabled
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType 	= guiEnabled

				'Set filter buttons
				.DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ProductSubCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsOrganicFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsBiodynamicFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsFineWineFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsSparklingFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsVegetarianFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsVeganFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.SearchRegionIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.SupplierIDFilterSelector.ControlPermissions.ModalPermissionType = guiEnabled
				' This uses guiDisabled rather than guiEnabled. Picking a supplier opens a dialog,
				' and a read-only state would not block that while edits are pending.
				.SupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = guiDisabled
				.IsAgencyFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsAgencyOrVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsNotAgencyAndNotVindiesFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ProductTagIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ProductVarietyIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ColourIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.VintageFilterTextBox.ControlPermissions.ModalPermissionType = guiEnabled
				.ExciseCodeIDFilterComboBox.ControlPermissions.ModalPermissionType = guiEnabled
				.AddedDateFromFilterDatePicker.ControlPermissions.ModalPermissionType = guiEnabled
				.IsPendingFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsWebAlwaysFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsWebIfStockFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsWebBondedFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsWebDutyPaidFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.HasStockFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				.IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = guiEnabled
				' Filter and Clear would reload the grid and drop the edits, so they are disabled,
				' not read-only, while the grid is dirty.
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = guiDisabled
				.FilterPanelClearButton.ControlPermissions.ModalPermissionType = guiDisabled
				' The edit-product button follows the filter state. While dirty it goes read-only,
				' and the double-click rule above then decides whether it still opens.
				Fields.Grid_Columns.EditProductButton.ControlPermissions.ModalPermissionType	= guiEnabled

			End If

			'Set the state of the grid Save button here.
			If isDirty AndAlso isGridValid Then
				.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
			End If

			If isDirty Then
				.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
			End If

			' This runs on every call, not only when the dirty state flips. Row-level changes are
			' therefore always pushed to the grid.
			.Grid.ApplyPermissionType()

		End With
	End Sub

	''' <summary>
	''' Check to see if the grid is valid for saving.
	''' </summary>
	''' <returns>
	''' TRUE - if grid is OK
	''' FALSE - if grid is in a state that's unsavable.
	''' </returns>
	Public Function Grid_IsValid() As Boolean

		With _cfg.Fields
			' A disabled grid, or one with no data, has nothing to save, so it reports valid. The
			' Save button then depends only on the dirty state.
			If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

			Dim hasInvalidRow As Boolean = .Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

			' No row is flagged invalid, but the grid has edits. The current row is checked
			' directly as well. Grid_RowIsValid fails only for Nothing, so a dirty grid with no
			' current row counts as unsavable.
			If Not hasInvalidRow AndAlso .Grid.IsDirty Then Return Grid_RowIsValid(.Grid.CurrentRow(True))

			Return Not hasInvalidRow
		End With
	End Function	    'Grid_IsValid

	''' <summary>
	''' Check to see if the grid row is valid.
	''' </summary>
	''' <returns>
	''' TRUE - if the row is valid.
	''' FALSE - if the row is not valid.
	''' </returns>
	Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

		With _cfg.Fields
			' Only a missing row fails. Every row that exists passes. This result is what
			' Grid_GridChanged writes into COLUMN_ISVALID.
			If row Is Nothing Then Return False

		End With

		Return True
	End Function	    'Grid_RowIsValid

	Public Sub GridSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim isValid			As Boolean = True
		Dim gridSaveStatus	As Boolean = True
		Dim partialSuccess	As Boolean = False

		With _cfg.Fields
			' This guard covers Alt+S and any other direct call, not just the button. Nothing is
			' saved unless the button is currently enabled.
			If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub

			If isValid Then
				If gridSaveStatus Then gridSaveStatus	= _cfg.DataBinder.Grid_Save()
				If .Grid.IsPartialSuccess Then partialSuccess	= True

				If .Grid.HasError Then
					' The count comes from the grid. With ErrorCount 3 the text reads "3 record(s)
					' could not be saved. ..." and is shown after the grid reloads.
					.Grid.SaveErrorMessage	= String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
				Else
					.Grid.SaveErrorMessage	= Nothing
				End If
			End If

			If isValid And gridSaveStatus	Then
				' On full success the whole screen is refreshed.
				_cfg.Refresh()
			Else
				If isValid Then
					' On failure only the grid is reloaded, so the filter values and the rest of
					' the screen stay as they are. The error message is then shown.
					_cfg.DataBinder.Refresh_Grid()

					If .Grid.HasError Then
						MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
					End If
				End If
			End If
		End With
	End Sub	    'GridSaveButton_Click

	Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		With _cfg.Fields
			' Cancel is a plain screen refresh. No confirmation is asked here before pending grid
			' edits are dropped.
			_cfg.Refresh()
		End With
	End Sub	    'CancelButton_Click

	Friend Sub Grid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

		With _cfg.Fields
			' On leaving the grid, a new row is removed only when the grid as a whole is invalid
			' and the current row is that new row. Existing rows are never deleted here.
			If Not Grid_IsValid() AndAlso Not .Grid.CurrentRow(False) Is Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then .Grid.DeleteCurrentRow()

		End With
	End Sub

#End Region

End Class

End Namespace
