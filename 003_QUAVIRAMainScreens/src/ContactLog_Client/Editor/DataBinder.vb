Imports QUAVIRA.Common.Structures.Common
Imports QUAVIRA.Common.DAL.Silos.ContactLog
Imports QUAVIRA.Common.DAL.Silos

Namespace ContactLog_Client.Editor
''' <summary>
''' Binds the client contact log editor fields to one ContactLog record, loading it into the
''' controls and saving or deleting it through the data layer.
''' </summary>
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False 'Property used to track any user changes within the form

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Loads the entry only when ContactLogID is set. Failure, or a result that is not exactly one
    ''' row, throws ScreenDataException instead of leaving partial data in SCREENDATA.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            'Load item
            If (.ContactLogID.HasValue) Then
                Dim item As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog.Get(
                Nothing, .ContactLogID, Nothing)
                If Not item.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(item, False, False)
                ' The second ScreenDataException argument is True only for the row-count failure,
                ' which keeps it apart from the failed-call case.
                If Not item.IsSingleRow Then Throw New QUAVIRA.Common.Structures.ScreenDataException(item, True, False)
                SCREENDATA.CacheItem = item
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events stay suppressed while the controls are filled from code, so no change handler
            ' runs. Every exit path must set this back to False.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
            If Not _cfg.IsInitialised Then
                'First time initialisation
                'Relies on values stored in spawn parameters to persist after a
                '  call to .Clear()

                'Clear the controls
                .ClientID = Nothing
                ' Cleared with the other controls, then restored from the spawn parameters under
                ' Defaults. A new entry has no ContactLogID, so SCREENDATA.CacheItem stays Nothing
                ' and every read from it below is guarded by ContactLogID.HasValue.
                .ContactLogID = Nothing
                .ActionByUIDComboBox.SelectedValue = Nothing
                .ActionDateDatePicker.Value = Nothing
                .ActionPriorityIDComboBox.SelectedValue = Nothing
                .AddedByUIDComboBox.SelectedValue = Nothing
                .AddedDateTimeDateTimePicker.Value = Nothing
                .CompletedByUIDComboBox.SelectedValue = Nothing
                .CompletedDateTimeDateTimePicker.Value = Nothing
                .ContactNameTextBox.Value = Nothing
                .NotesTextBox.Value = Nothing
                .SubjectTextBox.Value = Nothing
                .ClientNameTextBox.Value = Nothing

                'Defaults
                .ContactLogID = _cfg.SpawnParameters.ContactLogID
            End If

            'Load the screen data
            LoadScreenData()

            'How we initialise the controls depends on whether we are in Update/insert Mode
            If _cfg.IsAbortAndClose Then
                'Do nothing
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                ' Leaving here skips the reset at the end of the method, so the flag is cleared
                ' just above.
                Exit Sub
            Else
                'Update mode

                'Set the context or filter parameter values. These can be hidden fields or not
                'visible at all - it depends on whether we want them to be displayed or changed.
                'For example, if the screen is being used to display a ClaimHistory against a Client
                'for the GP Screens, then the Client context would not normally be visible
                If (.ContactLogID.HasValue) Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CLIENTID, True)
                ' An existing entry takes ClientID from its own record. A new one takes it from
                ' the spawn parameters, and only on first initialisation, so later refreshes keep
                ' the current value.
                If (.ContactLogID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .ClientID = _cfg.SpawnParameters.ClientID

                'Load the combobox data and fill all Controls with the values from the record
                'Use some manual mapping for facilities such as lookups, as necessary
                SCREENDATA.ActionByUIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.Get(
                False, .ContactLogID Is Nothing
            )
                ' Each user list is fetched with a second argument that is True only for a new
                ' entry. Any failed lookup throws before its combobox is filled.
                If Not SCREENDATA.ActionByUIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.ActionByUIDComboBox_CACHEITEM, False, False)
                .ActionByUIDComboBox.Initialize(SCREENDATA.ActionByUIDComboBox_CACHEITEM.Data,
                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
                If (.ContactLogID.HasValue) Then .ActionByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONBYUID, True)
                If (.ContactLogID.HasValue) Then .ActionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONDATE, True)
                ' For a new entry, the value-changed action is called directly when an action date
                ' is already present, because events are suppressed and the handler would not run
                ' by itself.
                If (.ContactLogID Is Nothing) AndAlso (.ActionDateDatePicker.Value.HasValue) Then _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()

                SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ActionPriority.Get()
                If Not SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM, False, False)
                .ActionPriorityIDComboBox.Initialize(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Data,
                QUAVIRA.Common.DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYID,
                QUAVIRA.Common.DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYNAME)
                If (.ContactLogID.HasValue) Then .ActionPriorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONPRIORITYID, True)

                SCREENDATA.AddedByUIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.Get(
                False, .ContactLogID Is Nothing
            )
                If Not SCREENDATA.AddedByUIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.AddedByUIDComboBox_CACHEITEM, False, False)
                .AddedByUIDComboBox.Initialize(SCREENDATA.AddedByUIDComboBox_CACHEITEM.Data,
                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
                If (.ContactLogID.HasValue) Then .AddedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ADDEDBYUID, True)
                ' The added-by user and added time default to the current user and system time
                ' only for a new entry on first initialisation. A refresh therefore does not
                ' overwrite them.
                If (.ContactLogID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .AddedByUIDComboBox.SelectedValue = CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserID
                If (.ContactLogID.HasValue) Then .AddedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ADDEDDATETIME, True)
                If (.ContactLogID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .AddedDateTimeDateTimePicker.Value = QUAVIRA.Common.Helpers.RENNONOR.SysDateTime

                SCREENDATA.CompletedByUIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.Get(
                False, .ContactLogID Is Nothing
            )
                If Not SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.CompletedByUIDComboBox_CACHEITEM, False, False)
                .CompletedByUIDComboBox.Initialize(SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Data,
                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
                QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
                If (.ContactLogID.HasValue) Then .CompletedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.COMPLETEDBYUID, True)
                If (.ContactLogID.HasValue) Then .CompletedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.COMPLETEDDATETIME, True)
                If (.ContactLogID Is Nothing) AndAlso (.CompletedDateTimeDateTimePicker.Value.HasValue) Then _cfg.BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged_Action()
                If (.ContactLogID.HasValue) Then .ContactNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTNAME, True)
                If (.ContactLogID.HasValue) Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.NOTES, True)
                If (.ContactLogID.HasValue) Then .SubjectTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.SUBJECT, True)
                If (.ContactLogID.HasValue) Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CLIENTNAME, True)

                ' A new entry has no ContactLog row to read CLIENTNAME from, so the name is looked
                ' up from the Client record whenever a ClientID is known.
                If (.ContactLogID Is Nothing) AndAlso (.ClientID IsNot Nothing) Then .ClientNameTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.Get(
                    .ClientID
                ).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)

            End If
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Cleared after all values are in place, so the loading above never counts as a user
            ' change.
            IsDirty = False 'Now the screen layout/values are all initialised, allow the system to automatically set the IsDirty property. As a result, no environment variable holding the IsDirty status for the current screen should ever be directly set after this point (although the property can still be read if necessary)
            Finally
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Copies each date picker's current Value into InitialValue, so a control whose value was
    ''' changed by code does not differ from its initial value and does not trigger a save prompt.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields

            'Some screens might change the underlying value without asking the user
            'For example setting a title to blank if a Person name is erased
            'This would be done programatically and be regarded as a system change which
            'should not trigger asking the user to save data
            'Therefore the source change must ensure that the ControlInitialValue
            'is reset so there is no difference between it and the underlying value
            'This is always null for complex controls which are irrelevant for change detection (unless
            'they have been programatically changed outside of the business rule sub Controls_Changed())
            .ActionDateDatePicker.InitialValue = .ActionDateDatePicker.Value
            .AddedDateTimeDateTimePicker.InitialValue = .AddedDateTimeDateTimePicker.Value
            .CompletedDateTimeDateTimePicker.InitialValue = .CompletedDateTimeDateTimePicker.Value
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when no message was collected. When messages exist, they are shown joined
    ''' one per line and the save should not proceed.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim messages As New List(Of String)

            'Display any PreSave errors (and halt processing to allow the 
            'user to fix it) if there are error messages
            If messages.Count > 0 Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
            End If
            'This should be manual code added
            Return 0 = messages.Count
        End With
    End Function


    ''' <summary>
    ''' A single call covers insert and update. ContactLogID is Nothing for an insert.
    ''' </summary>
    Public Function Main_Save() As Boolean
        'Handles main save for both insert and Update
        Dim result As QUAVIRA.Common.DAL.Framework.ProcResult
        With _cfg.Fields
            'Call the API interface for this dataview
            'Send all values, not just the dirty ones
            result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_Client.Save(
            .ActionByUIDComboBox.SelectedValue,
            .ActionDateDatePicker.Value,
            .ActionPriorityIDComboBox.SelectedValue,
            .AddedByUIDComboBox.SelectedValue,
            .AddedDateTimeDateTimePicker.Value,
            .ClientID,
            .CompletedByUIDComboBox.SelectedValue,
            .CompletedDateTimeDateTimePicker.Value,
            .ContactLogID,
            .ContactNameTextBox.Value,
            .NotesTextBox.Value,
            .SubjectTextBox.Value
        )
            ' On success the returned key replaces ContactLogID, so a newly inserted entry is
            ' treated as existing from then on and later saves update it.
            If result.Success Then
                'Success
                .ContactLogID = result.ReturnValue
                IsDirty = False
            Else
                'Procedure failed
                If (result.IsNotValidation) Then
                    'This may be a system error or a permission error - which we want to log.
                    MainForm.LogScreenProcResultError(result)
                End If
                'The user should be informed about any returned message, which could be a
                'validation error or a system error or a permission error
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Recorded whether or not the save succeeded, so the caller can react to a row-version
            ' failure.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function


    ''' <summary>
    ''' Deletes the entry identified by ContactLogID. On failure the error is logged only when it is
    ''' not a validation error, the message is always shown, and False is returned.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim result As QUAVIRA.Common.DAL.Framework.ProcResult
        With _cfg.Fields
            result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog.Delete(
                .ContactLogID)
            If result.Success Then
                'Success
                Return True
            Else
                'Procedure failed
                If (result.IsNotValidation) Then
                    'This may be a system error or a permission error - which we want to log.
                    MainForm.LogScreenProcResultError(result)
                End If
                'The user should be informed about any returned message, which could be a
                'validation error or a system error or a permission error
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If
        End With
    End Function


End Class
End Namespace
