' Binds a pick list editor's controls to cached data and saves them back. RefreshControls resets
' the controls when the configuration is not initialised. It then loads both depot combo boxes
' from location lists kept in SCREENDATA, and copies stored values from SCREENDATA.CacheItem when
' a PickListID is present. Main_PreSave gathers validation messages, and Main_Save passes the
' control values to the data layer and stores the returned ID in the shared Fields object. Fields
' comes from the Configuration passed in, so the binder and the screen work on the same controls
' and IDs.
Namespace PickList.Editor
    Public Class DataBinder

        ''' <summary>
        ''' Shared configuration whose Fields, IsInitialised, IsAbortAndClose and
        ''' HasRowVersionValidation are read or written here.
        ''' </summary>
        Private ReadOnly _cfg As Main.Screens.PickList.Editor.Configuration
        ''' <summary>
        ''' Cleared after a completed refresh and after a successful save; nothing in this class
        ''' sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Main.Screens.PickList.Editor.Configuration)
            MyBase.New
            Me._cfg = configuration
            Me.IsDirty = False
        End Sub

        Private Sub LoadScreenData()

        End Sub

        Public Sub RefreshControls()
            With Me._cfg.Fields
                ' Event suppression is a global setting, so the Finally block switches it off
                ' again even when a data load throws.
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try
                If Not Me._cfg.IsInitialised Then
                    .PickListID = Nothing
                    .StockTypeID = Nothing
                    .FromLocationIDComboBox.SelectedValue = Nothing
                    .NotesTextBox.Value = Nothing
                    .ToLocationIDComboBox.SelectedValue = Nothing
                    .PopulateWithSuggestionCheckBox.IsChecked = False
                End If

                LoadScreenData()

                ' Returning here skips the IsDirty reset after the Try block, though the Finally
                ' still clears suppression.
                If Me._cfg.IsAbortAndClose Then
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Return
                End If

                ' An existing pick list takes its stock type from the cached record, while a new,
                ' uninitialised one gets 1 below.
                If .PickListID IsNot Nothing Then
                    .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PickList.Fields.STOCKTYPEID)
                End If

                If .PickListID Is Nothing AndAlso Not Me._cfg.IsInitialised Then
                    .StockTypeID = 1
                End If

                ' The first flag is True only for a new pick list. A failed load throws
                ' ScreenDataException, which leaves the method once the Finally block has run.
                SCREENDATA.FromLocationIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(.PickListID Is Nothing, False, True, True, False, True, False, False)
                If Not SCREENDATA.FromLocationIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.FromLocationIDComboBox_CACHEITEM)
                .FromLocationIDComboBox.Initialize(SCREENDATA.FromLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
                If .PickListID IsNot Nothing Then
                    .FromLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PickList.Fields.FROMLOCATIONID)
                End If

                If .PickListID IsNot Nothing Then
                    .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PickList.Fields.NOTES)
                End If

                SCREENDATA.ToLocationIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(.PickListID Is Nothing, False, True, True, False, True, False, False)
                If Not SCREENDATA.ToLocationIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.ToLocationIDComboBox_CACHEITEM)
                .ToLocationIDComboBox.Initialize(SCREENDATA.ToLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
                If .PickListID IsNot Nothing Then
                    .ToLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PickList.Fields.TOLOCATIONID)
                End If

                ' Together with the next block, this unchecks the box whenever the configuration
                ' is not initialised, whether or not a PickListID exists.
                If .PickListID IsNot Nothing Then
                    If Not Me._cfg.IsInitialised Then
                        .PopulateWithSuggestionCheckBox.IsChecked = False
                    End If
                End If

                If .PickListID Is Nothing Then
                    If Not Me._cfg.IsInitialised Then
                        .PopulateWithSuggestionCheckBox.IsChecked = False
                    End If
                End If
                Finally
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try
                Me.IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Function Main_PreSave() As Boolean
            ' Messages are joined with newlines into a single dialog, and the function returns
            ' True only when the list is empty.
            Dim errors As New System.Collections.Generic.List(Of String)
            With Me._cfg.Fields

                If errors.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
                End If
                Return errors.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With Me._cfg.Fields

                ' A Nothing PickListID is passed as is. On success the returned value becomes the
                ' ID, so a later RefreshControls reads from the cached record instead of resetting
                ' to defaults.
                Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList.Save(.FromLocationIDComboBox.SelectedValue, .PickListID, .PopulateWithSuggestionCheckBox.IsChecked, .StockTypeID, .ToLocationIDComboBox.SelectedValue, .NotesTextBox.Value)

                If procResult.Success Then
                    .PickListID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Validation failures are only shown to the user, while other failures are
                    ' also logged with the method name.
                    If procResult.IsNotValidation Then
                        QUAVIRA.Main.MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PickList\PickList.Editor\DataBinder.vb", "Main_Save")
                    End If
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(), False)
                End If

                ' Copied on success and failure alike, so the configuration reflects the latest
                ' save attempt.
                Me._cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success
            End With
        End Function
    End Class
End Namespace
