' Moves one location record between the data layer and the editor's controls, and saves or deletes
' it. RefreshControls, called from Configuration.Refresh, loads the record into
' SCREENDATA.CacheItem, fills the controls and three lookup combo boxes, and resolves the supplier
' name. Main_Save and Delete send the control values or the LocationID back through
' RENNONOR.DataLayer and show any error to the user. IsDirty is read by Configuration to decide
' whether a refresh may overwrite the controls, and it is cleared here after a full refresh or a
' successful save. Load failures are thrown as ScreenDataException for the configuration to
' handle.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Helpers

Namespace Location.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' In this class it is only ever set to False: by the constructor, by a completed
    ''' RefreshControls and by a successful Main_Save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

#Region " Screen Data Methods "

    Private Sub LoadScreenData()
        With _cfg.Fields
            ' An existing record must come back as exactly one row, and a failed call or any other
            ' row count throws. With no LocationID, CacheItem is emptied, and every later read of
            ' it is therefore guarded by a LocationID check.
            If .LocationID.HasValue Then
                Dim c = RENNONOR.DataLayer.Location.Get(False, False, .LocationID, False)
                If c.Success = False Then Throw New ScreenDataException(c, False, False)
                If c.IsSingleRow = False Then Throw New ScreenDataException(c, True, False)
                SCREENDATA.CacheItem = c
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

#End Region

#Region " Bind Data -> Controls "

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events are suppressed so that the change handlers attached by Controller do not run
            ' while values are written. The Finally below turns events back on even when a load
            ' throws.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' Only the first refresh clears all controls and takes the ID from SpawnParameters.
            ' Later refreshes keep the current LocationID, so once Main_Save has stored a returned
            ' ID, a refresh loads that record.
            If _cfg.IsInitialised = False Then
                ' Form-level fields
                .LocationID = Nothing
                .SortOrder = Nothing
                ' Visible fields
                .AddressTextTextBox.Value = Nothing
                .ContactTextTextBox.Value = Nothing
                .DepartmentCodeTextBox.Value = Nothing
                .IsActiveCheckBox.IsChecked = False
                .LocationNameTextBox.Value = Nothing
                .LocationTypeIDComboBox.SelectedValue = Nothing
                .RemoteServerIDComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .DefaultStockLocationIDComboBox.SelectedValue = Nothing

                .LocationID = _cfg.SpawnParameters.LocationID
            End If

            LoadScreenData()
            ' Filling stops here if the configuration is already flagged to abort and close.
            If _cfg.IsAbortAndClose Then
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Each field is read only when there is a record. Without one, the controls keep the
            ' blank values set above.
            If .LocationID IsNot Nothing Then
                .SortOrder = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Location.Fields.SORTORDER, True)
            End If

            If .LocationID IsNot Nothing Then
                .AddressTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Location.Fields.ADDRESSTEXT, True)
            End If

            If .LocationID IsNot Nothing Then
                .ContactTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Location.Fields.CONTACTTEXT, True)
            End If

            If .LocationID IsNot Nothing Then
                .DepartmentCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Location.Fields.DEPARTMENTCODE, True)
            End If

            If .LocationID IsNot Nothing Then
                .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Location.Fields.ISACTIVE, True)
            End If
            ' An unsaved location starts as active, but only on first display. A later refresh
            ' with no LocationID leaves the check box as the user set it.
            If .LocationID Is Nothing AndAlso _cfg.IsInitialised = False Then
                .IsActiveCheckBox.IsChecked = True
            End If

            If .LocationID IsNot Nothing Then
                .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Location.Fields.LOCATIONNAME, True)
            End If

            ' Lookup lists are fetched again on every refresh. Initialize binds each list with an
            ' ID column as the value and a name column as the display text, and the record's own
            ' value is selected only after the list is bound.
            SCREENDATA.LocationTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.LocationType.Get()
            If SCREENDATA.LocationTypeIDComboBox_CACHEITEM.Success = False Then
                Throw New ScreenDataException(SCREENDATA.LocationTypeIDComboBox_CACHEITEM, False, False)
            End If
            .LocationTypeIDComboBox.Initialize(SCREENDATA.LocationTypeIDComboBox_CACHEITEM.Data, LocationType.Fields.LOCATIONTYPEID, LocationType.Fields.LOCATIONTYPENAME)
            If .LocationID IsNot Nothing Then
                .LocationTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Location.Fields.LOCATIONTYPEID, True)
            End If

            SCREENDATA.RemoteServerIDComboBox_CACHEITEM = RENNONOR.DataLayer.RemoteServer.Get(Nothing, Nothing)
            If SCREENDATA.RemoteServerIDComboBox_CACHEITEM.Success = False Then
                Throw New ScreenDataException(SCREENDATA.RemoteServerIDComboBox_CACHEITEM, False, False)
            End If
            ' The remote server list uses the USERNAME column as its display text.
            .RemoteServerIDComboBox.Initialize(SCREENDATA.RemoteServerIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERID, QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.USERNAME)
            If .LocationID IsNot Nothing Then
                .RemoteServerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Location.Fields.REMOTESERVERID, True)
            End If

            If .LocationID IsNot Nothing Then
                .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Location.Fields.SUPPLIERID, True)
            End If
            SupplierIDSelector_SetDisplayValue()

            If .LocationID IsNot Nothing Then
                ' Stock locations are listed only for the current LocationID, so the box is hidden
                ' until the record has an ID. For example, with LocationID Nothing the box is set
                ' to Hide and no list is loaded. After a save supplies an ID, the next refresh
                ' makes it Operational and lists that location's stock locations.
                .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Operational
                SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationID)
                If SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM, False, False)
                End If
                .DefaultStockLocationIDComboBox.Initialize(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
            Else
                .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Hide
            End If
            If .LocationID IsNot Nothing Then
                .DefaultStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Location.Fields.DEFAULTSTOCKLOCATIONID, True)
            End If

            Finally
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
            ' Reached only when no exception escaped, so a failed load leaves IsDirty as it was.
            Me.IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Sub SupplierIDSelector_SetDisplayValue()
        With _cfg.Fields
            ' Is and = have equal precedence and bind left to right, so this reads (SupplierID Is
            ' Nothing) = False, meaning a supplier ID is set. The selector then shows the first
            ' search row's SUPPLIERNAME, or is blank when no row comes back.
            If .SupplierID Is Nothing = False Then
                Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .SupplierID)
                If searchResult.Success = False Then Throw New ScreenDataException(searchResult)
                Dim dt = searchResult.Data
                If GeneralHelpers.IsNotEmpty(dt) Then
                    .SupplierIDSelector.Value = dt.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString()
                Else
                    .SupplierIDSelector.Value = Nothing
                End If
            Else
                .SupplierIDSelector.Value = Nothing
            End If
        End With
    End Sub

#End Region

#Region " Event Actions "

    ''' <summary>
    ''' Joins any validation messages into one message box, one message per line, and returns True
    ''' only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim invalidMessages As New List(Of String)

            If invalidMessages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, invalidMessages), False)
            End If

            Return (invalidMessages.Count = 0)
        End With
    End Function

    ''' <summary>
    ''' Commits to database and returns corresponding success value.
    ''' </summary>
    ''' <returns>Returns success value.</returns>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' Sends every control's current value together with LocationID and SortOrder. A
            ' checked state with no value would make IsChecked.Value throw.
            Dim procResult = RENNONOR.DataLayer.Location.Save(
                 ADDRESSTEXT:=.AddressTextTextBox.Value,
                 CONTACTTEXT:=.ContactTextTextBox.Value,
                 DEFAULTSTOCKLOCATIONID:=.DefaultStockLocationIDComboBox.SelectedValue,
                 DEPARTMENTCODE:=.DepartmentCodeTextBox.Value,
                 ISACTIVE:=.IsActiveCheckBox.IsChecked.Value,
                 LOCATIONID:=.LocationID,
                 LOCATIONNAME:=.LocationNameTextBox.Value,
                 LOCATIONTYPEID:=.LocationTypeIDComboBox.SelectedValue,
                 REMOTESERVERID:=.RemoteServerIDComboBox.SelectedValue,
                 SORTORDER:=.SortOrder,
                 SUPPLIERID:=.SupplierID
            )

            If procResult.Success Then
                ' The value returned by the save becomes LocationID, so the next refresh loads
                ' this record and the next save passes its ID.
                .LocationID = procResult.ReturnValue

                Me.IsDirty = False
            Else
                ' Validation failures are only shown to the user. Other failures are also logged
                ' to the main form before the message is shown.
                If procResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Location\Location.Editor\DataBinder.vb", "Main_Save")
                End If
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether the save succeeded or failed, so the configuration always holds the
            ' flag from the most recent save.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success
        End With
    End Function

    Public Function Delete() As Boolean
        ' Deletes by the current LocationID. A failure is logged and shown in the same way as in
        ' Main_Save, and False is returned.
        Dim procResult = RENNONOR.DataLayer.Location.Delete(_cfg.Fields.LocationID)
        If procResult.Success Then
            Return True
        Else
            If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Location\Location.Editor\DataBinder.vb", "Delete")
            End If
            MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

#End Region

End Class

End Namespace
