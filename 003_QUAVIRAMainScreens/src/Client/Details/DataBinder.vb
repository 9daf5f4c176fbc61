Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports Silos = QUAVIRA.Common.DAL.Silos

Namespace Client.Details
''' <summary>
''' This class binds the client details screen to the data layer. It fills the controls and pick
''' lists from one client row, rebuilds the address, contact and contact log grids, and merges back
''' rows that failed a save. It also checks values before saving, saves the client and changed
''' contacts, and deletes the client. Screen state lives in _cfg.Fields, and loaded data lives in
''' the SCREENDATA and grid data holders.
''' </summary>
Public Class DataBinder

#Region "Declarations"
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' IsDirty is cleared after a load and after a successful client save.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#End Region

#Region "New"
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        IsDirty = False

    End Sub
#End Region

#Region "Screen Level - Load, Display, Save Functions"
    ''' <summary>
    ''' This loads the single client row for ClientID. A failed Get, or a Get that returns anything
    ''' other than one row, throws ScreenDataException.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            '#5A: We are loading one row, so we just call Get.
            If .ClientID.HasValue Then
                Dim item As CacheItem = RENNONOR.DataLayer.Client.Get(.ClientID)
                If Not item.Success Then Throw New ScreenDataException(item)
                'An error is thrown if the specific Get returns anything other than one row.
                If Not item.IsSingleRow Then Throw New ScreenDataException(item, True)
                SCREENDATA.CACHEITEM = item
            Else
                ' With no ClientID, the cache is cleared so no row from an earlier client stays in
                ' it.
                SCREENDATA.CACHEITEM = Nothing
            End If

        End With
    End Sub

    ''' <summary>
    ''' This fills every control with change events suppressed, so setting values does not act as
    ''' user edits. It resets suppression on both exits shown here. The account manager and delivery
    ''' method lists are loaded with a flag telling whether the client is new, so their contents can
    ''' differ between new and existing clients. Each saved id is selected only after its combo is
    ''' initialised, because a value with no matching item cannot be selected.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            '#6A: Screen Defaults
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .IsAnonymous = False
                .ClientBalanceTextBox.Value = Nothing
                .ClientNameTextBox.Value = Nothing
                .ClientPriceGroupIDComboBox.SelectedValue = Nothing
                .ClientShortNameTextBox.Value = Nothing
                .ClientTypeIDComboBox.SelectedValue = Nothing
                .IsActiveCheckBox.IsChecked = False
                .IsWooCommerceCheckBox.IsChecked = False
                .IsWooCommerceGuestCheckBox.IsChecked = False
                .IsWWAgencyCheckBox.IsChecked = False
                .KeyContactEmailTextBox.Value = Nothing
                .KeyContactNameTextBox.Value = Nothing
                .KeyContactPhoneTextBox.Value = Nothing
                .MainPhoneTextBox.Value = Nothing
                .AccountManagerUIDComboBox.SelectedValue = Nothing
                .CreditDaysTextBox.Value = Nothing
                .CreditDaysGraceTextBox.Value = Nothing
                .CreditFromTypeIDComboBox.SelectedValue = Nothing
                .CreditLimitTextBox.Value = Nothing
                .CreditLimitGraceTextBox.Value = Nothing
                .DefaultDeliveryMethodIDComboBox.SelectedValue = Nothing
                .DefaultMarginTextBox.Value = Nothing
                .DeliveryDayOfWeekIDComboBox.SelectedValue = Nothing
                .DirectDebitScheduleTypeIDComboBox.SelectedValue = Nothing
                .DiscPercentTextBox.Value = Nothing
                .IsAllowedSalesCheckBox.IsChecked = False
                .IsSentStatementsCheckBox.IsChecked = False
                .NotesTextBox.Value = Nothing
                .PickListAndDispatchNotesTextBox.Value = Nothing
                .SageRefTextBox.Value = Nothing
                .VATNoTextBox.Value = Nothing

                ' The ClientID is set only after the clear, so the spawn value is the one used. A
                ' Nothing spawn ClientID opens the screen for a new client.
                .ClientID = _cfg.SpawnParameters.ClientID

            End If

            ' This must run after ClientID is settled, because it loads the row by that id. It
            ' also sets CACHEITEM to Nothing for a new client.
            LoadScreenData()

            ' On abort, events are switched back on before leaving, so the screen is not left with
            ' events suppressed.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Every read from CACHEITEM is guarded by ClientID, because CACHEITEM is Nothing for a
            ' new client.
            If .ClientID IsNot Nothing Then .IsAnonymous = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISANONYMOUS, True)

            If .ClientID IsNot Nothing Then .ClientBalanceTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.Client.Fields.CLIENTBALANCE, True)

            If .ClientID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.CLIENTNAME, True)

            '#2C: We load all the data required for the combo
            SCREENDATA.CLIENTPRICEGROUPIDCOMBOBOX_CACHEITEM = RENNONOR.DataLayer.ClientPriceGroup.Get(Nothing, Nothing)

            '#3C: Then we check that the DAL returned no errors.
            If Not SCREENDATA.CLIENTPRICEGROUPIDCOMBOBOX_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CLIENTPRICEGROUPIDCOMBOBOX_CACHEITEM)


            '#4C: We can now initialise the combo box.
            '     You must do this BEFORE setting the saved id otherwise it will not have an item available to select.
            .ClientPriceGroupIDComboBox.Initialize(SCREENDATA.CLIENTPRICEGROUPIDCOMBOBOX_CACHEITEM.Data, Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME)

            '#5C: Select the saved id.
            If .ClientID IsNot Nothing Then .ClientPriceGroupIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.CLIENTPRICEGROUPID, True)

            If .ClientID IsNot Nothing Then .ClientShortNameTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.CLIENTSHORTNAME, True)

            '#2C: We load all the data required for the combo
            SCREENDATA.CLIENTTYPEIDCOMBOBOX_CACHEITEM = RENNONOR.DataLayer.ClientType.Get(Nothing)

            '#3C: Then we check that the DAL returned no errors.
            If Not SCREENDATA.CLIENTTYPEIDCOMBOBOX_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CLIENTTYPEIDCOMBOBOX_CACHEITEM)


            '#4C: We can now initialise the combo box.
            '     You must do this BEFORE setting the saved id otherwise it will not have an item available to select.
            .ClientTypeIDComboBox.Initialize(SCREENDATA.CLIENTTYPEIDCOMBOBOX_CACHEITEM.Data, Silos.ClientType.Fields.CLIENTTYPEID, Silos.ClientType.Fields.CLIENTTYPENAME)

            '#5C: Select the saved id.
            If .ClientID IsNot Nothing Then .ClientTypeIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.CLIENTTYPEID, True)

            If .ClientID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISACTIVE, True)
            ' New-client defaults apply only on first load and only when there is no ClientID. On
            ' a refresh, the values already in the controls are kept.
            If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True

            If .ClientID IsNot Nothing Then .IsWooCommerceCheckBox.IsChecked = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISWOOCOMMERCE, True)
            If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsWooCommerceCheckBox.IsChecked = False

            If .ClientID IsNot Nothing Then .IsWooCommerceGuestCheckBox.IsChecked = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISWOOCOMMERCEGUEST, True)
            If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsWooCommerceGuestCheckBox.IsChecked = False

            If .ClientID IsNot Nothing Then .IsWWAgencyCheckBox.IsChecked = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISWWAGENCY, True)

            If .ClientID IsNot Nothing Then .KeyContactEmailTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.KEYCONTACTEMAIL, True)

            If .ClientID IsNot Nothing Then .KeyContactNameTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.KEYCONTACTNAME, True)

            If .ClientID IsNot Nothing Then .KeyContactPhoneTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.KEYCONTACTPHONE, True)

            If .ClientID IsNot Nothing Then .MainPhoneTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.MAINPHONE, True)

            '#2C: We load all the data required for the combo
            SCREENDATA.ACCOUNTMANAGERUIDCOMBOBOX_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True, .ClientID Is Nothing)

            '#3C: Then we check that the DAL returned no errors.
            If Not SCREENDATA.ACCOUNTMANAGERUIDCOMBOBOX_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ACCOUNTMANAGERUIDCOMBOBOX_CACHEITEM)


            '#4C: We can now initialise the combo box.
            '     You must do this BEFORE setting the saved id otherwise it will not have an item available to select.
            .AccountManagerUIDComboBox.Initialize(SCREENDATA.ACCOUNTMANAGERUIDCOMBOBOX_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

            '#5C: Select the saved id.
            If .ClientID IsNot Nothing Then .AccountManagerUIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.ACCOUNTMANAGERUID, True)

            If .ClientID IsNot Nothing Then .CreditDaysTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.CREDITDAYS, True)

            If .ClientID IsNot Nothing Then .CreditDaysGraceTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.CREDITDAYSGRACE, True)

            '#2C: We load all the data required for the combo
            SCREENDATA.CREDITFROMTYPEIDCOMBOBOX_CACHEITEM = RENNONOR.DataLayer.CreditFromType.Get()

            '#3C: Then we check that the DAL returned no errors.
            If Not SCREENDATA.CREDITFROMTYPEIDCOMBOBOX_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CREDITFROMTYPEIDCOMBOBOX_CACHEITEM)


            '#4C: We can now initialise the combo box.
            '     You must do this BEFORE setting the saved id otherwise it will not have an item available to select.
            .CreditFromTypeIDComboBox.Initialize(SCREENDATA.CREDITFROMTYPEIDCOMBOBOX_CACHEITEM.Data, Silos.CreditFromType.Fields.CREDITFROMTYPEID, Silos.CreditFromType.Fields.CREDITFROMTYPENAME)

            '#5C: Select the saved id.
            If .ClientID IsNot Nothing Then .CreditFromTypeIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.CREDITFROMTYPEID, True)

            If .ClientID IsNot Nothing Then .CreditLimitTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.Client.Fields.CREDITLIMIT, True)

            If .ClientID IsNot Nothing Then .CreditLimitGraceTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.Client.Fields.CREDITLIMITGRACE, True)

            '#2C: We load all the data required for the combo
            SCREENDATA.DEFAULTDELIVERYMETHODIDCOMBOBOX_CACHEITEM = RENNONOR.DataLayer.DeliveryMethod_List.Get(.ClientID Is Nothing)

            '#3C: Then we check that the DAL returned no errors.
            If Not SCREENDATA.DEFAULTDELIVERYMETHODIDCOMBOBOX_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DEFAULTDELIVERYMETHODIDCOMBOBOX_CACHEITEM)


            '#4C: We can now initialise the combo box.
            '     You must do this BEFORE setting the saved id otherwise it will not have an item available to select.
            .DefaultDeliveryMethodIDComboBox.Initialize(SCREENDATA.DEFAULTDELIVERYMETHODIDCOMBOBOX_CACHEITEM.Data, Silos.DeliveryMethod_List.Fields.DELIVERYMETHODID, Silos.DeliveryMethod_List.Fields.DELIVERYMETHODNAME)

            '#5C: Select the saved id.
            If .ClientID IsNot Nothing Then .DefaultDeliveryMethodIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.DEFAULTDELIVERYMETHODID, True)

            If .ClientID IsNot Nothing Then .DefaultMarginTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.Client.Fields.DEFAULTMARGIN, True)

            '#2C: We load all the data required for the combo
            SCREENDATA.DELIVERYDAYOFWEEKIDCOMBOBOX_CACHEITEM = RENNONOR.DataLayer.DayOfWeek.Get()

            '#3C: Then we check that the DAL returned no errors.
            If Not SCREENDATA.DELIVERYDAYOFWEEKIDCOMBOBOX_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DELIVERYDAYOFWEEKIDCOMBOBOX_CACHEITEM)


            '#4C: We can now initialise the combo box.
            '     You must do this BEFORE setting the saved id otherwise it will not have an item available to select.
            .DeliveryDayOfWeekIDComboBox.Initialize(SCREENDATA.DELIVERYDAYOFWEEKIDCOMBOBOX_CACHEITEM.Data, Silos.DayOfWeek.Fields.DAYOFWEEKID, Silos.DayOfWeek.Fields.DAYOFWEEKNAME)

            '#5C: Select the saved id.
            If .ClientID IsNot Nothing Then .DeliveryDayOfWeekIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.DELIVERYDAYOFWEEKID, True)

            '#2C: We load all the data required for the combo
            SCREENDATA.DIRECTDEBITSCHEDULETYPEIDCOMBOBOX_CACHEITEM = RENNONOR.DataLayer.DirectDebitScheduleType.Get(False, True)

            '#3C: Then we check that the DAL returned no errors.
            If Not SCREENDATA.DIRECTDEBITSCHEDULETYPEIDCOMBOBOX_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DIRECTDEBITSCHEDULETYPEIDCOMBOBOX_CACHEITEM)


            '#4C: We can now initialise the combo box.
            '     You must do this BEFORE setting the saved id otherwise it will not have an item available to select.
            .DirectDebitScheduleTypeIDComboBox.Initialize(SCREENDATA.DIRECTDEBITSCHEDULETYPEIDCOMBOBOX_CACHEITEM.Data, Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPEID, Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPENAME)

            '#5C: Select the saved id.
            If .ClientID IsNot Nothing Then .DirectDebitScheduleTypeIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Integer))(Silos.Client.Fields.DIRECTDEBITSCHEDULETYPEID, True)
            ' This is the new-client default schedule type. It is set after the combo is
            ' initialised so the id can be selected, and only on first load of a client with no
            ' ClientID.
            If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then .DirectDebitScheduleTypeIDComboBox.SelectedValue = 5

            If .ClientID IsNot Nothing Then .DiscPercentTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.Client.Fields.DISCPERCENT, True)

            If .ClientID IsNot Nothing Then .IsAllowedSalesCheckBox.IsChecked = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISALLOWEDSALES, True)
            If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsAllowedSalesCheckBox.IsChecked = True

            If .ClientID IsNot Nothing Then .IsSentStatementsCheckBox.IsChecked = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISSENTSTATEMENTS, True)
            If .ClientID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsSentStatementsCheckBox.IsChecked = True

            If .ClientID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.NOTES, True)

            If .ClientID IsNot Nothing Then .PickListAndDispatchNotesTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.PICKLISTANDDISPATCHNOTES, True)

            If .ClientID IsNot Nothing Then .SageRefTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.SAGEREF, True)

            If .ClientID IsNot Nothing Then .VATNoTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(Silos.Client.Fields.VATNO, True)

            Finally
            ' Events are switched back on before IsDirty is cleared.
            WFSV.IsSuppressEvents = False
            End Try

            ' Filling the controls does not count as a change, so a freshly loaded screen is not
            ' dirty.
            IsDirty = False


        End With
    End Sub

    Public Sub SetControlInitialValues()


    End Sub

