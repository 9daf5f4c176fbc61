' Binds one supplier contact-log record to the editor's controls held in _cfg.Fields and writes it
' back. RefreshControls loads the row through LoadScreenData into SCREENDATA.CacheItem, fills the
' three user combo boxes and the priority combo from their own lists, then copies each stored
' value into its control, or sets new-record defaults on the first pass. SetControlInitialValues
' snapshots the date pickers afterwards. Main_PreSave and Main_Save send every control value to
' ContactLog_Supplier.Save, and Delete removes the row by ContactLogID. IsDirty is reset after
' each load and each successful save.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Helpers

Namespace ContactLog_Supplier.Editor
  Public Class DataBinder

#Region " Class Data "
    ''' <summary>
    ''' Shared screen configuration that supplies Fields, SpawnParameters and BusinessLogic, plus
    ''' the IsInitialised, IsAbortAndClose and HasRowVersionValidation flags this class reads or
    ''' sets.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False
#End Region

#Region " Public Methods "
    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      ' We set _IsDirty because there can be a DBChange from child screens that originated 
      ' from this screen (eg adding a Car to a Job injects a DBChange to the parent)
      ' We therefore must make sure that the DBChange does not make us dirty
      IsDirty = False
    End Sub

    ''' <summary>
    ''' With a ContactLogID, fetches that record and throws ScreenDataException unless the call
    ''' succeeds and returns exactly one row; the second form passes True for the row-count case.
    ''' Without an ID, it clears the cache item, so the rest of the screen treats the record as new.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .ContactLogID.HasValue Then
          Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.ContactLog.Get(Nothing, .ContactLogID, Nothing)
          If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem)
          If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True)
          SCREENDATA.CacheItem = screenCacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      Try
      With _cfg.Fields

        ' Suppression stays on while controls are filled, and the Finally turns it off again even
        ' when a ScreenDataException is thrown part way through.
        WFSV.IsSuppressEvents = True
        ' This runs only on the first pass. Every control is cleared, then ContactLogID is taken
        ' from the spawn parameters, so a Nothing spawn ID opens a blank new record. Later
        ' refreshes of a new record keep what the user has entered.
        If Not _cfg.IsInitialised Then
          .ContactLogID = Nothing
          .SupplierID = Nothing
          .ActionByUIDComboBox.SelectedValue = Nothing
          CType(.ActionDateDatePicker, DateTimePicker).Value = Nothing
          .ActionPriorityIDComboBox.SelectedValue = Nothing
          .AddedByUIDComboBox.SelectedValue = Nothing
          .AddedDateTimeDateTimePicker.Value = Nothing
          .CompletedByUIDComboBox.SelectedValue = Nothing
          .CompletedDateTimeDateTimePicker.Value = Nothing
          .ContactNameTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .SubjectTextBox.Value = Nothing
          .SupplierNameTextBox.Value = Nothing

          .ContactLogID = _cfg.SpawnParameters.ContactLogID
        End If

        LoadScreenData()
        ' Returning inside the Try still runs the Finally, but it skips the IsDirty reset at the
        ' end of the method.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If


        ' An existing record takes its SupplierID from the loaded row. A new record takes it from
        ' the spawn parameters, and only on the first pass.
        If .ContactLogID.HasValue Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ContactLog.Fields.SUPPLIERID)
        If Not .ContactLogID.HasValue AndAlso Not _cfg.IsInitialised Then .SupplierID = _cfg.SpawnParameters.SupplierID

        '  ActionByUIDComboBox
        SCREENDATA.ActionByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, Not .ContactLogID.HasValue)
        ' Each lookup list must load, or the refresh stops with ScreenDataException. The second
        ' argument is True only when no record is loaded. The stored user ID is selected after
        ' Initialize, so the list already holds that ID.
        If Not SCREENDATA.ActionByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ActionByUIDComboBox_CACHEITEM)
        .ActionByUIDComboBox.Initialize(SCREENDATA.ActionByUIDComboBox_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
        If .ContactLogID.HasValue Then .ActionByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ContactLog.Fields.ACTIONBYUID)

        ' ActionDateDatePicker
        If .ContactLogID.HasValue Then CType(.ActionDateDatePicker, DateTimePicker).Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.ContactLog.Fields.ACTIONDATE)
        ' For a new record whose action date already holds a value, the business-logic action is
        ' called directly, because events are suppressed throughout this block.
        If Not .ContactLogID.HasValue AndAlso CType(.ActionDateDatePicker, DateTimePicker).Value.HasValue Then _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()

        '  ActionPriorityIDComboBox
        SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = RENNONOR.DataLayer.ActionPriority.Get
        If Not SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM)
        .ActionPriorityIDComboBox.Initialize(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Data, DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYID, DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYNAME)
        If .ContactLogID.HasValue Then .ActionPriorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ContactLog.Fields.ACTIONPRIORITYID)

        '  AddedByUIDComboBox
        SCREENDATA.AddedByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, Not .ContactLogID.HasValue)
        If Not SCREENDATA.AddedByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.AddedByUIDComboBox_CACHEITEM)
        .AddedByUIDComboBox.Initialize(SCREENDATA.AddedByUIDComboBox_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
        If .ContactLogID.HasValue Then .AddedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ContactLog.Fields.ADDEDBYUID)
        ' New-record defaults apply only on the first pass, so a later refresh does not overwrite
        ' the user's changes: the added-by user is the current user, and the added time is
        ' RENNONOR.SysDateTime.
        If Not .ContactLogID.HasValue AndAlso Not _cfg.IsInitialised Then .AddedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

        ' AddedDateTimeDateTimePicker
        If .ContactLogID.HasValue Then .AddedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.ContactLog.Fields.ADDEDDATETIME)

        'xonNewField AddedDateTimeDateTimePicker
        If Not .ContactLogID.HasValue AndAlso Not _cfg.IsInitialised Then .AddedDateTimeDateTimePicker.Value = RENNONOR.SysDateTime

        ' CompletedByUIDComboBox
        SCREENDATA.CompletedByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, Not .ContactLogID.HasValue)
        If Not SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CompletedByUIDComboBox_CACHEITEM)
        .CompletedByUIDComboBox.Initialize(SCREENDATA.CompletedByUIDComboBox_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
        If .ContactLogID.HasValue Then .CompletedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ContactLog.Fields.COMPLETEDBYUID)

        '  CompletedDateTimeDateTimePicker
        If .ContactLogID.HasValue Then .CompletedDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.ContactLog.Fields.COMPLETEDDATETIME)
        ' This is the same direct call as for the action date, made for a new record that already
        ' has a completion time set.
        If Not .ContactLogID.HasValue AndAlso .CompletedDateTimeDateTimePicker.Value.HasValue Then _cfg.BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged_Action()

        '  ContactNameTextBox
        If .ContactLogID.HasValue Then .ContactNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ContactLog.Fields.CONTACTNAME)

        '  NotesTextBox
        If .ContactLogID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ContactLog.Fields.NOTES)

        '  SubjectTextBox
        If .ContactLogID.HasValue Then .SubjectTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ContactLog.Fields.SUBJECT)

        ' SupplierNameTextBox
        If .ContactLogID.HasValue Then
          .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ContactLog.Fields.SUPPLIERNAME)
        ' For example, a new record spawned with SupplierID 42 gets its name from
        ' Supplier.Get(42). With neither ID, the box keeps its current value, which is blank after
        ' the first-pass clear.
        ElseIf .SupplierID.HasValue Then
          .SupplierNameTextBox.Value = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(DAL.Silos.Supplier.Fields.SUPPLIERNAME)
        End If


      End With
      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' We set _IsDirty because there can be a DBChange from child screens that originated 
      ' from this screen (eg adding a Car to a Job injects a DBChange to the parent)
      ' We therefore must make sure that the DBChange does not make us dirty
      IsDirty = False

    End Sub

    ''' <summary>
    ''' Records whatever the three date pickers hold at call time as their InitialValue, so calling
    ''' it after RefreshControls captures the loaded or defaulted dates.
    ''' </summary>
    Public Sub SetControlInitialValues()
      With _cfg.Fields
        CType(.ActionDateDatePicker, DateTimePicker).InitialValue = CType(.ActionDateDatePicker, DateTimePicker).Value
        .AddedDateTimeDateTimePicker.InitialValue = .AddedDateTimeDateTimePicker.Value
        .CompletedDateTimeDateTimePicker.InitialValue = .CompletedDateTimeDateTimePicker.Value
      End With
    End Sub

    ''' <summary>
    ''' Joins any collected messages with line breaks into one message box, and returns True only
    ''' when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields

        Dim strErrors As New List(Of String)
        If strErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, strErrors))

        Return (strErrors.Count = 0)
      End With
    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields
        ' ContactLogID is Nothing for a new record and holds the existing ID otherwise. SupplierID
        ' is sent alongside the control values.
        Dim arg As ProcResult = RENNONOR.DataLayer.ContactLog_Supplier.Save( _
                             .ActionByUIDComboBox.SelectedValue _
                          , CType(.ActionDateDatePicker, DateTimePicker).Value _
                          , .ActionPriorityIDComboBox.SelectedValue _
                          , .AddedByUIDComboBox.SelectedValue _
                          , .AddedDateTimeDateTimePicker.Value _
                          , .CompletedByUIDComboBox.SelectedValue _
                          , .CompletedDateTimeDateTimePicker.Value _
                          , .ContactLogID _
                          , .ContactNameTextBox.Value _
                          , .NotesTextBox.Value _
                          , .SubjectTextBox.Value _
                          , .SupplierID)

        If arg.Success Then
          ' Storing the returned ID switches the screen to edit mode, so the next RefreshControls
          ' loads the saved row instead of applying new-record defaults.
          .ContactLogID = arg.ReturnValue
          ' We set _IsDirty because there can be a DBChange from child screens that originated 
          ' from this screen (eg adding a Car to a Job injects a DBChange to the parent)
          ' We therefore must make sure that the DBChange does not make us dirty
          IsDirty = False
        Else
          ' Only non-validation failures are logged. The user message is shown in both cases, and
          ' IsDirty is left as it was.
          If arg.IsNotValidation Then MainForm.LogScreenProcResultError(arg)
          MessageBoxHelper.ShowOK(arg.UserErrorMessage)
        End If

        ' This flag is copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = arg.HasRowVersionValidation
        Return arg.Success

      End With

    End Function

    Public Function Delete() As Boolean

      ' Deletes by the current ContactLogID. A failure is logged and reported the same way as in
      ' Main_Save, and the method returns False.
      Dim arg As ProcResult = RENNONOR.DataLayer.ContactLog.Delete(_cfg.Fields.ContactLogID)
      If arg.Success Then
        Return True
      Else
        If arg.IsNotValidation Then MainForm.LogScreenProcResultError(arg)
        MessageBoxHelper.ShowOK(arg.UserErrorMessage)
        Return False
      End If

    End Function

#End Region

  End Class
End Namespace
