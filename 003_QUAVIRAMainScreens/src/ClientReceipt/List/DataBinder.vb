' Loads and binds the client receipt list screen. Refresh_Grid queries receipts using the current
' filter values, adds change-tracking columns, merges back any error rows still held on the grid,
' and then rebinds the grid. RefreshMainFilters fills the filter dropdowns from freshly fetched
' lookup data. It also seeds filter values according to whether the screen is already initialised
' and whether it was opened with spawn parameters. All state is shared through _cfg.Fields and the
' Grid_DATA and FILTER_PANEL_DATA caches, so the values RefreshMainFilters sets are the ones
' Refresh_Grid later reads.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Structures.System.Controls.TimePickers
Imports QUAVIRA.Main.Screens.ClientReceipt.List.Fields
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework

Namespace ClientReceipt.List

    Public Class DataBinder

        ' APP SPECIFIC DATA
        Private ReadOnly _cfg As Configuration

#Region " Properties "

        Public Property IsDirty As Boolean = False

#End Region


#Region " Constructors "

        ''' <summary>
        ''' Every method reaches the screen's fields, spawn parameters and initialisation flag
        ''' through this stored configuration.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region "######################################### LOAD DB/FORM DATA REGION #########################################"

        'Step (5) - DATA BINDER
        Public Sub Refresh_Grid()

            ' The query arguments are read straight from the filter controls, and each agency
            ' checkbox is passed separately.
            With _cfg.Fields

                ' -- Refresh grid
                Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientReceipt.Get(
                    .DateFromFilterDatePicker.Value,
                    .DateToFilterDatePicker.Value,
                    .ClientID,
                    Nothing,
                    .LocationIDFilterComboBox.SelectedValue,
                    .PaymentMethodIDFilterComboBox.SelectedValue,
                    .VoucherNoFilterTextBox.Value,
                    .IsNotWWAgencyFilterCheckBox.IsChecked,
                    .IsWWAgencyFilterCheckBox.IsChecked
                )

                ' When the fetch fails, a ScreenDataException carrying the cache item is thrown
                ' before any rebind, so the grid keeps its previous contents.
                If Grid_DATA.CacheItem.Success = False Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If

                ' The grid is enabled here, but the permission only takes effect when
                ' ApplyPermissionType runs after the rebind.
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                Dim DATA As DataTable = Grid_DATA.CacheItem.Data

                'Add the Change detection columns
                With DATA.Columns
                    ' These defaults mark every freshly fetched row as valid, not deleted,
                    ' unchanged and error-free, with empty error text, until the grid's edit
                    ' tracking changes them.
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                Dim GridRowsNotFound As List(Of String)
                ' Error rows held on the grid are laid back over the refreshed data so that
                ' rejected edits and their error text are not lost by the refresh.
                If .Grid.ErrorData IsNot Nothing Then
                    GridRowsNotFound = New List(Of String)
                    For Each ErrorDataRow As DataRow In .Grid.ErrorData.Rows
                        ' A row with a ClientReceiptID refers to an existing database record and
                        ' is matched to the refetched data by that ID.
                        Dim ClientReceiptID As Integer? = ErrorDataRow.Field(Of Integer?)(Fields.Grid_Columns.ClientReceiptID.ColumnName)
                        If ClientReceiptID IsNot Nothing Then
                            Dim GridRows As IEnumerable(Of DataRow) = From row As DataRow In DATA.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientReceiptID.ColumnName) = ClientReceiptID Select row
                            If Not GridRows.Any() Then
                                Dim ErrorText As String = ErrorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each unmatched entry lists the ID column name and value, then
                                ' the error text from its first "*" onward, so a message can list
                                ' several rows.
                                GridRowsNotFound.Add($"{Fields.Grid_Columns.ClientReceiptID.ColumnName}: {ClientReceiptID}{vbNewLine}{ErrorText.Substring(ErrorText.IndexOf("*"))}{vbNewLine}" & "")
                            Else
                                ' The whole fetched row is replaced by the error row's values, so
                                ' its pending edits and error flags win over the database values;
                                ' both tables must share the same column order.
                                DATA.Rows(DATA.Rows.IndexOf(GridRows(0))).ItemArray = ErrorDataRow.ItemArray
                            End If
                        Else        ' This row is a grid error row NOT tied to an existing DB record and needs to be added to the grid
                            ' A DataRow belongs to one table, so the values are copied into a new
                            ' row of DATA, which is inserted at index 0 to place unsaved rows at
                            ' the top.
                            Dim ErrorDataRow_COPY As DataRow = DATA.NewRow
                            ErrorDataRow_COPY.ItemArray = ErrorDataRow.ItemArray
                            DATA.Rows.InsertAt(ErrorDataRow_COPY, 0)
                        End If
                    Next
                    ' One message lists every error row whose record has disappeared, instead of
                    ' one message per row.
                    If GridRowsNotFound.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, GridRowsNotFound.ToArray())}")
                    End If
                    ' The error button shows only when at least one error row was placed on the
                    ' grid. For example, with 3 error rows and 1 not found, 3 > 1 and it is
                    ' visible; with 2 rows and both not found, it is hidden.
                    If .Grid.ErrorData.Rows.Count > GridRowsNotFound.Count Then
                        Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                    Else
                        Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    ' The merged error rows carry unsaved data, so the grid is marked dirty; with
                    ' no error data it starts clean.
                    .Grid.IsDirty = True
                Else
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    .Grid.IsDirty = False
                End If


                ' ErrorData is cleared after the merge so that a later refresh does not apply the
                ' same errors again.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(DATA)

                .Grid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        'Step (5) - DATA BINDER
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Setting filter values would otherwise fire the controls' change handlers; the
                ' Finally block turns events back on even if a lookup throws.
                WFSV.IsSuppressEvents = True
                Try

                ' -- START ALWAYS SET THESE VALUES TO None/NULL

                ' -- WHEN THIS SCREEN HAS BEEN INITIALISED BY A SPAWN CALL 
                ' -- FROM ANOTHER SCREEN, THE USER IS PUSHING OUT RATHER PASSING IN VALUES
                ' -- THUS WE WANT CLEAR THE VALUE WHEN RETURNING FORM THE SPAWN BACK 
                ' -- TO THE ORIGINAL CALLER WITHOUT THIS SCREEN BEING INITIALISED
                ' -- A Return to Home menu option would trigger this

                If Not _cfg.IsInitialised Then
                    ' Values are cleared first, and the spawn and default blocks below then fill
                    ' in only what they own.
                    .ClientID = Nothing
                    .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                    .VoucherNoFilterTextBox.Value = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                    .IsWWAgencyFilterCheckBox.IsChecked = False
                    .IsNotWWAgencyFilterCheckBox.IsChecked = False
                End If

                ' -- WHEN THIS SCREEN HAS BEEN 'SPAWNED' BY ANOTHER SCREEN
                ' -- WE USE THE SPAWN PARAMETERS AS THE DEFAULT VALUES

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then

                    ' A spawning screen can pass a client, which restricts the grid query to that
                    ' client.
                    _cfg.Fields.ClientID = _cfg.SpawnParameters.ClientID

                End If

                ' -- END ALWAYS SET THESE VALUES TO None/NULL

                ' -- ALWAYS pre-LOAD CACHEITEMs for all convenient dropdown lists

                FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM = RENNONOR.DataLayer.PaymentMethod.Get()
                If FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM)
                End If

                ' The dropdown stores the payment method ID as its value and shows the name.
                _cfg.Fields.PaymentMethodIDFilterComboBox.Initialize(FILTER_PANEL_DATA.PaymentMethodID_CACHEITEM.Data, PaymentMethod.Fields.PAYMENTMETHODID, PaymentMethod.Fields.PAYMENTMETHODNAME)

                ' -- NO REFRESHABLE DEFAULT VALUES

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then

                    .VoucherNoFilterTextBox.Value = _cfg.SpawnParameters.VoucherNo

                End If


                FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, False, False, False, True, False)

                ' A failed location lookup aborts the refresh the same way a failed grid fetch
                ' does.
                If FILTER_PANEL_DATA.LocationID_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
                End If

                _cfg.Fields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

                ' -- ALWAYS SET FILTERS TO Nothing or False
                ' -- THEN DETERMINE WHETHER THEY HAVE SPAWN PARAMETER VALUES THAT WILL OVERRIDE THE DEFAULT VALUES

                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then

                    ' Without spawn parameters, both dates default to the system date, so the list
                    ' opens on that day's receipts.
                    .DateFromFilterDatePicker.Value = RENNONOR.SysDate

                ElseIf Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then

                    ' When spawned, DateFrom comes from the spawn parameters, while DateTo stays
                    ' Nothing as it was cleared above.
                    .DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom

                End If


                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then

                    .DateToFilterDatePicker.Value = RENNONOR.SysDate

                End If


                ' -- ALWAYS SET FILTERS TO Nothing or False
                ' -- THEN DETERMINE WHETHER THEY HAVE SPAWN PARAMETER VALUES THAT WILL OVERRIDE THE DEFAULT VALUES


                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then

                    .IsWWAgencyFilterCheckBox.IsChecked = False

                End If


                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then

                    .IsNotWWAgencyFilterCheckBox.IsChecked = False

                End If


                ' The client selector's display text is resolved while events are still
                ' suppressed, so setting it does not trigger its handlers.
                ClientIDFilterSelector_SetDisplayValue()

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' The check runs after events resume and hides the filter button whenever a filter
                ' value is out of its control's range.
                If _cfg.DataBinder.Filters_IsValid Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden

                End If

            End With

        End Sub

        ''' <summary>
        ''' Returns False at the first voucher number or date that lies outside its control's
        ''' MinValue..MaxValue, and True otherwise; empty filters always pass.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                ' The Nothing checks guard each comparison, so an empty voucher number or date is
                ' treated as valid instead of being compared.
                If .VoucherNoFilterTextBox.Value IsNot Nothing AndAlso .VoucherNoFilterTextBox.Value < .VoucherNoFilterTextBox.MinValue Then

                    Return False

                ElseIf .VoucherNoFilterTextBox.Value IsNot Nothing AndAlso .VoucherNoFilterTextBox.Value > .VoucherNoFilterTextBox.MaxValue Then

                    Return False

                ElseIf .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then

                    Return False

                ElseIf .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then

                    Return False

                ElseIf .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then

                    Return False

                ElseIf .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then

                    Return False

                Else

                    Return True

                End If

            End With

        End Function

        Public Sub ClientIDFilterSelector_SetDisplayValue()

            With _cfg.Fields

                ' The selector shows the client's name, looked up by ID, rather than the ID held
                ' in the fields.
                If .ClientID IsNot Nothing Then

                    Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(ClientID:=.ClientID)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim dt As DataTable = searchResult.Data


                    ' When the search finds no client for the ID, the display is cleared but
                    ' ClientID itself keeps its value.
                    If GeneralHelpers.IsNotEmpty(dt) Then

                        ' Only the first matching row's name is used.
                        .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString()

                    Else

                        .ClientIDFilterSelector.Value = Nothing

                    End If

                Else

                    .ClientIDFilterSelector.Value = Nothing

                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