#End Region


#Region "Grid Level Functions - AddressGrid, ContactGrid & ContactLogGrid"

#Region "AddressGrid Functions"

    ''' <summary>
    ''' This needs a ClientID; for a new client the grid is hidden. The grid is rebuilt from a fresh
    ''' Get, then error rows from the last save are merged in. ErrorData is then cleared, so the
    ''' errors are shown once and a second refresh without a save shows none.
    ''' </summary>
    Public Sub Refresh_AddressGrid()
        With _cfg.Fields

            '#1B: We must make sure that the key to retrieve the grid data has been assigned a value before we try and load the data for the grid.
            If .ClientID IsNot Nothing Then
                '#2B: Call the DAL function to get the grid data.
                ADDRESSGRID_DATA.CACHEITEM = RENNONOR.DataLayer.Address_List.Get(.ClientID)

                '#3B: Then we check that the DAL returned no errors.
                If Not ADDRESSGRID_DATA.CACHEITEM.Success Then Throw New ScreenDataException(ADDRESSGRID_DATA.CACHEITEM)

                '#4B: Set the grid to be enabled at runtime (only if we are proceed past the previous checks)
                .AddressGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                '#5B: The data for a grid comes back as a datatable.
                '     The following code sets some defaults values for columns that are not saved in the database.
                '     The grid can then use these columns to store meta data about the row.
                With ADDRESSGRID_DATA.CACHEITEM.Data
                    ' These five meta columns are added to each new table from the DAL, so each
                    ' refresh adds them once. They must be added before the error rows are merged
                    ' below, because those rows carry the same columns and are copied by position.
                    .Columns.Add(New DataColumn(Fields.AddressGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.AddressGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.AddressGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.AddressGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.AddressGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                '#6B: If the grid is being loaded for the first time or as a result of the (+) screen refresh button being pressed,
                '     then we will not have any error data to display (ie. error data in the property on the grid)
                '     However, if the user has just clicked a save button, the DAL will have returned ErrorData on any rows with errors during the save.
                '     We will need to place the ErrorData back into the grid so the user can view the rows with errors and try and fix the problems with the data. 
                If .AddressGrid.ErrorData IsNot Nothing Then

                    'Use a list to record any ids where the related primary key column(s) of the row that needs to be updated is not found in the grid data
                    'This should be very rare - meaning the user/another user updated/deleted the related row during a Get after a save process.
                    Dim notFoundList As New List(Of String)

                    ' Each error row does one of three things. It overwrites the loaded row with
                    ' the same id, is listed as not found, or, when it has no id, is inserted at
                    ' the top.
                    For Each errorRow As DataRow In .AddressGrid.ErrorData.Rows

                        '#7B: Firstly we deterime if the related row already exists in the loaded grid data.
                        Dim iAddressID As System.Nullable(Of Integer) = errorRow.Field(Of System.Nullable(Of Integer))(Fields.AddressGrid_Columns.AddressID.ColumnName)
                        If iAddressID IsNot Nothing Then
                            ' Rows are matched on AddressID only. A loaded row with a null
                            ' AddressID gives Nothing from the comparison, which the Where treats
                            ' as no match.
                            Dim rows = From row As DataRow In ADDRESSGRID_DATA.CACHEITEM.Data.Rows Where row.Field(Of System.Nullable(Of Integer))(Fields.AddressGrid_Columns.AddressID.ColumnName) = iAddressID Select row

                            If rows.Any = False Then
                                'The related row cannot be found in the datatable returned by the Get of the DAL.
                                'This means that another user has updated/deleted the row since the user attempted to 'save' it during a prior save process.
                                'We will not show it on the grid, but we will record the id for error reporting.
                                Dim errorText As String = errorRow.Field(Of String)(Fields.AddressGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each entry is the id column name and value on one line, then the
                                ' stored error text from its first "*" onward. For id 12 and the
                                ' text "Save failed * Name is required", the entry is "AddressID:
                                ' 12", a new line, then "* Name is required".
                                notFoundList.Add(Fields.AddressGrid_Columns.AddressID.ColumnName & ": " & iAddressID & vbCrLf & errorText.Substring(errorText.IndexOf("*")) & vbCrLf & "")
                            Else
                                'The related row can be found in the datatable returned by the Get of the DAL.
                                'We will simply update the loaded row (from the DAL) with the data from the error row
                                'The error text will then appear on the grid on the correct row (and can be used by further 'save' processes)
                                ADDRESSGRID_DATA.CACHEITEM.Data.Rows(ADDRESSGRID_DATA.CACHEITEM.Data.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
                            End If

                        Else
                            'We have a new row (has no id yet) that was unsuccessfully saved previously, so it is guaranteed not to be in the table returned from the DAL
                            'So we add the row to the top of the grid data so the user can see the error messages.
                            Dim row As DataRow = ADDRESSGRID_DATA.CACHEITEM.Data.NewRow
                            ' A row with a null id cannot match a loaded row, so it is copied
                            ' whole as a new row. Inserting each one at index 0 reverses their
                            ' order: error rows A then B end up with B first and A second, both
                            ' above the loaded rows.
                            row.ItemArray = errorRow.ItemArray
                            ADDRESSGRID_DATA.CACHEITEM.Data.Rows.InsertAt(row, 0)
                        End If

                    Next

                    If notFoundList.Count > 0 Then
                        ' One message lists all unmatched rows after the loop, rather than one
                        ' message per row.
                        MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, notFoundList.ToArray), False)
                    End If

                    ' The error button stays visible but disabled when at least one error row
                    ' reached the grid, and is hidden when every error row went unmatched. For
                    ' example, 3 error rows with 1 not found gives Disabled, and 3 with 3 not
                    ' found gives Hidden.
                    If .AddressGrid.ErrorData.Rows.Count > notFoundList.Count Then
                        Fields.AddressGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.AddressGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Set dirty because the data loaded from the save process had errors that must be saved/fixed.
                    .AddressGrid.IsDirty = True

                Else
                    'There is no error data, so the 'Error' button is hidden.
                    Fields.AddressGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    'Set dirty to false because the data loaded from the Get process has no errors that must be saved/fixed.
                    .AddressGrid.IsDirty = False

                End If

                '#8B: The Grid has a property called ErrorData, which needs to be set to nothing everytime we do a Get (ie fill the grid)
                .AddressGrid.ErrorData = Nothing

                '#9B: Fill the grid.
                .AddressGrid.RefreshGrid(ADDRESSGRID_DATA.CACHEITEM.Data)

                '#10B: Enable the controls on the grid.
                .AddressGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            Else
                'If no id is present (a new record), then disable the controls on the grid 
                .AddressGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            End If

            ' This applies whichever design permission was set above, Hidden for a new client or
            ' Enabled after a load.
            .AddressGrid.ControlPermissions.ApplyPermissionType()

        End With
    End Sub


#End Region

#Region "ContactGrid Functions"

    ''' <summary>
    ''' This works the same way as Refresh_AddressGrid, but is keyed on ContactID and filtered by
    ''' the active checkbox. The filter's IsChecked.Value needs a checked state, and
    ''' RefreshTabFilters_ContactTab gives it True the first time the tab is used.
    ''' </summary>
    Public Sub Refresh_ContactGrid()
        With _cfg.Fields

            '#1B: We must make sure that the key to retrieve the grid data has been assigned a value before we try and load the data for the grid.
            If .ClientID IsNot Nothing Then
                '#2B: Call the DAL function to get the grid data.
                CONTACTGRID_DATA.CACHEITEM = RENNONOR.DataLayer.Contact.Get(.ClientID, Nothing, .Contact_IsActiveFilterCheckBox.IsChecked.Value)

                '#3B: Then we check that the DAL returned no errors.
                If Not CONTACTGRID_DATA.CACHEITEM.Success Then Throw New ScreenDataException(CONTACTGRID_DATA.CACHEITEM)

                '#4B: Set the grid to be enabled at runtime (only if we are proceed past the previous checks)
                .ContactGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                '#5B: The data for a grid comes back as a datatable.
                '     The following code sets some defaults values for columns that are not saved in the database.
                '     The grid can then use these columns to store meta data about the row.
                With CONTACTGRID_DATA.CACHEITEM.Data
                    .Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                '#6B: If the grid is being loaded for the first time or as a result of the (+) screen refresh button being pressed,
                '     then we will not have any error data to display (ie. error data in the property on the grid)
                '     However, if the user has just clicked a save button, the DAL will have returned ErrorData on any rows with errors during the save.
                '     We will need to place the ErrorData back into the grid so the user can view the rows with errors and try and fix the problems with the data. 
                If .ContactGrid.ErrorData IsNot Nothing Then

                    'Use a list to record any ids where the related primary key column(s) of the row that needs to be updated is not found in the grid data
                    'This should be very rare - meaning the user/another user updated/deleted the related row during a Get after a save process.
                    Dim notFoundList As New List(Of String)

                    For Each errorRow As DataRow In .ContactGrid.ErrorData.Rows

                        '#7B: Firstly we deterime if the related row already exists in the loaded grid data.
                        Dim iContactID As System.Nullable(Of Integer) = errorRow.Field(Of System.Nullable(Of Integer))(Fields.ContactGrid_Columns.ContactID.ColumnName)
                        If iContactID IsNot Nothing Then
                            ' Rows are matched on ContactID only, and a loaded row with a null id
                            ' never matches.
                            Dim rows = From row As DataRow In CONTACTGRID_DATA.CACHEITEM.Data.Rows Where row.Field(Of System.Nullable(Of Integer))(Fields.ContactGrid_Columns.ContactID.ColumnName) = iContactID Select row

                            If rows.Any = False Then
                                'The related row cannot be found in the datatable returned by the Get of the DAL.
                                'This means that another user has updated/deleted the row since the user attempted to 'save' it during a prior save process.
                                'We will not show it on the grid, but we will record the id for error reporting.
                                Dim errorText As String = errorRow.Field(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The entry format is the same as for addresses, for example
                                ' "ContactID: 7" followed by the error text from its first "*".
                                notFoundList.Add(Fields.ContactGrid_Columns.ContactID.ColumnName & ": " & iContactID & vbCrLf & errorText.Substring(errorText.IndexOf("*")) & vbCrLf & "")
                            Else
                                'The related row can be found in the datatable returned by the Get of the DAL.
                                'We will simply update the loaded row (from the DAL) with the data from the error row
                                'The error text will then appear on the grid on the correct row (and can be used by further 'save' processes)
                                CONTACTGRID_DATA.CACHEITEM.Data.Rows(CONTACTGRID_DATA.CACHEITEM.Data.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
                            End If

                        Else
                            'We have a new row (has no id yet) that was unsuccessfully saved previously, so it is guaranteed not to be in the table returned from the DAL
                            'So we add the row to the top of the grid data so the user can see the error messages.
                            Dim row As DataRow = CONTACTGRID_DATA.CACHEITEM.Data.NewRow
                            ' New contacts that failed to save have no id, so they are inserted at
                            ' the top in reverse order of the error rows.
                            row.ItemArray = errorRow.ItemArray
                            CONTACTGRID_DATA.CACHEITEM.Data.Rows.InsertAt(row, 0)
                        End If

                    Next

                    If notFoundList.Count > 0 Then
                        MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, notFoundList.ToArray), False)
                    End If

                    ' The error button is disabled when at least one error row is on the grid and
                    ' hidden when none are.
                    If .ContactGrid.ErrorData.Rows.Count > notFoundList.Count Then
                        Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Set dirty because the data loaded from the save process had errors that must be saved/fixed.
                    .ContactGrid.IsDirty = True

                Else
                    'There is no error data, so the 'Error' button is hidden.
                    Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    'Set dirty to false because the data loaded from the Get process has no errors that must be saved/fixed.
                    .ContactGrid.IsDirty = False

                End If

                '#8B: The Grid has a property called ErrorData, which needs to be set to nothing everytime we do a Get (ie fill the grid)
                .ContactGrid.ErrorData = Nothing

                '#9B: Fill the grid.
                .ContactGrid.RefreshGrid(CONTACTGRID_DATA.CACHEITEM.Data)

                '#10B: Enable the controls on the grid.
                .ContactGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            Else
                'If no id is present (a new record), then disable the controls on the grid 
                .ContactGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            End If

            .ContactGrid.ControlPermissions.ApplyPermissionType()

        End With
    End Sub


