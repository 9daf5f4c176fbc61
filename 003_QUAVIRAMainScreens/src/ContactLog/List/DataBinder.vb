' Loads the contact-log list screen: it fetches the filtered rows into the grid, puts back rows
' that earlier failed with errors, and fills the filter panel's lists and default values.
' Refresh_Grid reads the current filter values from the shared configuration's fields, passes them
' to the data layer, adds bookkeeping columns and then merges any error rows held on the grid
' before handing the table over. RefreshMainFilters sets defaults only while the configuration is
' not yet initialised, reloads the lookup lists, and then shows or hides the filter button through
' Filters_IsValid. A failed data-layer result is raised as a ScreenDataException.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.ExtensionHandlers
Imports QUAVIRA.Common

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.CacheItems
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers

Namespace ContactLog.List
Public Class DataBinder
#Region " Interface "

	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		Me._cfg = configuration

	End Sub

#End Region
	''' <summary>
	''' Set once by the constructor; every method reaches the screen's controls and state through
	''' it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#Region " Refresh "

#Region " Refresh-Grid "

	Public Sub Refresh_Grid()
		With Me._cfg.Fields

			' The filter values are passed by position, so their order must match the data layer's
			' parameter list; a cleared filter is passed as Nothing.
			Grid_DATA.CacheItem = RENNONOR.DataLayer.ContactLog_List.Get(
				.AddedDateFromFilterDatePicker.Value,
				.AddedDateToFilterDatePicker.Value,
				.DBSearchTextFilterTextBox.Value,
				.AccountManagerUIDFilterComboBox.SelectedValue,
				.ActionByUIDFilterComboBox.SelectedValue,
				.AddedByUIDFilterComboBox.SelectedValue,
				.ClientID,
				.ContactLogStatusIDFilterComboBox.SelectedValue,
				.SupplierID
			)

			' Checked before Data is read, so a failed load never reaches the grid.
			If Not Grid_DATA.CacheItem.Success Then
				Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
			End If

			' Edit is only recorded here; it takes effect when ApplyPermissionType runs after the
			' grid is refreshed.
			.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
			Dim gridData As DataTable = Grid_DATA.CacheItem.Data

			' ADD TO COLUMNS - Purpose for each column is documented in their addition and where they are used in the code
			With gridData.Columns
				'[Allows granular setting of what can be edited on the grid]
				.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

				'[Track if row has been deleted]
				.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

				'[Track user changes]
				.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

				'[Error column]
				.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

				'[Error column to store error text]
				.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
			End With

			' RE-ADD ROWS TO CORRECT GRID AREAS (ERROR DATA)
			If .Grid.ErrorData IsNot Nothing Then
				' REQUIRES EVERY COLUMN IN THE ERROR TABLE, INCLUDE AN ADDITIONAL ID COLUMN, AND A COLUMN TO STORE ERROR TEXT
				Dim rowsWithErrorRemoved As New List(Of String)
				' Error rows that carry a ContactLogID are matched to the freshly loaded rows by
				' that ID. Rows without an ID are treated as new. ItemArray is copied by position,
				' so the error table must have the same column layout as gridData, including the
				' five columns added above.
				For Each errorRow As DataRow In .Grid.ErrorData.Rows
					Dim ID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ContactLogID.ColumnName)
					If ID.HasValue Then
						Dim matchedRows = From row As DataRow In gridData.Rows
												Where row.Field(Of Integer?)(Fields.Grid_Columns.ContactLogID.ColumnName) = ID
												Select row

						' REMOVE OR ADD ERROR ROW (IF ROW NO LONGER EXISTS)
						If Not matchedRows.Any Then
							' DOES NOT EXIST ANY MORE
							Dim rowErrorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

							' Each entry names the ID column and value, followed by the error text
							' from its first asterisk onward, ready to be joined into a single
							' message.
							rowsWithErrorRemoved.Add(
								String.Format(
									"{0}: {1}{2}{3}",
										Fields.Grid_Columns.ContactLogID.ColumnName, ID, GeneralHelpers.NewLine,
										If(rowErrorText.Substring(rowErrorText.IndexOf("*")) & GeneralHelpers.NewLine, "")
									)
							)
						Else
							' ROW STILL EXISTS
							gridData.Rows(gridData.Rows.IndexOf(matchedRows(0))).ItemArray = errorRow.ItemArray
						End If
					Else
						' NEW ROW
						Dim newRow As DataRow = gridData.NewRow()
						newRow.ItemArray = errorRow.ItemArray
						' New rows are put at the top, ahead of the loaded data.
						gridData.Rows.InsertAt(newRow, 0)
					End If
				Next

				' All the rows that vanished are reported together in one message, not one message
				' per row.
				If rowsWithErrorRemoved.Count > 0 Then
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(
						String.Format(
							"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
							 GeneralHelpers.DoubleNewLine, GeneralHelpers.DoubleNewLine,
							 String.Join(GeneralHelpers.NewLine, rowsWithErrorRemoved.ToArray)
						 ),
						False
					 )
				End If

				' Rows without an ID are never added to rowsWithErrorRemoved, so they always count
				' as shown. For example, 3 error rows with 3 removed hides the error button, while
				' 3 rows with 1 removed shows it as View.
				If .Grid.ErrorData.Rows.Count > rowsWithErrorRemoved.Count Then
					'• WE COULD DISPLAY AT LEAST 1 ROW
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
				Else
					'• NO ROWS WERE DISPLAYED
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden

				End If
				' The restored error rows are counted as pending changes on the grid.
				.Grid.IsDirty = True
			Else
				'• NO ERRORS TO DISPLAY (DONT COMMENT OUT!)
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden

				' With no error rows, the grid holds only what was just loaded.
				.Grid.IsDirty = False
			End If
			' Cleared after merging so that a later refresh does not apply the same error rows
			' again.
			.Grid.ErrorData = Nothing

			.Grid.RefreshGrid(gridData, Nothing)
			' Applies the Edit permission set above and the error-button permissions to the grid
			' that was just refreshed.
			.Grid.ControlPermissions.ApplyPermissionType()

		End With
	End Sub

#End Region

#Region " Refresh-Filters "

	Public Sub RefreshMainFilters()
		With Me._cfg.Fields

			' Stops change handlers firing while filter values and lists are set. The Finally resets it
			' also when a load fails.
			WFSV.IsSuppressEvents = True
			Try

			' On the first load every filter is cleared. Later refreshes keep whatever the user
			' has entered.
			If Not Me._cfg.IsInitialised Then
				' INITIALISE FILTERS TO DEFAULT VALUES

				.AddedDateFromFilterDatePicker.Value = Nothing
				.AddedDateToFilterDatePicker.Value = Nothing
				.DBSearchTextFilterTextBox.Value = Nothing
				.AddedByUIDFilterComboBox.SelectedValue = Nothing
				.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
				.ClientID = Nothing
				.SupplierID = Nothing
				.ContactLogStatusIDFilterComboBox.SelectedValue = Nothing
				.ActionByUIDFilterComboBox.SelectedValue = Nothing
			End If

			'Set defaults
			If Not Me._cfg.IsInitialised Then
				' When the screen is opened with spawn values, the date filters stay empty. The
				' Filters_IsValid check below then hides the filter button unless the dates are
				' set some other way.
				If Me._cfg.SpawnParameters.HasSpawnCallValue = False Then
					'Default filter from date to a month ago:
					.AddedDateFromFilterDatePicker.Value = RENNONOR.SysDate?.AddMonths(-1)
				End If
			End If

			'Set defaults
			If Not Me._cfg.IsInitialised Then
				If Me._cfg.SpawnParameters.HasSpawnCallValue = False Then

					'Default filter to date to today:
					.AddedDateToFilterDatePicker.Value = RENNONOR.SysDate
				End If
			End If

			' The user and status lists are reloaded on every refresh, not only the first.
			' Added-by and action-by both use Get(False, False), while the account-manager list
			' uses Get(True, False).
			FILTER_PANEL_DATA.AddedByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, False)
			If Not FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Success Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.AddedByUID_CACHEITEM, False, False)
			End If
			.AddedByUIDFilterComboBox.Initialize(
				FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Data,
				DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
				DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME
			)

			FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True, False)
			If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM, False, False)
				End If
				.AccountManagerUIDFilterComboBox.Initialize(
					FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data,
					DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
					DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME
				)

				FILTER_PANEL_DATA.ContactLogStatusID_CACHEITEM = RENNONOR.DataLayer.ContactLogStatus.Get()
				If Not FILTER_PANEL_DATA.ContactLogStatusID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.ContactLogStatusID_CACHEITEM, False, False)
				End If
				.ContactLogStatusIDFilterComboBox.Initialize(
				 FILTER_PANEL_DATA.ContactLogStatusID_CACHEITEM.Data,
				 DAL.Silos.ContactLogStatus.Fields.CONTACTLOGSTATUSID,
				 DAL.Silos.ContactLogStatus.Fields.CONTACTLOGSTATUSNAME
			 )

				FILTER_PANEL_DATA.ActionByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, False)
			If Not FILTER_PANEL_DATA.ActionByUID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.ActionByUID_CACHEITEM, False, False)
				End If
				.ActionByUIDFilterComboBox.Initialize(
					FILTER_PANEL_DATA.ActionByUID_CACHEITEM.Data,
					DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
					DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME
				)

			'Don't add Client and Supplier values to the comboboxes because they are supplied via selectors,
			'just set the selector values to the ID's...
			ClientIDFilterSelector_SetDisplayValue()
			' These run inside the Try, so a failed client or supplier lookup still resets
			' IsSuppressEvents in the Finally.
			SupplierIDFilterSelector_SetDisplayValue()

			Finally
			WFSV.IsSuppressEvents = False
			End Try

			' This runs only when every load above succeeded, because an exception skips it.
			' Invalid filters hide the button instead of just disabling it.
			If Me._cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
			End If

		End With
	End Sub

	''' <summary>
	''' Both dates are required, and each must lie within its own picker's MinValue and MaxValue.
	''' For example, a from-date below its picker's MinValue returns False before any other filter
	''' is looked at.
	''' </summary>
	Function Filters_IsValid() As Boolean
		With Me._cfg.Fields

			If Not .AddedDateFromFilterDatePicker.Value.HasValue Then Return False
			If Not .AddedDateToFilterDatePicker.Value.HasValue Then Return False
			If .AddedDateFromFilterDatePicker.Value.HasValue AndAlso _
			.AddedDateFromFilterDatePicker.Value < .AddedDateFromFilterDatePicker.MinValue Then Return False
			If .AddedDateFromFilterDatePicker.Value.HasValue AndAlso _
			.AddedDateFromFilterDatePicker.Value > .AddedDateFromFilterDatePicker.MaxValue Then Return False
			If .AddedDateToFilterDatePicker.Value.HasValue AndAlso _
			.AddedDateToFilterDatePicker.Value < .AddedDateToFilterDatePicker.MinValue Then Return False
			If .AddedDateToFilterDatePicker.Value.HasValue AndAlso _
			.AddedDateToFilterDatePicker.Value > .AddedDateToFilterDatePicker.MaxValue Then Return False

			' IF NEED TO CHECK IF SOMETHING SELECTED AS WELL AS VALID INSTEAD, PUT CHECK ON SELECTED INSIDE THE VALID IF STATEMENT
			If Not Filters_IsSelected() Then Return False

			Return True

		End With
	End Function

	''' <summary>
	''' Returns True at the first filter that holds a value. The search text counts when it is not
	''' Nothing, while the other filters count when their nullable value is set.
	''' </summary>
	Function Filters_IsSelected() As Boolean
		With Me._cfg.Fields
			If .AddedDateFromFilterDatePicker.Value.HasValue Then Return True
			If .AddedDateToFilterDatePicker.Value.HasValue Then Return True
			If .DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
			If .AddedByUIDFilterComboBox.SelectedValue.HasValue Then Return True
			If .AccountManagerUIDFilterComboBox.SelectedValue.HasValue Then Return True
			If .ClientID.HasValue Then Return True
			If .SupplierID.HasValue Then Return True
			If .ContactLogStatusIDFilterComboBox.SelectedValue.HasValue Then Return True
			If .ActionByUIDFilterComboBox.SelectedValue.HasValue Then Return True
			Return False
		End With
	End Function


	''' <summary>
	''' Turns the stored ClientID into the client name shown in the selector, using the first row of
	''' Client_Search. When there is no match, the displayed name is cleared but ClientID itself is
	''' left unchanged, so that filter stays active.
	''' </summary>
	Public Sub ClientIDFilterSelector_SetDisplayValue()
		With Me._cfg.Fields

			If .ClientID IsNot Nothing Then
				Dim dt As DataTable
				Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
				If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
				dt = searchResult.Data

				If GeneralHelpers.IsNotEmpty(dt) Then
					.ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
				Else

					.ClientIDFilterSelector.Value = Nothing
				End If
			Else

				.ClientIDFilterSelector.Value = Nothing

			End If
		End With
	End Sub

	''' <summary>
	''' Works like the client version, but uses Supplier_Search and SUPPLIERNAME. Here too,
	''' SupplierID is left unchanged when no row is found.
	''' </summary>
	Public Sub SupplierIDFilterSelector_SetDisplayValue()
		With Me._cfg.Fields

			If .SupplierID IsNot Nothing Then

				Dim dt As DataTable

				Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
				If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
				dt = searchResult.Data


				If GeneralHelpers.IsNotEmpty(dt) Then
					.SupplierIDFilterSelector.Value = dt.Rows(0).Field(Of String)(DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
				Else

					.SupplierIDFilterSelector.Value = Nothing
				End If
			Else
				.SupplierIDFilterSelector.Value = Nothing

			End If
		End With
	End Sub

#End Region

#End Region
End Class
End Namespace
