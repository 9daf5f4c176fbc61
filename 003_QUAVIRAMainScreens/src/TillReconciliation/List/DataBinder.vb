' Binds the till reconciliation list screen to its data through the shared _cfg.Fields: it loads
' the location filter list and default filter dates, fetches grid rows for the chosen date range
' and location, and clears screen fields on first load. Refresh_Grid merges the rows held in the
' grid's ErrorData into freshly fetched data so failed edits stay visible, then clears ErrorData.
' RefreshMainFilters shows or hides the filter button according to Filters_IsValid. Several steps
' run only while _cfg.IsInitialised is False, and WFSV.IsSuppressEvents is raised around
' programmatic field changes.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace TillReconciliation.List

    Public Class DataBinder

#Region "Declarations"

        ''' <summary>
        ''' Supplies the screen fields, the initialised flag, the spawn parameters and the
        ''' DataBinder used to validate filters.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' RefreshControls resets this to False, and nothing in this class sets it True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region "Methods"

        Public Sub RefreshControls()

            Dim screenFields As Fields = _cfg.Fields

            WFSV.IsSuppressEvents = True

            ' NewTillReconciliationID is cleared only while the configuration is not yet
            ' initialised, which means the first pass.
            If Not _cfg.IsInitialised Then
                screenFields.NewTillReconciliationID = Nothing
            End If

            WFSV.IsSuppressEvents = False

            Me.IsDirty = False

            screenFields = Nothing

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Sub Refresh_Grid()

            Dim screenFields As Fields = _cfg.Fields

            'DATA GRID
            With GRID_DATA
                ' The fetch uses the current filter values, and an unsuccessful result raises
                ' ScreenDataException instead of being bound to the grid.
                .CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.TillReconciliation_List.Get(screenFields.ReconciliationDateFromFilterDatePicker.Value,
                                                                               screenFields.ReconciliationDateToFilterDatePicker.Value,
                                                                               screenFields.LocationIDFilterComboBox.SelectedValue)
                If Not .CacheItem.Success Then Throw New ScreenDataException(.CacheItem, False, False)
                screenFields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.AllowEditDelete
            End With

            ' Bookkeeping columns are appended to the fetched table. ErrorData rows are later
            ' copied in by ItemArray, so their column order must match this table after the
            ' additions.
            Dim data As DataTable = GRID_DATA.CacheItem.Data

            'Columns
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'Add error rows to main data list
            If screenFields.Grid.ErrorData IsNot Nothing Then

                Dim rowErrors As List(Of String) = New List(Of String)

                ' Each error row with an ID overwrites the fetched row that has the same ID, or is
                ' reported when no such row exists. An error row with no ID is a new row and is
                ' inserted on its own.
                For Each err As DataRow In screenFields.Grid.ErrorData.Rows
                    Dim colval As Nullable(Of Integer) = err.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.TillReconciliationID.ColumnName)
                    If colval.HasValue Then
                        Dim datarows = data.Rows.Cast(Of Object).Select(Function(rw) DirectCast(rw, DataRow)).Where(Function(r) r.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.TillReconciliationID.ColumnName) = colval).Select(Function(r) r)
                        If datarows.Any = False Then
                            Dim errtext As String = err.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Only the part of the error text from the first "*" onward is kept,
                            ' so "Save failed *Amount required" is reported as "*Amount required"
                            ' under the row's ID.
                            rowErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TillReconciliationID.ColumnName, colval, vbCrLf, errtext.Substring(errtext.IndexOf("*")) & vbCrLf & ""))
                        Else
                            ' The fetched row is replaced in place by the error row's values, so
                            ' the grid shows the rejected values together with their error flags
                            ' and text.
                            data.Rows(data.Rows.IndexOf(datarows(0))).ItemArray = err.ItemArray
                        End If
                    Else
                        Dim newrow As DataRow = data.NewRow
                        newrow.ItemArray = err.ItemArray
                        ' New unsaved rows go to the top of the grid.
                        data.Rows.InsertAt(newrow, 0)
                    End If
                Next

                If rowErrors.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowErrors.ToArray)), False)
                End If

                ' The error button stays viewable only if at least one error row landed on the
                ' grid. With 3 error rows and 1 unreported, 3 > 1 makes it view-only; with all 3
                ' unreported, 3 > 3 fails and it is hidden.
                If screenFields.Grid.ErrorData.Rows.Count > rowErrors.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.AllowViewOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                End If

                ' The grid now holds carried-over rows rather than only fetched data, so it is
                ' marked dirty.
                screenFields.Grid.IsDirty = True

            Else

                ' With no pending errors, the error column is hidden and the grid starts clean.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                screenFields.Grid.IsDirty = False

            End If

            ' ErrorData is cleared so the next refresh does not merge the same errors again.
            screenFields.Grid.ErrorData = Nothing
            screenFields.Grid.RefreshGrid(data, Nothing)

            ' Permissions are applied after binding, so the AllowEditDelete type set during the
            ' fetch and the error button's type take effect on the new rows.
            screenFields.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        Public Sub RefreshMainFilters()

            Dim screenFields As Fields = _cfg.Fields

            ' The Finally block lowers the flag even if the location fetch throws.
            WFSV.IsSuppressEvents = True
            Try

            With screenFields

                ' Filters are blanked only on the first pass, so later refreshes keep what the
                ' user chose.
                If Not _cfg.IsInitialised Then
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .ReconciliationDateFromFilterDatePicker.Value = Nothing
                    .ReconciliationDateToFilterDatePicker.Value = Nothing
                End If

                With FILTER_PANEL_DATA
                    .LocationID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, False, False, True, False, True)
                    If Not .LocationID_CACHEITEM.Success Then Throw New ScreenDataException(.LocationID_CACHEITEM, False, False)
                End With

                ' The combo is rebuilt from the fresh list on every call, with LOCATIONID as the
                ' value and LOCATIONNAME as the display text.
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

                ' Both dates default to RENNONOR.SysDate only on the first pass, and only when no
                ' spawn call value was passed in.
                If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .ReconciliationDateFromFilterDatePicker.Value = RENNONOR.SysDate
                If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .ReconciliationDateToFilterDatePicker.Value = RENNONOR.SysDate

            End With

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' The check runs after the defaults are set, so the button reflects the final date
            ' values.
            If _cfg.DataBinder.Filters_IsValid = True Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If

            'Clean up ***************************
            screenFields = Nothing

        End Sub

        Public Function Filters_IsValid() As Boolean

            Dim screenFields As Fields = _cfg.Fields

            With screenFields

                ' An empty date passes. A set date fails only when it falls outside its picker's
                ' MinValue to MaxValue range. The order of the From and To dates is not compared.
                If .ReconciliationDateFromFilterDatePicker.Value.HasValue AndAlso .ReconciliationDateFromFilterDatePicker.Value < .ReconciliationDateFromFilterDatePicker.MinValue Then Return False
                If .ReconciliationDateFromFilterDatePicker.Value.HasValue AndAlso .ReconciliationDateFromFilterDatePicker.Value > .ReconciliationDateFromFilterDatePicker.MaxValue Then Return False
                If .ReconciliationDateToFilterDatePicker.Value.HasValue AndAlso .ReconciliationDateToFilterDatePicker.Value < .ReconciliationDateToFilterDatePicker.MinValue Then Return False
                If .ReconciliationDateToFilterDatePicker.Value.HasValue AndAlso .ReconciliationDateToFilterDatePicker.Value > .ReconciliationDateToFilterDatePicker.MaxValue Then Return False

            End With

            Return True

        End Function

#End Region

    End Class

End Namespace