#End Region

#Region "ContactLogGrid Functions"

    ''' <summary>
    ''' This works the same way as Refresh_AddressGrid, keyed on ContactLogID, with only the
    ''' ClientID passed as a filter.
    ''' </summary>
    Public Sub Refresh_ContactLogGrid()
        With _cfg.Fields

            '#1B: We must make sure that the key to retrieve the grid data has been assigned a value before we try and load the data for the grid.
            If .ClientID IsNot Nothing Then
                '#2B: Call the DAL function to get the grid data.
                CONTACTLOGGRID_DATA.CACHEITEM = RENNONOR.DataLayer.ContactLog.Get(.ClientID, Nothing, Nothing)

                '#3B: Then we check that the DAL returned no errors.
                If Not CONTACTLOGGRID_DATA.CACHEITEM.Success Then Throw New ScreenDataException(CONTACTLOGGRID_DATA.CACHEITEM)

                '#4B: Set the grid to be enabled at runtime (only if we are proceed past the previous checks)
                .ContactLogGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                '#5B: The data for a grid comes back as a datatable.
                '     The following code sets some defaults values for columns that are not saved in the database.
                '     The grid can then use these columns to store meta data about the row.
                With CONTACTLOGGRID_DATA.CACHEITEM.Data
                    .Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                '#6B: If the grid is being loaded for the first time or as a result of the (+) screen refresh button being pressed,
                '     then we will not have any error data to display (ie. error data in the property on the grid)
                '     However, if the user has just clicked a save button, the DAL will have returned ErrorData on any rows with errors during the save.
                '     We will need to place the ErrorData back into the grid so the user can view the rows with errors and try and fix the problems with the data. 
                If .ContactLogGrid.ErrorData IsNot Nothing Then

                    'Use a list to record any ids where the related primary key column(s) of the row that needs to be updated is not found in the grid data
                    'This should be very rare - meaning the user/another user updated/deleted the related row during a Get after a save process.
                    Dim notFoundList As New List(Of String)

                    For Each errorRow As DataRow In .ContactLogGrid.ErrorData.Rows

                        '#7B: Firstly we deterime if the related row already exists in the loaded grid data.
                        Dim iContactLogID As System.Nullable(Of Integer) = errorRow.Field(Of System.Nullable(Of Integer))(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName)
                        If iContactLogID IsNot Nothing Then
                            ' Rows are matched on ContactLogID only, and a loaded row with a null
                            ' id never matches.
                            Dim rows = From row As DataRow In CONTACTLOGGRID_DATA.CACHEITEM.Data.Rows Where row.Field(Of System.Nullable(Of Integer))(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName) = iContactLogID Select row

                            If rows.Any = False Then
                                'The related row cannot be found in the datatable returned by the Get of the DAL.
                                'This means that another user has updated/deleted the row since the user attempted to 'save' it during a prior save process.
                                'We will not show it on the grid, but we will record the id for error reporting.
                                Dim errorText As String = errorRow.Field(Of String)(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                notFoundList.Add(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName & ": " & iContactLogID & vbCrLf & errorText.Substring(errorText.IndexOf("*")) & vbCrLf & "")
                            Else
                                'The related row can be found in the datatable returned by the Get of the DAL.
                                'We will simply update the loaded row (from the DAL) with the data from the error row
                                'The error text will then appear on the grid on the correct row (and can be used by further 'save' processes)
                                CONTACTLOGGRID_DATA.CACHEITEM.Data.Rows(CONTACTLOGGRID_DATA.CACHEITEM.Data.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
                            End If

                        Else
                            'We have a new row (has no id yet) that was unsuccessfully saved previously, so it is guaranteed not to be in the table returned from the DAL
                            'So we add the row to the top of the grid data so the user can see the error messages.
                            Dim row As DataRow = CONTACTLOGGRID_DATA.CACHEITEM.Data.NewRow
                            ' Rows with no id are inserted at the top in reverse order of the
                            ' error rows.
                            row.ItemArray = errorRow.ItemArray
                            CONTACTLOGGRID_DATA.CACHEITEM.Data.Rows.InsertAt(row, 0)
                        End If

                    Next

                    If notFoundList.Count > 0 Then
                        MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, notFoundList.ToArray), False)
                    End If

                    ' The error button is disabled when at least one error row is on the grid and
                    ' hidden when none are.
                    If .ContactLogGrid.ErrorData.Rows.Count > notFoundList.Count Then
                        Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    'Set dirty because the data loaded from the save process had errors that must be saved/fixed.
                    .ContactLogGrid.IsDirty = True

                Else
                    'There is no error data, so the 'Error' button is hidden.
                    Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                    'Set dirty to false because the data loaded from the Get process has no errors that must be saved/fixed.
                    .ContactLogGrid.IsDirty = False

                End If

                '#8B: The Grid has a property called ErrorData, which needs to be set to nothing everytime we do a Get (ie fill the grid)
                .ContactLogGrid.ErrorData = Nothing

                '#9B: Fill the grid.
                .ContactLogGrid.RefreshGrid(CONTACTLOGGRID_DATA.CACHEITEM.Data)

                '#10B: Enable the controls on the grid.
                .ContactLogGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

            Else
                'If no id is present (a new record), then disable the controls on the grid 
                .ContactLogGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            End If

            .ContactLogGrid.ControlPermissions.ApplyPermissionType()

        End With
    End Sub


