' Binds one supplier record to the details screen and writes it back through the data layer.
' RefreshControls calls LoadScreenData to put the supplier row in SCREENDATA.CacheItem, fills each
' lookup combo box and copies the row's columns onto the controls in the shared _cfg.Fields. The
' two grid refresh methods load the contacts and contact logs for the current SupplierID and merge
' in rows that failed on the last save, which ContactGrid_Save collects in the grid's ErrorData.
' Main_PreSave gates Main_Save, which sends the control values and stores the returned ID, and
' Delete removes the supplier. Failed loads throw ScreenDataException, while failed saves and
' deletes are logged unless they are validation failures, and shown to the user.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports Security = CloudStreet.WinForms.Security
Imports Silos = QUAVIRA.Common.DAL.Silos

Namespace Supplier.Details

''' <summary>
''' All state lives on the configuration passed in, so the methods share it through _cfg.Fields and
''' _cfg flags, with SCREENDATA and the grid data holders acting as caches.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Shared with the rest of the screen: its Fields holds the controls and keys (SupplierID,
    ''' MainAddressID, ClientID) that every method reads or writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after a full control refresh and after a successful main save, so True only means
    ''' the controls were changed since one of those points.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    ''' <summary>
    ''' Only stores the configuration; no data is loaded until RefreshControls runs.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    '=== refreshes the screen data cache item, using the data passed from the calling screen or that most recently returned from the API calls to update/delete
    ' the basic pre-requisite is that _cfg.fields.SupplierID has been set but any values held on the control should be ok
    Private Sub LoadScreenData()
        ' Needs SupplierID to be set for a lookup; with no ID the cached item is cleared, which is
        ' how a new, unsaved supplier is represented.
        With _cfg.Fields
            If .SupplierID IsNot Nothing Then
                ' The result carries its own Success flag and row count, so failures come back as
                ' data rather than as exceptions from this call.
                Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.Supplier.Get(.SupplierID)

                ' A failed call throws before the cache is touched, so SCREENDATA.CacheItem keeps
                ' its previous value when loading fails.
                If Not screenCacheItem.Success Then
                    Throw New Structures.ScreenDataException(screenCacheItem, False, False)
                ElseIf Not screenCacheItem.IsSingleRow Then
                    ' The same exception is raised with the second flag set when the call
                    ' succeeded but did not return exactly one row, such as an ID that no longer
                    ' exists.
                    Throw New Structures.ScreenDataException(screenCacheItem, True, False)
                End If

                ' Every later GetSingleValue call in RefreshControls reads from this item, so this
                ' assignment must come before the controls are filled.
                SCREENDATA.CacheItem = screenCacheItem
            Else
                ' Leaving Nothing here is safe only because each read in RefreshControls first
                ' checks that SupplierID is not Nothing.
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

    '=== sets the control's values, using the data passed from the calling screen or that most recently returned from the API calls to get/save/delete
    ' the basic pre-requisite is that _cfg.fields.SupplierID has been set but any values held on the control should be ok
    Public Sub RefreshControls()
        Const sSOURCE_METHOD As String = "RefreshControls"

        With _cfg.Fields
            ' Setting values on the controls below would otherwise fire their change events; the
            ' Finally block turns suppression off again even when a data call throws.
            WFSV.IsSuppressEvents = True
            Try


            ' if a new initialised, ensure the nullable values are set to their defaults (creating a copy if required for comparison later)
            If Not _cfg.IsInitialised Then
                ' On the first refresh every bound control and key is blanked, then SupplierID is
                ' put back from the spawn parameters, so a screen opened without an ID starts
                ' empty and one opened with an ID goes on to load it.
                .MainAddressID = Nothing
                .SupplierID = Nothing
                .AWRSCodeTextBox.Value = Nothing
                .BankAccountNoTextBox.Value = Nothing
                .BankAddressTextBox.Value = Nothing
                .BankNameTextBox.Value = Nothing
                .BankSortCodeTextBox.Value = Nothing
                .ClientID = Nothing
                .CurrencyIDComboBox.SelectedValue = Nothing
                .IsActiveCheckBox.IsChecked = False
                .NotesTextBox.Value = Nothing
                .OperationCountryIDComboBox.SelectedValue = Nothing
                .SageRefTextBox.Value = Nothing
                .SupplierNameTextBox.Value = Nothing
                .SupplierShortNameTextBox.Value = Nothing
                .SupplierTypeIDComboBox.SelectedValue = Nothing
                .VATCountryIDComboBox.SelectedValue = Nothing
                .VATNoTextBox.Value = Nothing

                .Address1TextBox.Value = Nothing
                .Address2TextBox.Value = Nothing
                .Address3TextBox.Value = Nothing
                .CountryTextBox.Value = Nothing
                .PostcodeTextBox.Value = Nothing
                ' After this block a later refresh keeps the current SupplierID, which Main_Save
                ' replaces with the new ID after a first save, so the next refresh loads the saved
                ' row.
                .TownTextBox.Value = Nothing

                ' the SupplierID should be the value passed at spawn: it only differs when a new (initialised) supplier has been saved

                .SupplierID = _cfg.SpawnParameters.SupplierID  ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If

            ' (re)load the screen values
            LoadScreenData()


            ' if aborting, exit
            If _cfg.IsAbortAndClose Then
                ' The early exit returns before the IsDirty reset at the end of the method, so the
                ' dirty flag keeps whatever value it had.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' assigned the values to the control
            If .SupplierID IsNot Nothing Then
                ' Each field is read with its own SupplierID check; a new supplier leaves the
                ' values that the first-refresh block blanked.
                .MainAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.MAINADDRESSID, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .AWRSCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.AWRSCODE, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .BankAccountNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.BANKACCOUNTNO, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .BankAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.BANKADDRESS, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .BankNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.BANKNAME, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .BankSortCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.BANKSORTCODE, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.CLIENTID, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            ' Runs after ClientID is read so the selector shows the name for the client just
            ' loaded, or blank when there is none.
            ClientIDSelector_SetDisplayValue() ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            ' Each combo box gets its list loaded and passed to Initialize before SelectedValue is
            ' set, so the stored ID can be matched against the items; the list is fetched again on
            ' every refresh, even for a new supplier.
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
            End If
            ' Initialize takes the table, the column used as the value and the column shown to the
            ' user, here the currency ID and its code.
            .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Silos.Currency.Fields.CURRENCYID, Silos.Currency.Fields.CURRENCYCODE)
            If .SupplierID IsNot Nothing Then
                .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.CURRENCYID, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Supplier.Fields.ISACTIVE, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            ' A new supplier on its first refresh starts as active; once initialised, an unsaved
            ' screen keeps whatever the user ticked.
            If .SupplierID Is Nothing Then
                If Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.NOTES, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            ' Operation country and VAT country both use the same region list call with the same
            ' arguments, but each result is stored in its own cache slot and bound to its own
            ' combo box.
            SCREENDATA.OperationCountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, 3) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            If Not SCREENDATA.OperationCountryIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.OperationCountryIDComboBox_CACHEITEM, False, False)
            End If
            .OperationCountryIDComboBox.Initialize(SCREENDATA.OperationCountryIDComboBox_CACHEITEM.Data, Silos.Region_SimpleList.Fields.REGIONID, Silos.Region_SimpleList.Fields.REGIONNAME)
            If .SupplierID IsNot Nothing Then
                .OperationCountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.OPERATIONCOUNTRYID, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .SageRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.SAGEREF, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                ' The supplier name also feeds GetScreenSubTitle, so the title follows this value.
                .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.SUPPLIERNAME, True)
            End If
            If .SupplierID IsNot Nothing Then
                .SupplierShortNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.SUPPLIERSHORTNAME, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            ' Unlike the other lookups, the supplier type list call takes no arguments.
            SCREENDATA.SupplierTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierType.Get() ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            If Not SCREENDATA.SupplierTypeIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.SupplierTypeIDComboBox_CACHEITEM, False, False)
            End If
            .SupplierTypeIDComboBox.Initialize(SCREENDATA.SupplierTypeIDComboBox_CACHEITEM.Data, Silos.SupplierType.Fields.SUPPLIERTYPEID, Silos.SupplierType.Fields.SUPPLIERTYPENAME)
            If .SupplierID IsNot Nothing Then
                .SupplierTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.SUPPLIERTYPEID, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            SCREENDATA.VATCountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, 3) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            If Not SCREENDATA.VATCountryIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.VATCountryIDComboBox_CACHEITEM, False, False)
            End If
            .VATCountryIDComboBox.Initialize(SCREENDATA.VATCountryIDComboBox_CACHEITEM.Data, Silos.Region_SimpleList.Fields.REGIONID, Silos.Region_SimpleList.Fields.REGIONNAME)
            If .SupplierID IsNot Nothing Then
                .VATCountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.VATCOUNTRYID, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                .VATNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.VATNO, True) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
            If .SupplierID IsNot Nothing Then
                ' Address fields come from the supplier row when there is a SupplierID; otherwise,
                ' if a MainAddressID is still held, they are read from the address record.
                .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.ADDRESS1, True)
            ElseIf .MainAddressID IsNot Nothing Then
                ' Each address field in this fallback makes its own address call, so filling the
                ' six address boxes this way makes six calls, and the result's Success is not
                ' checked before reading the value.
                .Address1TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
            End If
            If .SupplierID IsNot Nothing Then
                .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.ADDRESS2, True)
            ElseIf .MainAddressID IsNot Nothing Then
                .Address2TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
            End If
            If .SupplierID IsNot Nothing Then
                .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.ADDRESS3, True)
            ElseIf .MainAddressID IsNot Nothing Then
                .Address3TextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
            End If
            If .SupplierID IsNot Nothing Then
                .CountryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.COUNTRY, True)
            ElseIf .MainAddressID IsNot Nothing Then
                .CountryTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTRY, True)
            End If
            If .SupplierID IsNot Nothing Then
                .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.POSTCODE, True)
            ElseIf .MainAddressID IsNot Nothing Then
                .PostcodeTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
            End If
            If .SupplierID IsNot Nothing Then
                .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.TOWN, True)
            ElseIf .MainAddressID IsNot Nothing Then
                .TownTextBox.Value = RENNONOR.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
            End If


            Finally
            ' Runs on success, on the abort exit and when any fetch throws, so events are never
            ' left suppressed by this method.
            WFSV.IsSuppressEvents = False
            End Try
            ' Marks the freshly loaded values as the clean baseline; this line is reached only
            ' when the refresh did not throw or abort.
            Me.IsDirty = False

        End With

    End Sub

    '=== sets values for controls that do not require any data call or logic from the screen cache
    Public Sub SetControlInitialValues()
    End Sub

    '=== sets the DisplayValue property on the ClientIDSelector
    Public Sub ClientIDSelector_SetDisplayValue()
        ' Public so it can also be called outside RefreshControls to show the name for the current
        ' ClientID.
        With _cfg.Fields
            If .ClientID IsNot Nothing Then
                ' Searches clients by ID alone, with the other filters left empty or False, and
                ' takes the client name from the first row returned.
                Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                If Not searchResult.Success Then Throw New Structures.ScreenDataException(searchResult)
                Dim dt As DataTable = searchResult.Data  ' ### MODSTAMP: 10/9/2018 10:14:42 AM

                ' An ID that finds no rows leaves the selector blank rather than showing a stale
                ' name.
                If GeneralHelpers.IsNotEmpty(dt) Then
                    .ClientIDSelector.Value = dt.Rows(0).Field(Of String)(Silos.Client_Search.Fields.CLIENTNAME).ToString() ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                Else
                    .ClientIDSelector.Value = Nothing ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                End If
            Else
                .ClientIDSelector.Value = Nothing ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If
        End With

    End Sub

    '=== fetches the data from the API and refreshes the grid
    Public Sub Refresh_ContactGrid()
        Const sSOURCE_METHOD As String = "Refresh_ContactGrid"

        With _cfg.Fields
            ' Without a SupplierID there is nothing to list, so the grid is hidden instead of
            ' loaded.
            If .SupplierID IsNot Nothing Then

                ' first, call the API to get the data (store on the screen cache item - e,g, for exports)
                ContactGrid_DATA.CacheItem = RENNONOR.DataLayer.Contact.Get(Nothing, Nothing, False, .SupplierID)  ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                ' The grid's runtime permission is set to Allow only after the contacts load
                ' successfully; a failed load throws first.
                If Not ContactGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(ContactGrid_DATA.CacheItem, False, False)
                Else
                    .ContactGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Allow ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                End If


                ' the data is stored on the CacheItem, but this is only available if data was returned
                Dim dt As DataTable = ContactGrid_DATA.CacheItem.Data ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                ' Five working columns are added to the returned table, used to track validity,
                ' deletion, edits and row errors in the grid. Error rows are later copied into
                ' this table by ItemArray, which works only while the columns and their order
                ' match the table that ErrorData was cloned from.
                dt.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = True}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = False}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = False}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = False}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
                    .DefaultValue = ""}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM

                ' ErrorData holds rows that failed in the last ContactGrid_Save; merging them here
                ' keeps the user's edits and error text visible over the freshly loaded data.
                If .ContactGrid.ErrorData IsNot Nothing Then
                    Dim displayListMessages As List(Of String) = New List(Of String)
                    For Each errorRow As DataRow In .ContactGrid.ErrorData.Rows
                        ' The row's key decides the merge: a row with a ContactID is matched
                        ' against the reloaded data, and a row without one is a new contact that
                        ' was never saved.
                        Dim errorPKId As Integer? = errorRow.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName)
                        If errorPKId.HasValue Then
                            ' A match on ContactID replaces the whole reloaded row with the error
                            ' row's values, including its error flag and text.
                            Dim found = From row As DataRow In dt.Rows
                                        Where row.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName) = errorPKId
                                        Select row
                            If Not found.Any Then
                                Dim sError As String = errorRow.Field(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' For a key that is no longer in the reloaded data, the message
                                ' line holds the key and the error text from the first asterisk
                                ' on; for example, ContactID 42 gives "ContactID: 42", a new line
                                ' and that text.
                                displayListMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.ContactGrid_Columns.ContactID.ColumnName, errorPKId, vbNewLine,
                                                                      If(sError.Substring(sError.IndexOf("*")) + vbNewLine, "")))
                            Else
                                'replace
                                dt.Rows(dt.Rows.IndexOf(found(0))).ItemArray = errorRow.ItemArray

                            End If
                        Else

                            ' Unsaved new rows have no key to match, so they are added to the top
                            ' of the grid from their error copy.
                            Dim row As DataRow = dt.NewRow
                            row.ItemArray = errorRow.ItemArray
                            ' Inserting at position 0 puts the failed new rows above the loaded
                            ' contacts, so they show first in table order.
                            dt.Rows.InsertAt(row, 0)
                        End If
                    Next

                    ' Only rows whose key vanished are listed, in one message box after all error
                    ' rows are merged.
                    If displayListMessages.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                              vbNewLine + vbNewLine, vbNewLine + vbNewLine, String.Join(vbNewLine, displayListMessages.ToArray)), False)
                    End If


                    ' The count comparison tells whether any error row landed on the grid: for
                    ' example, 3 error rows with 1 missing gives 3 > 1 and the error button stays
                    ' editable, while 2 error rows with both missing gives 2 > 2, False, so the
                    ' button is hidden.
                    If .ContactGrid.ErrorData.Rows.Count > displayListMessages.Count Then 'errors remain on the grid so dont lock it
                        Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                    Else
                        Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                    End If
                    ' Merged error rows still hold unsaved edits, so the grid is marked dirty and
                    ' the next ContactGrid_Save sends them again.
                    .ContactGrid.IsDirty = True

                Else
                    Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                    ' With no error rows to merge, the reloaded data matches the data layer and
                    ' the grid starts clean.
                    .ContactGrid.IsDirty = False

                End If
                ' refresh the screen values
                .ContactGrid.ErrorData = Nothing ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                ' ErrorData is cleared before the grid is refreshed so the same errors are not
                ' merged twice on a later refresh.
                .ContactGrid.RefreshGrid(dt, Nothing)
                ' The grid is shown only on this success path; the design permission set here, or
                ' Hidden in the else branch, takes effect only when ApplyPermissionType runs at
                ' the end.
                .ContactGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Allow ' ### MODSTAMP: 10/9/2018 10:14:42 AM


            Else
                ' not displaying
                .ContactGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden ' ### MODSTAMP: 10/9/2018 10:14:42 AM

            End If


            ' apply the current design state
            .ContactGrid.ControlPermissions.ApplyPermissionType() ' ### MODSTAMP: 10/9/2018 10:14:42 AM

        End With
    End Sub

    '=== fetches the data from the API and refreshes the grid
    Public Sub Refresh_ContactLogGrid()
        Const sSOURCE_METHOD As String = "Refresh_ContactLogGrid"

        With _cfg.Fields
            ' Same flow as Refresh_ContactGrid, applied to contact logs keyed on ContactLogID; a
            ' change to one merge routine usually needs the same change in the other.
            If .SupplierID IsNot Nothing Then

                ' first, call the API to get the data (store on the screen cache item - e,g, for exports)
                ContactLogGrid_DATA.CacheItem = RENNONOR.DataLayer.ContactLog.Get(Nothing, Nothing, .SupplierID) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                ' The load result is checked before the table is used; on failure the exception
                ' leaves the grid's existing data and permissions in place.
                If Not ContactLogGrid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(ContactLogGrid_DATA.CacheItem, False, False)
                Else
                    .ContactLogGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Allow ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                End If


                ' the data is stored on the CacheItem, but this is only available if data was returned
                Dim dt As DataTable = ContactLogGrid_DATA.CacheItem.Data ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                ' The same five working columns are added so that ItemArray copies between
                ' ErrorData and the reloaded table line up column for column.
                dt.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = True}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = False}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = False}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
                    .DefaultValue = False}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                dt.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
                    .DefaultValue = ""}) ' ### MODSTAMP: 10/9/2018 10:14:42 AM

                ' Error rows are merged by ContactLogID here; nothing in this class fills
                ' ContactLogGrid.ErrorData, so rows get there only from other code.
                If .ContactLogGrid.ErrorData IsNot Nothing Then
                    Dim displayListMessages As List(Of String) = New List(Of String)
                    For Each errorRow As DataRow In .ContactLogGrid.ErrorData.Rows
                        Dim errorPKId As Integer? = errorRow.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName)
                        If errorPKId.HasValue Then
                            Dim found = From row As DataRow In dt.Rows
                                        Where row.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName) = errorPKId
                                        Select row
                            If Not found.Any Then
                                Dim sError As String = errorRow.Field(Of String)(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                displayListMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.ContactLogGrid_Columns.ContactLogID.ColumnName, errorPKId, vbNewLine,
                                                                      If(sError.Substring(sError.IndexOf("*")) + vbNewLine, "")))
                            Else
                                'replace
                                dt.Rows(dt.Rows.IndexOf(found(0))).ItemArray = errorRow.ItemArray

                            End If
                        Else

                            Dim row As DataRow = dt.NewRow
                            row.ItemArray = errorRow.ItemArray
                            dt.Rows.InsertAt(row, 0)
                        End If
                    Next

                    If displayListMessages.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                                              vbNewLine + vbNewLine, vbNewLine + vbNewLine, String.Join(vbNewLine, displayListMessages.ToArray)), False)
                    End If


                    ' The same count test as the contact grid: the error button stays editable
                    ' only when at least one error row was placed on the grid.
                    If .ContactLogGrid.ErrorData.Rows.Count > displayListMessages.Count Then 'errors remain on the grid so dont lock it
                        Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Editable ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                    Else
                        Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                    End If
                    .ContactLogGrid.IsDirty = True

                Else
                    Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                    .ContactLogGrid.IsDirty = False

                End If
                ' refresh the screen values
                .ContactLogGrid.ErrorData = Nothing ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                .ContactLogGrid.RefreshGrid(dt, Nothing)
                .ContactLogGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Allow ' ### MODSTAMP: 10/9/2018 10:14:42 AM


            Else
                ' not displaying
                .ContactLogGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden ' ### MODSTAMP: 10/9/2018 10:14:42 AM

            End If


            ' apply the current design state
            .ContactLogGrid.ControlPermissions.ApplyPermissionType() ' ### MODSTAMP: 10/9/2018 10:14:42 AM

        End With
    End Sub

    '=== returns a string to be appended to the screen title, using fields from the current instance
    Public Function GetScreenSubTitle() As String
        ' The subtitle is whatever is in the name box right now, so it can show unsaved edits or
        ' be empty for a new supplier.
        Return _cfg.Fields.SupplierNameTextBox.Value
    End Function

    '=== returns a boolean indicating if the save operation should continue, checking any "business logic" (e.g. validation conditions)
    Public Function Main_PreSave() As Boolean
        Const sSOURCE_METHOD As String = "Main_PreSave"

        With _cfg.Fields
            ' Validation messages would be added to this list; the save goes ahead only when it is
            ' empty.
            Dim displayListMessages As List(Of String) = New List(Of String)


            If displayListMessages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, displayListMessages), False) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            End If

            ' Returns True when no message was collected; when messages exist they are shown
            ' together, one per line, before False is returned.
            Return displayListMessages.Count = 0
        End With
    End Function

    '=== calls the API to save the data and returns a boolean to indicate success/failure
    ' N.B. param types, null allowed's, etc are all defined in the spec
    Public Function Main_Save() As Boolean
        Dim result As ProcResult

        With _cfg.Fields
            ' The arguments follow the data-layer Save signature in order; the address text boxes
            ' are not sent, only MainAddressID. A Nothing SupplierID is passed through unchanged
            ' for a new supplier.
            result = RENNONOR.DataLayer.Supplier.Save(.BankAccountNoTextBox.Value,
                                                  .BankAddressTextBox.Value,
                                                  .BankNameTextBox.Value,
                                                  .BankSortCodeTextBox.Value,
                                                  .ClientID,
                                                  .CurrencyIDComboBox.SelectedValue,
                                                  .IsActiveCheckBox.IsChecked.Value, ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                                                  .MainAddressID,
                                                  .NotesTextBox.Value,
                                                  .OperationCountryIDComboBox.SelectedValue,
                                                  .SupplierID,
                                                  .SupplierNameTextBox.Value,
                                                  .SupplierShortNameTextBox.Value,
                                                  .SupplierTypeIDComboBox.SelectedValue,
                                                  .VATCountryIDComboBox.SelectedValue,
                                                  .VATNoTextBox.Value,
                                                  .AWRSCodeTextBox.Value) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
            ' On success the screen takes the returned ID and clears its dirty flag; on failure
            ' SupplierID and IsDirty keep their values so the user can correct and retry.
            If result.Success Then
                ' For a first save this is what moves the screen from a new supplier to an
                ' existing one, so later refreshes, grid loads and deletes use the new key.
                .SupplierID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' log the issue
                If result.IsNotValidation Then
                    ' Validation failures are only shown to the user; other failures are also
                    ' logged before the message appears.
                    MainForm.LogScreenProcResultError(result)
                End If
                ' show the message and return false
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If
        End With

        ' set the timestamp concurrency flag - the calling method will handle accordingly
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        ' HasRowVersionValidation is copied onto _cfg before this return whether or not the save
        ' succeeded, leaving the caller to handle a row-version conflict.
        Return result.Success
    End Function

    '=== calls the API to save the data and aggregates the results for each item
    Public Function ContactGrid_Save() As Boolean
        Const sSOURCE_METHOD As String = "ContactGrid_Save"

        With _cfg.Fields
            ' if SOME of the data has been modified, pass the modified rows to the API
            If .ContactGrid.IsDirty Then
                ' Counts are reset only when there is something to save; a clean grid returns
                ' IsSuccess from whatever counts it already holds.
                .ContactGrid.ResetCounts()
                ' Selects rows marked as changed and not marked deleted, so deleted rows are never
                ' sent to the contact Save call by this method.
                Dim changedRows As IEnumerable(Of DataRow) = .ContactGrid.Data.
                                                             AsEnumerable.
                                                             Where(Function(changedRow)
                                                                       Return changedRow.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName) And changedRow.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName) = False
                                                                   End Function).
                                                             Select(Function(changedRow)
                                                                        Return changedRow
                                                                    End Function)

                For Each row As DataRow In changedRows
                    ' Each row is saved on its own, so one failure does not stop the others;
                    ' nullable Boolean columns fall back to False through GetValueOrDefault.
                    Dim result As ProcResult = RENNONOR.DataLayer.Contact.Save(row.Field(Of Integer?)(Silos.Contact.Fields.CLIENTID),
                                                                           row.Field(Of Integer?)(Silos.Contact.Fields.CONTACTID),
                                                                           row.Field(Of String)(Silos.Contact.Fields.EMAILADDRESS),
                                                                           row.Field(Of String)(Silos.Contact.Fields.FIRSTNAME),
                                                                           row.Field(Of String)(Silos.Contact.Fields.HOMEPHONE),
                                                                           row.Field(Of Boolean?)(Silos.Contact.Fields.ISACTIVE).GetValueOrDefault(),
                                                                           row.Field(Of Boolean?)(Silos.Contact.Fields.ISINVOICECONTACT).GetValueOrDefault(),
                                                                           row.Field(Of Boolean?)(Silos.Contact.Fields.ISKEYCONTACT).GetValueOrDefault(),
                                                                           row.Field(Of Boolean?)(Silos.Contact.Fields.ISPOCONTACT).GetValueOrDefault(),
                                                                           row.Field(Of String)(Silos.Contact.Fields.LASTNAME),
                                                                           row.Field(Of String)(Silos.Contact.Fields.MOBILEPHONE),
                                                                           row.Field(Of String)(Silos.Contact.Fields.NOTES),
                                                                           row.Field(Of String)(Silos.Contact.Fields.OFFICEPHONE),
                                                                           row.Field(Of String)(Silos.Contact.Fields.POSITION),
                                                                           row.Field(Of Integer?)(Silos.Contact.Fields.SUPPLIERID),
                                                                           row.Field(Of Integer?)(Silos.Contact.Fields.TITLEID),
                                                                           row.Field(Of Boolean?)(Silos.Contact.Fields.ISSTATEMENTCONTACT).GetValueOrDefault()) ' ### MODSTAMP: 10/9/2018 10:14:42 AM


                    ' A failing row gets the user message and error flag written onto it before
                    ' being copied into ErrorData, so the copy carries the error into the next
                    ' grid refresh.
                    If Not result.Success Then
                        ' log the issue
                        If result.IsNotValidation Then
                            MainForm.LogScreenProcResultError(result)
                        End If
                        ' store the message
                        row.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                        row.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' ErrorData is created on the first failure with the grid data's column
                        ' layout, which keeps it compatible with the ItemArray merge in
                        ' Refresh_ContactGrid.
                        If .ContactGrid.ErrorData Is Nothing Then .ContactGrid.ErrorData = .ContactGrid.Data.Clone
                        ' ImportRow adds a copy of the row to ErrorData, and the row also stays in
                        ' the grid's data.
                        .ContactGrid.ErrorData.ImportRow(row) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
                        ' increment errors
                        .ContactGrid.ErrorCount += 1
                    Else
                        ' Each row counts once, as either a success or an error, so after the loop
                        ' the two counts add up to the number of rows sent.
                        .ContactGrid.SuccessCount += 1
                    End If
                Next

            End If


            'return true if theres no grid errors
            Return .ContactGrid.IsSuccess

        End With
    End Function

    '=== calls the API to delete the data and returns a boolean to indicate success/failure
    Public Function Delete() As Boolean
        Const sSOURCE_METHOD As String = "Delete"

        ' call the API
        Dim result As ProcResult = RENNONOR.DataLayer.Supplier.Delete(_cfg.Fields.SupplierID) ' ### MODSTAMP: 10/9/2018 10:14:42 AM
        ' Delete uses whatever SupplierID the screen holds; the ID is not cleared here after a
        ' successful delete.
        If result.Success Then
            Return True
        Else
            ' log the issue
            If result.IsNotValidation Then
                ' As in Main_Save, only failures that are not validation failures are logged
                ' before the message is shown.
                MainForm.LogScreenProcResultError(result)
            End If
            ' show the message and return false
            MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            ' False tells the caller the supplier is still in place, after the user has seen the
            ' data layer's message.
            Return False
        End If

    End Function

End Class

End Namespace
