' Handles user actions on the supplier quote list screen: add and grid row buttons, row
' double-clicks, shortcut keys and the filter panel controls. Every handler works through the
' shared Configuration held in _cfg. It reads that screen's Fields and, where data may have
' changed, ends in _cfg.Refresh, which rebinds filters and reloads the grid. Filter edits clear
' Grid_DATA.CacheItem and hide the content panel, and only the Filter button sets
' IsFilterButtonClicked so that the next Refresh shows results. Editors and selectors open as
' modal dialogs, and their result decides whether the list is refreshed.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Enumerations
Imports System.ComponentModel
Imports CloudStreet.WinForms.Controls 
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.ExtensionMethods
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Constants


Namespace SupplierQuote.List

    Public Class BusinessLogic

        ''' <summary>
        ''' Owning screen configuration, set once in the constructor; it supplies Fields,
        ''' DataBinder, Refresh and the abort-and-close state used by every handler.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ' *** Business Logic Events ***

        Public Sub ADDSUPPLIERQUOTEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs) 
            With _cfg.Fields
                ' The editor is prefilled from the current filters: the stock type chosen in the
                ' combo box and the supplier ID picked through the supplier selector, either of
                ' which may be Nothing.
                Dim spawnParams = New QUAVIRA.Main.Screens.SupplierQuote.Editor.SpawnParameters() With {
                    .StockTypeID = _cfg.Fields.StockTypeIDFilterComboBox.SelectedValue,
                    .SupplierID = _cfg.Fields.SupplierID
                }
                Dim screenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SupplierQuote.Editor.Configuration), spawnParams)
                ' The list is reloaded when the editor was not cancelled, and also after a cancel
                ' that flagged row-version validation, so that rows changed elsewhere are shown.
                If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then _cfg.Refresh()
                ' After a cancel, focus goes back to the first filter; a cancel with row-version
                ' validation both refreshes and refocuses.
                If screenResult.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()
                
            End With
        End Sub

        ''' <summary>
        ''' Handles screen shortcut keys forwarded from Configuration.KeyDown. F11 and Alt+C return
        ''' without handling here, while F4, Alt+F and Alt+L are handled and stop further checks.
        ''' Any failure is recorded through SetAbortAndClose and, in Finally, reported as a critical
        ''' screen error.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try	

				With _cfg
				
					If e.KeyCode = Keys.F11 Then Exit Sub
	
					If e.Alt And e.KeyCode = Keys.C Then Exit Sub 
					
					
					' Expand Button
					If (e.KeyCode = Keys.F4)
						' A zero-width expanded filter column means the filter panel is collapsed,
						' so F4 highlights the expand button; otherwise it highlights the collapse
						' button.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
						
						Exit Sub
				   End If
				
					' Filter Button
					If e.Alt And e.KeyCode = Keys.F 
						' Alt+F runs the filter only when the Filter button's current permission
						' is Enabled, which the filter change handlers below set from
						' DataBinder.Filters_IsValid; the key is consumed either way.
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType =  PermissionType.Enabled
						      .Fields.FilterPanelFilterButton.Select()
							   .BusinessLogic.FilterButton_Click(Nothing, Nothing) 
						End If
					
						Exit Sub
				   End If
				   	' Clear Button
					If e.Alt And e.KeyCode = Keys.L 	
						 ' Alt+L clears the filters only when the Clear button is enabled,
						 ' selecting it first as a click would.
						 If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType =  PermissionType.Enabled
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing) 
						End If
						   
						Exit Sub
				   End If
						

					
				End With				
				
			Catch cacheItem As ScreenDataException

				' Screen data errors keep their own error type, messages and parameter text.
				_cfg.SetAbortAndClose(CInt(cacheItem.ErrorType), cacheItem.Message, Nothing, cacheItem.ParameterText, cacheItem.UserErrorMessage, Nothing)	

			Catch ex As Exception

				' Any other exception is recorded with the fixed error code 19 and the exception
				' itself.
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

			Finally

				' Runs after either catch, and also when the abort flag was already set before
				' this handler ran.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

        End Sub

        ' *** Grid Tab Logic ***

        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs) 

			' The grid is initialised lazily on the first refresh of the Grid tab.
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

			' Data is reloaded unless the screen is initialised, the grid is not dirty and
			' Grid_DATA is still valid. For example, the first show (IsInitialised False) always
			' reloads, while an initialised, clean grid with valid data keeps what it has.
			If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
			
        End Sub

        ''' <summary>
        ''' Dispatches grid row button clicks by button name; any other name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow) 

			With _cfg.Fields

				Select buttonName

					Case "GRID_VIEWSUPPLIERPRICEBUTTON"

						' Rows without a SupplierQuoteID are ignored.
						If row.Value(Fields.Grid_Columns.SupplierQuoteID) Is Nothing Then Exit Sub
						
						' Opens the supplier price list as a screen rather than a dialog, filtered
						' to this row's stock type, supplier and quote, so this list is not
						' refreshed here.
						App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SupplierPrice.List.Configuration), New QUAVIRA.Main.Screens.SupplierPrice.List.SpawnParameters With {.StockTypeID = row.Value(Fields.Grid_Columns.StockTypeID),
                            .SupplierID = row.Value(Fields.Grid_Columns.SupplierID),
                            .SupplierQuoteID = row.Value(Fields.Grid_Columns.SupplierQuoteID)}, False)
						
					Case "GRID_EDITSUPPLIERQUOTEBUTTON"

						' Rows without a SupplierQuoteID cannot be edited and are ignored.
						If row.Value(Fields.Grid_Columns.SupplierQuoteID) Is Nothing Then Exit Sub
		
						Dim screenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SupplierQuote.Editor.Configuration), New QUAVIRA.Main.Screens.SupplierQuote.Editor.SpawnParameters With {
						    .SupplierQuoteID = row.Value(Fields.Grid_Columns.SupplierQuoteID)}) 
						 
						' Same refresh rule as for adding: reload unless cancelled, or when
						' row-version validation was flagged.
						If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
							_cfg.Refresh()
						End If

				End Select

			End With

        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow) 

			With _cfg.Fields

				 ' A double-click edits only when the edit button is Enabled, or when it is Modal
				 ' but is neither a data action nor modal under its own permissions; otherwise it
				 ' does nothing.
				 If Fields.Grid_Columns.EditSupplierQuoteButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
					OrElse (Fields.Grid_Columns.EditSupplierQuoteButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal _
					AndAlso Not Fields.Grid_Columns.EditSupplierQuoteButton.IsDataAction _
					AndAlso Not Fields.Grid_Columns.EditSupplierQuoteButton.ControlPermissions.IsModal) Then
				 
					Grid_ButtonClick(sender, "GRID_EDITSUPPLIERQUOTEBUTTON", row)
				 
				 End If
		
			End With
			
        End Sub 


        ' *** Filter Button Panel Events ***

        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			With _cfg.Fields

				' Clearing the grid cache and marking Filter as clicked makes the following
				' Refresh show the content panel with requeried data.
				Grid_DATA.CacheItem = Nothing
				_cfg.IsFilterButtonClicked = True

				_cfg.Refresh()

			End With
			
        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			With _cfg.Fields

				Grid_DATA.CacheItem = Nothing
				' Resets the spawn parameters and every filter to its default, including IsActive
				' checked. It then refreshes with IsFilterButtonClicked False, so results stay
				' hidden until Filter is pressed again.
				_cfg.SpawnParameters = New SpawnParameters
				
				.StockTypeIDFilterComboBox.SelectedValue = Nothing
				' SupplierID holds the selected ID while the selector shows the supplier name, so
				' both are cleared.
				.SupplierID = Nothing
						
				.SupplierIDFilterSelector.Value = Nothing
				.IsActiveFilterCheckBox.IsChecked = True
		
				_cfg.IsFilterButtonClicked = False
				
				_cfg.Refresh()

			
            End With
		End Sub

		Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			' Focus moves forward, tab stops only and wrapping, from the first child control of
			' the content panel.
			_cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
		End Sub
		
		Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub

		Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' The supplier selector opens with no preselected supplier; on any result other
				' than Cancel, its ID and name are copied into the filter.
				Dim screenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Supplier.Selector.Configuration), New QUAVIRA.Main.Screens.Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
				If Not screenResult.Result = DialogResult.Cancel Then
					.SupplierID = CType(screenResult.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierID
					.SupplierIDFilterSelector.Value = CType(screenResult.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierName
				End If
			End With
        End Sub 

        ''' <summary>
        ''' The filter change handlers share one body. They enable the Filter button only while the
        ''' filters are valid, drop the grid cache and, once the screen is initialised, hide results
        ''' until Filter is pressed again. During initial binding IsInitialised is False, so only
        ''' the first two steps run.
        ''' </summary>
        Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			
			Try

				With _cfg.Fields
            
					If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess      
					End If
	
					'IF ANY CONTROLS HAVE BEEN ACTIONED THEN MAKE THE GRID FILTER DATA DIRTY TO FORCE A DATA REQUERY
					Grid_DATA.CacheItem = Nothing

					'SET DIRTY INSTANCE VARIABLES
					If _cfg.IsInitialised Then _cfg.IsFilterButtonClicked = False 	 


					'PERFORM THIS LOGIC ONLY IF THE FORM HAS ALREADY BEEN DISPLAYED, NOT ON BIND
					If _cfg.IsInitialised Then _cfg.SetContentPanelVisibility(False)
					
				End With

			Catch cacheItem As ScreenDataException

				_cfg.SetAbortAndClose(CInt(cacheItem.ErrorType), cacheItem.Message, Nothing, cacheItem.ParameterText, cacheItem.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
	 
        End Sub
                						
		''' <summary>
		''' Same steps as the stock type handler, run when the supplier selector text changes.
		''' </summary>
		Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			
			Try

				With _cfg.Fields
            
					If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess      
					End If
	
					'IF ANY CONTROLS HAVE BEEN ACTIONED THEN MAKE THE GRID FILTER DATA DIRTY TO FORCE A DATA REQUERY
					Grid_DATA.CacheItem = Nothing

					'SET DIRTY INSTANCE VARIABLES
					If _cfg.IsInitialised Then _cfg.IsFilterButtonClicked = False 	 


					'PERFORM THIS LOGIC ONLY IF THE FORM HAS ALREADY BEEN DISPLAYED, NOT ON BIND
					If _cfg.IsInitialised Then _cfg.SetContentPanelVisibility(False)
					
				End With

			Catch cacheItem As ScreenDataException

				_cfg.SetAbortAndClose(CInt(cacheItem.ErrorType), cacheItem.Message, Nothing, cacheItem.ParameterText, cacheItem.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
	
		End Sub
                						
		''' <summary>
		''' Same steps again, run when the active checkbox toggles.
		''' </summary>
		Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			
			Try

				With _cfg.Fields
            
					If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess      
					End If
	
					'IF ANY CONTROLS HAVE BEEN ACTIONED THEN MAKE THE GRID FILTER DATA DIRTY TO FORCE A DATA REQUERY
					Grid_DATA.CacheItem = Nothing

					'SET DIRTY INSTANCE VARIABLES
					If _cfg.IsInitialised Then _cfg.IsFilterButtonClicked = False 	 


					'PERFORM THIS LOGIC ONLY IF THE FORM HAS ALREADY BEEN DISPLAYED, NOT ON BIND
					If _cfg.IsInitialised Then _cfg.SetContentPanelVisibility(False)
					
				End With

			Catch cacheItem As ScreenDataException

				_cfg.SetAbortAndClose(CInt(cacheItem.ErrorType), cacheItem.Message, Nothing, cacheItem.ParameterText, cacheItem.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

			Finally

				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
	
		End Sub
                						
	End Class

End Namespace