#End Region

#End Region

#Region "TabFilter related code"

#Region "ContactTab TabFilters"

    ''' <summary>
    ''' This sets the filter defaults the first time the Contact tab is used. Any failure marks the
    ''' screen to abort and close.
    ''' </summary>
    Public Sub RefreshTabFilters_ContactTab()
        Try
            With _cfg.Fields
                'In case the tab has never been used before we set the default value of the filters here.
                '(This only executes the first time a tab is used)
                If Not _cfg.ContactTab_IsInitialised Then .Contact_IsActiveFilterCheckBox.IsChecked = True
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException keeps its own error type, parameter text and user message.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.UnHandledProgramError, Nothing, ex)
        Finally
            ' This runs in Finally and tests the abort flag, so it also fires when the screen was
            ' already marked to abort before this call, even with no exception here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' There are no filter rules, so this always returns True.
    ''' </summary>
    Public Function ContactTabFilters_IsValid() As Boolean
        With _cfg.Fields
            Return True
        End With
    End Function


#End Region


#End Region

    Public Function GetScreenSubTitle() As String
        Return CStr(_cfg.Fields.ClientNameTextBox.Value)
    End Function

#Region "PreSave Functions"

    ''' <summary>
    ''' No checks are added to the list, so this always returns True and never shows a message.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim errorList As New List(Of String)

            '4A: We show the errors that are not control specific here.
            If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
            Return errorList.Count = 0
        End With
    End Function

    ''' <summary>
    ''' Only lower bounds are checked, and an empty value passes. All failures are collected and
    ''' shown in one message box, and False is returned if there are any.
    ''' </summary>
    Public Function AccountDetails_PreSave() As Boolean

        With _cfg.Fields
            Dim errorList As New List(Of String)

            'Check the values against the minimums set on the controls.
            If .CreditDaysTextBox.Value IsNot Nothing AndAlso .CreditDaysTextBox.Value < .CreditDaysTextBox.MinValue Then errorList.Add($"* Credit Days is less than the minimum value ({ .CreditDaysTextBox.MinValue})")
            ' With a MinValue of 0 and a grace of -2 days, the line added is "* Credit Days Grace
            ' is less than the minimum value (0)".
            If .CreditDaysGraceTextBox.Value IsNot Nothing AndAlso .CreditDaysGraceTextBox.Value < .CreditDaysGraceTextBox.MinValue Then errorList.Add($"* Credit Days Grace is less than the minimum value ({ .CreditDaysGraceTextBox.MinValue})")
            If .CreditLimitTextBox.Value IsNot Nothing AndAlso .CreditLimitTextBox.Value < .CreditLimitTextBox.MinValue Then errorList.Add($"* Credit Limit is less than the minimum value ({ .CreditLimitTextBox.MinValue})")
            If .CreditLimitGraceTextBox.Value IsNot Nothing AndAlso .CreditLimitGraceTextBox.Value < .CreditLimitGraceTextBox.MinValue Then errorList.Add($"* Credit Limit Grace is less than the minimum value ({ .CreditLimitGraceTextBox.MinValue})")
            If .DefaultMarginTextBox.Value IsNot Nothing AndAlso .DefaultMarginTextBox.Value < .DefaultMarginTextBox.MinValue Then errorList.Add($"* Default Margin (%) is less than the minimum value ({ .DefaultMarginTextBox.MinValue})")
            If .DiscPercentTextBox.Value IsNot Nothing AndAlso .DiscPercentTextBox.Value < .DiscPercentTextBox.MinValue Then errorList.Add($"* Discount (%) is less than the minimum value ({ .DiscPercentTextBox.MinValue})")

            '4A: We show the errors that are not control specific here.
            If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)
            ' Saving must not go ahead when this is False.
            Return errorList.Count = 0
        End With
    End Function

#End Region

#Region "Save Functions"

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' One call both inserts and updates, depending on whether ClientID is Nothing. All
            ' arguments are positional and must match the order of Client.Save.
            Dim result As ProcResult = RENNONOR.DataLayer.Client.Save(.AccountManagerUIDComboBox.SelectedValue, .ClientID, .ClientNameTextBox.Value, .ClientPriceGroupIDComboBox.SelectedValue, .ClientShortNameTextBox.Value, .ClientTypeIDComboBox.SelectedValue, .CreditDaysTextBox.Value, .CreditDaysGraceTextBox.Value, .CreditFromTypeIDComboBox.SelectedValue, .CreditLimitTextBox.Value, .CreditLimitGraceTextBox.Value, .DefaultMarginTextBox.Value, .DeliveryDayOfWeekIDComboBox.SelectedValue, .DirectDebitScheduleTypeIDComboBox.SelectedValue, .DiscPercentTextBox.Value, .IsActiveCheckBox.IsChecked.Value, .IsAllowedSalesCheckBox.IsChecked.Value, .IsSentStatementsCheckBox.IsChecked.Value, .MainPhoneTextBox.Value, .NotesTextBox.Value, .VATNoTextBox.Value, .IsWWAgencyCheckBox.IsChecked.Value, .DefaultDeliveryMethodIDComboBox.SelectedValue, .PickListAndDispatchNotesTextBox.Value)

            If result.Success Then
                ' ReturnValue becomes the ClientID, so a new client turns into an existing one.
                ' The grids and later saves depend on ClientID being set, and with no ClientID the
                ' grids stay hidden.
                .ClientID = result.ReturnValue
                IsDirty = False

            Else

                ' Only failures that are not validation failures are logged. Every failure shows
                ' its user message.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)
            End If

            ' This is copied on both success and failure, so a failed save also updates the
            ' screen's row-version state.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With

    End Function

    ''' <summary>
    ''' This saves the same client fields as Main_Save without taking a new id.
    ''' </summary>
    Public Function AccountDetails_Save() As Boolean
        With _cfg.Fields
            ' This is the same call as Main_Save, but ReturnValue is not read. It relies on
            ' ClientID already being set from the load or from an earlier Main_Save.
            Dim result As ProcResult = RENNONOR.DataLayer.Client.Save(.AccountManagerUIDComboBox.SelectedValue, .ClientID, .ClientNameTextBox.Value, .ClientPriceGroupIDComboBox.SelectedValue, .ClientShortNameTextBox.Value, .ClientTypeIDComboBox.SelectedValue, .CreditDaysTextBox.Value, .CreditDaysGraceTextBox.Value, .CreditFromTypeIDComboBox.SelectedValue, .CreditLimitTextBox.Value, .CreditLimitGraceTextBox.Value, .DefaultMarginTextBox.Value, .DeliveryDayOfWeekIDComboBox.SelectedValue, .DirectDebitScheduleTypeIDComboBox.SelectedValue, .DiscPercentTextBox.Value, .IsActiveCheckBox.IsChecked.Value, .IsAllowedSalesCheckBox.IsChecked.Value, .IsSentStatementsCheckBox.IsChecked.Value, .MainPhoneTextBox.Value, .NotesTextBox.Value, .VATNoTextBox.Value, .IsWWAgencyCheckBox.IsChecked.Value, .DefaultDeliveryMethodIDComboBox.SelectedValue, .PickListAndDispatchNotesTextBox.Value)

            If result.Success Then
                IsDirty = False

            Else

                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)
            End If

            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With

    End Function

