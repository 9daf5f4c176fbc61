' Loads and binds the data behind a region screen. It fills four cascading filter combo boxes
' (each list depends on the selection above it), builds the grid table from the current filter
' values and merges back any rows held in the grid's error data. It also reads two flags about the
' parent region from the database. All state flows through the Configuration passed to the
' constructor, its Fields, and the shared FILTER_PANEL_DATA and Grid_DATA caches. Refresh_Grid
' reads whatever filter values are currently selected, so the selections set by RefreshMainFilters
' feed the grid query.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures

Namespace Region.Details
Public Class DataBinder

#Region "Properties"

	''' <summary>
	''' Cleared at the end of RefreshControls; nothing in this class sets it to True.
	''' </summary>
	Public Property IsDirty As Boolean = False
	Private ReadOnly _cfg As Configuration

#End Region

#Region "Construction"

	Public Sub New(configuration As Configuration)

		_cfg = configuration

	End Sub

#End Region

#Region "Public Methods"

	Public Sub RefreshControls()

		With _cfg.Fields

			' Initialise all form fields.

			WFSV.IsSuppressEvents = True
			' The WFSV.IsSuppressEvents flag is raised around the field updates and lowered in
			' Finally, so a failing database call cannot leave it set.
			Try
			' On first load both flags start False. When no parent filter is set they stay False;
			' after initialisation they keep whatever values they already had.
			If Not _cfg.IsInitialised Then
				.CanAddChildRegion = False
				.CanNavBack = False
			End If
			' Each flag makes its own Region.Get call, with the parent ID as the third argument,
			' and reads one Boolean column. True is passed as GetSingleValue's second argument.
			If .ParentRegionIDFilter.HasValue Then .CanAddChildRegion = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionIDFilter, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Region.Fields.CANADDCHILDREGION, True)
			If .ParentRegionIDFilter.HasValue Then .CanNavBack = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionIDFilter, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Region.Fields.CANNAVBACK, True)
			Finally
			WFSV.IsSuppressEvents = False
			End Try

			' Outside the Try, so an exception from the lookups skips this reset.
			IsDirty = False

		End With

	End Sub

	Public Sub SetControlInitialValues()

	End Sub

	Public Sub Refresh_Grid()

		With _cfg.Fields

			' Get the DATA that we will be binding to the GRID.

			Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region.Get(.DBSearchTextFilterTextBox.Value, .ParentRegionIDFilter, Nothing, .ContinentRegionIDFilterComboBox.SelectedValue, .CountryRegionIDFilterComboBox.SelectedValue, .RegionRegionIDFilterComboBox.SelectedValue, .SubRegionRegionIDFilterComboBox.SelectedValue)

			' A failed fetch stops the refresh before any column is added or anything is bound.
			If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

			.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Read

			Dim data As DataTable = Grid_DATA.CacheItem.Data

			' Create the core columns for tracking control properties.

			data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
			' The five tracking columns get defaults, so every fetched row starts valid, not
			' deleted, unchanged and error-free.
			data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

			' Error rows are matched to fetched rows by RegionID. A null ID means a new row, which
			' goes in at the top. A matching ID has its whole row overwritten. A missing ID is
			' reported to the user. Example: three error rows with IDs null, 7 and 9, where only 7
			' was fetched, gives one insert, one overwrite and one reported row.
			If .Grid.ErrorData IsNot Nothing Then

				Dim pk As String = Fields.Grid_Columns.RegionID.ColumnName

				Dim DeleteFailedList As New List(Of String)

				For Each dr As DataRow In .Grid.ErrorData.Rows

					' Get the PK

					Dim regionid As Int32? = dr.Field(Of Int32?)(pk)

					If regionid IsNot Nothing Then
						' Only the first matching row is used below.
						Dim rows = data.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Int32?)(pk) = regionid).[Select](Function(row) row)

						If Not rows.Any() Then

							Dim errortext As String = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

							' The report line holds the key column name, the ID and the error text
							' from its first "*" onward.
							DeleteFailedList.Add(String.Format("{0}: {1}{2}{3}", pk, regionid, vbNewLine, If(errortext.Substring(errortext.IndexOf("*")) & vbNewLine, "")))

						Else
							' The error row's ItemArray replaces the fetched one, including the
							' tracking columns, so the two tables must share the same column
							' layout.
							data.Rows(data.Rows.IndexOf(rows(0))).ItemArray = dr.ItemArray
						End If
					Else

						Dim temp As DataRow = data.NewRow()
						temp.ItemArray = dr.ItemArray
						' InsertAt(…, 0) puts rows without a key above all fetched rows.
						data.Rows.InsertAt(temp, 0)
					End If

				Next
				If DeleteFailedList.Count > 0 Then
					MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, DeleteFailedList.ToArray())}", False)
				End If

				' The error button shows only when at least one error row reached the grid. In the
				' example above, 3 error rows minus 1 failure leaves 2 shown, so it is Visible.
				If .Grid.ErrorData.Rows.Count > DeleteFailedList.Count Then Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible Else Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible

				.Grid.IsDirty = True
			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
				.Grid.IsDirty = False
			End If
			' Cleared so the same errors are not merged again on the next refresh.
			.Grid.ErrorData = Nothing

			' Bind the DATA to the GRID.

			.Grid.RefreshGrid(data, Nothing)

			' Permissions are applied after binding, including the Read type set before the merge.
			.Grid.ControlPermissions.ApplyPermissionType()

		End With

	End Sub

	Public Sub RefreshMainFilters()

		With _cfg.Fields

			' Refresh the filter's Lookups

			WFSV.IsSuppressEvents = True
			Try
			' Only on first load are all filters and the parent filter wiped, before any spawn
			' parameters are applied.
			If Not _cfg.IsInitialised Then
				' Form was reloading and resetting these values.
				.ContinentRegionIDFilterComboBox.SelectedValue = Nothing
				.CountryRegionIDFilterComboBox.SelectedValue = Nothing
				.RegionRegionIDFilterComboBox.SelectedValue = Nothing
				.SubRegionRegionIDFilterComboBox.SelectedValue = Nothing
				.DBSearchTextFilterTextBox.Value = Nothing

				.ParentRegionIDFilter = Nothing
			End If

			' LOOKUP_TAG_START Region_SimpleList

			FILTER_PANEL_DATA.ContinentRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, 2)

			' Each lookup failure throws out of the Try, past the button and custom-method steps
			' below.
			If Not FILTER_PANEL_DATA.ContinentRegionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ContinentRegionID_CACHEITEM, False, False)

			.ContinentRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ContinentRegionID_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)
			' Spawn values preselect a combo only on first load and only when the spawn call
			' carries values.
			If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ContinentRegionIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ContinentRegionID
			' Each level loads its list from the selection above and makes itself Read. Otherwise
			' it clears itself and becomes Visible. Because the next If tests the value just
			' cleared, clearing the continent clears country, region and subregion in turn.
			If .ContinentRegionIDFilterComboBox.SelectedValue IsNot Nothing Then

				FILTER_PANEL_DATA.CountryRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(.ContinentRegionIDFilterComboBox.SelectedValue, 3)

				If Not FILTER_PANEL_DATA.CountryRegionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CountryRegionID_CACHEITEM, False, False)

				.CountryRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CountryRegionID_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)
				If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .CountryRegionIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.CountryRegionID
				.CountryRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
			Else

				.CountryRegionIDFilterComboBox.SelectedValue = Nothing

				.CountryRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
			End If

			If .CountryRegionIDFilterComboBox.SelectedValue IsNot Nothing Then

				FILTER_PANEL_DATA.RegionRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(.CountryRegionIDFilterComboBox.SelectedValue, 4)

				If Not FILTER_PANEL_DATA.RegionRegionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.RegionRegionID_CACHEITEM, False, False)

				.RegionRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RegionRegionID_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)
				If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .RegionRegionIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.RegionRegionID
				.RegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
			Else

				.RegionRegionIDFilterComboBox.SelectedValue = Nothing

				.RegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
			End If

			If .RegionRegionIDFilterComboBox.SelectedValue IsNot Nothing Then

				FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.Get(.RegionRegionIDFilterComboBox.SelectedValue, 5)

				If Not FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM, False, False)

				.SubRegionRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SubRegionRegionID_CACHEITEM.Data, Region_SimpleList.Fields.REGIONID, Region_SimpleList.Fields.REGIONNAME)
				If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .SubRegionRegionIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SubRegionRegionID
				.SubRegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
			Else

				.SubRegionRegionIDFilterComboBox.SelectedValue = Nothing

				.SubRegionRegionIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
			End If

			' LOOKUP_TAG_END Region_SimpleList

			Finally
			WFSV.IsSuppressEvents = False
			End Try

			' Allow the FilterPanel to be submitted or refreshed.

			If _cfg.DataBinder.Filters_IsValid() Then ' If the Filters are valid we must allow the FilterPanel to be submitted or refreshed

				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

			Else

				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
			End If

			Try

				' A result carrying a message becomes a ScreenDataException, so it takes the same
				' abort path as a thrown one.
				_cfg.CustomMethodResult = _cfg.CustomMethods.PostFilterInitialise()
				If _cfg.CustomMethodResult.HasMessage Then Throw New ScreenDataException(_cfg.CustomMethodResult)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				' Any other exception is recorded as a general Exception error type, with the
				' exception object passed through.
				_cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				' Checks the abort flag whatever set it, so an abort already recorded on the
				' Configuration also triggers the critical-error screen.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try

		End With

	End Sub

	''' <summary>
	''' Repeats the parent-flag lookups from RefreshControls without the first-load reset, and
	''' leaves IsDirty untouched.
	''' </summary>
	Public Sub RefreshTabDataChildFilters_MainTab()

		With _cfg.Fields

			' Initialise all form fields.
			WFSV.IsSuppressEvents = True
			Try

			If .ParentRegionIDFilter.HasValue Then .CanAddChildRegion = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionIDFilter, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Region.Fields.CANADDCHILDREGION, True)
			If .ParentRegionIDFilter.HasValue Then .CanNavBack = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionIDFilter, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Region.Fields.CANNAVBACK, True)
			Finally
			WFSV.IsSuppressEvents = False
			End Try

		End With

	End Sub

	''' <summary>
	''' Returns True unconditionally; the With block reads no fields.
	''' </summary>
	Public Function Filters_IsValid() As Boolean

		With _cfg.Fields

			Return True

		End With
	End Function

#End Region

End Class
End Namespace