#Region "Grid Save Functions"

#Region "ContactGrid_Save"

    Public Function ContactGrid_Save() As Boolean
        ' The result comes from the grid's IsSuccess even when the grid is not dirty and nothing
        ' was saved. ResetCounts runs only on the dirty path.
        Dim screenLevelSuccess As Boolean
        With _cfg.Fields
            'First check if the grid is dirty to avoid unnecessary logic/looping
            If .ContactGrid.IsDirty Then

                'Reset all the success/fail/warning counters on the grid to 0
                .ContactGrid.ResetCounts()

                ' A Nullable(Of Boolean) compared with True or False gives Nothing when the cell
                ' is null, and the Where drops such rows. Only rows with HasChanged exactly True
                ' and IsDeleted exactly False are saved, so rows marked deleted are never sent to
                ' Contact.Save here.
                For Each changedRow As DataRow In (From changedRows As DataRow In .ContactGrid.Data Where changedRows.Field(Of System.Nullable(Of Boolean))(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso changedRows.Field(Of System.Nullable(Of Boolean))(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName) = False Select changedRows)

                    ' Arguments are positional and must follow the order of Contact.Save. Null
                    ' flag cells are sent as False through GetValueOrDefault, while ids and text
                    ' are sent as they are, nulls included.
                    Dim result As ProcResult = RENNONOR.DataLayer.Contact.Save(changedRow.Field(Of System.Nullable(Of Integer))(Silos.Contact.Fields.CLIENTID), changedRow.Field(Of System.Nullable(Of Integer))(Silos.Contact.Fields.CONTACTID), changedRow.Field(Of String)(Silos.Contact.Fields.EMAILADDRESS), changedRow.Field(Of String)(Silos.Contact.Fields.FIRSTNAME), changedRow.Field(Of String)(Silos.Contact.Fields.HOMEPHONE), changedRow.Field(Of System.Nullable(Of Boolean))(Silos.Contact.Fields.ISACTIVE).GetValueOrDefault(), changedRow.Field(Of System.Nullable(Of Boolean))(Silos.Contact.Fields.ISINVOICECONTACT).GetValueOrDefault(), changedRow.Field(Of System.Nullable(Of Boolean))(Silos.Contact.Fields.ISKEYCONTACT).GetValueOrDefault(), changedRow.Field(Of System.Nullable(Of Boolean))(Silos.Contact.Fields.ISPOCONTACT).GetValueOrDefault(), changedRow.Field(Of String)(Silos.Contact.Fields.LASTNAME), changedRow.Field(Of String)(Silos.Contact.Fields.MOBILEPHONE), changedRow.Field(Of String)(Silos.Contact.Fields.NOTES), changedRow.Field(Of String)(Silos.Contact.Fields.OFFICEPHONE), changedRow.Field(Of String)(Silos.Contact.Fields.POSITION), changedRow.Field(Of System.Nullable(Of Integer))(Silos.Contact.Fields.SUPPLIERID), changedRow.Field(Of System.Nullable(Of Integer))(Silos.Contact.Fields.TITLEID), changedRow.Field(Of System.Nullable(Of Boolean))(Silos.Contact.Fields.ISSTATEMENTCONTACT).GetValueOrDefault())
                    ' A failed row does not stop the loop. Every changed row is tried, and the
                    ' counts record how many passed and failed.
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        'Set the data on the row to be this error data
                        changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
                        changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        'Check there is no ErrorData yet, if not clone it in, then add the row by making it a new object in ErrorData (avoids duplicating the data reference to the original table which will be problematic)
                        If .ContactGrid.ErrorData Is Nothing Then .ContactGrid.ErrorData = .ContactGrid.Data.Clone()
                        ' ImportRow copies the row into ErrorData's own table, which was cloned
                        ' from the grid's schema only. ErrorData therefore never shares rows with
                        ' the grid data that is replaced on the next refresh.
                        .ContactGrid.ErrorData.ImportRow(changedRow)

                        'Increment the error count for the grid
                        .ContactGrid.ErrorCount += 1
                    Else
                        'Increment the success count for the grid
                        .ContactGrid.SuccessCount += 1
                    End If

                Next

            End If

            '7A: Return whether the grid saved without errors.
            screenLevelSuccess = .ContactGrid.IsSuccess
        End With

        Return screenLevelSuccess

    End Function


#End Region

#End Region


#End Region

#Region "Delete Functions"

    ''' <summary>
    ''' This deletes by the current ClientID. Failures that are not validation failures are logged,
    ''' every failure is shown, and False is returned so the screen stays open.
    ''' </summary>
    Public Function Delete() As Boolean

        Dim result As ProcResult = RENNONOR.DataLayer.Client.Delete(_cfg.Fields.ClientID)
        If result.Success Then
            Return True
        Else
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)
            Return False
        End If

    End Function

#End Region

End Class
End Namespace
