' Moves data between the data layer and the editor's controls. RefreshControls loads the user's
' record and the location list into the fields with events suppressed. Main_PreSave and Main_Save
' then write the chosen location back for the user. IsDirty is shared with BusinessLogic: a
' combobox change sets it, and a reload or successful save clears it, which in turn controls
' whether Save is editable. Data-layer failures during loading are thrown as ScreenDataException,
' which Configuration.Refresh catches to abort the screen.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers

Namespace DBUser_CurrentLocation.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' True from a user change until the next load or successful save.
    ''' </summary>
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration

      IsDirty = False

    End Sub

#Region "Data Loading Procedures"
    ''' <summary>
    ''' With no DBUserID, the cached record is set to Nothing, and later reads are guarded by
    ''' DBUserID.HasValue.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields


        If .DBUserID.HasValue Then


          Dim cacheItemresult = RENNONOR.DataLayer.DBUser.Get(.DBUserID)
          If cacheItemresult.Success = False Then
            Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItemresult)
          End If
          ' Any result that is not exactly one row is rejected, for example an id that matches no
          ' user.
          If cacheItemresult.IsSingleRow = False Then
            Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItemresult, True, False)
          End If

          SCREENDATA.CacheItem = cacheItemresult

        Else
          SCREENDATA.CacheItem = Nothing
        End If


      End With


    End Sub
#End Region

    Sub RefreshControls()


      With _cfg.Fields

        ' The Finally block below turns event suppression off again even when an exception
        ' escapes.
        WFSV.IsSuppressEvents = True
        Try

        ' This runs only on first load or after IsInitialised is cleared. Otherwise the current
        ' DBUserID is kept, for example the id returned by a save.
        If Not _cfg.IsInitialised Then
          .DBUserID = Nothing
          .DisplayName = Nothing
          .CurrentLocationIDComboBox.SelectedValue = Nothing
          .UserNameTextBox.Value = Nothing

          .DBUserID = _cfg.SpawnParameters.DBUserID

        End If

        LoadScreenData()


        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If


        If .DBUserID.HasValue Then
          .DisplayName = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.DBUser.Fields.DISPLAYNAME)
        End If

        ' The location list is fetched on every reload, and a failed fetch aborts the screen like
        ' a failed user read.
        SCREENDATA.CurrentLocationIDComboBox_CACHEITEM = _
          RENNONOR.DataLayer.Location_SimpleList.Get(True, False, True, True, False, True, True, False)

        If SCREENDATA.CurrentLocationIDComboBox_CACHEITEM.Success = False Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.CurrentLocationIDComboBox_CACHEITEM)
        End If


        ' The list is bound before SelectedValue is set below, so the stored location id has items
        ' to match.
        .CurrentLocationIDComboBox.Initialize(SCREENDATA.CurrentLocationIDComboBox_CACHEITEM.Data,
                                              Location_SimpleList.Fields.LOCATIONID,
                                              Location_SimpleList.Fields.LOCATIONNAME)


        If .DBUserID.HasValue Then
          .CurrentLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)
        End If

        If .DBUserID.HasValue Then
          .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.DBUser.Fields.USERNAME)
        End If

        WFSV.IsSuppressEvents = False

        ' Reset last, so values set during loading never leave the screen dirty.
        IsDirty = False
        Finally
          WFSV.IsSuppressEvents = False
        End Try

      End With


    End Sub

    ''' <summary>
    ''' Called by ShowScreen after Refresh.
    ''' </summary>
    Sub SetControlInitialValues()
    End Sub

    Function GetScreenSubTitle() As String

      Return _cfg.Fields.DisplayName

    End Function

#Region "Main Save Procedures"
    ''' <summary>
    ''' Handles any field level validation on the record that are not handled by validation within the business layer.
    ''' </summary>
    ''' <returns>Returns false if any validation fails and a final attempt at saving should not proceed.</returns>
    ''' <remarks></remarks>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        'Purpose is to create the error messages and return whether there are any error messages or not
        Dim validationMessageList As New List(Of String)


        'Purpose is to show the validation message box and return whether there are any validations or not
        If validationMessageList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessageList), False)
        End If

        Return (validationMessageList.Count = 0)

      End With

    End Function

    ''' <summary>
    ''' Sends the selected location and user id to the data layer, and returns whether the call
    ''' succeeded.
    ''' </summary>
    Function Main_Save() As Boolean

      With _cfg.Fields


        Dim saveResult = RENNONOR.DataLayer.DBUser_UpdateCurrentLocation.Execute( _
                                                                      .CurrentLocationIDComboBox.SelectedValue, .DBUserID _
                                                               )

        If saveResult.Success Then

          ' BusinessLogic copies this returned id into SpawnParameters before reloading.
          .DBUserID = saveResult.ReturnValue

          IsDirty = False

        Else

          ' Failures that are not validation failures are also logged; every failure shows its
          ' user message.
          If saveResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(saveResult)
          End If

          MessageBoxHelper.ShowOK(saveResult.UserErrorMessage())

        End If

        ' Copied on both success and failure.
        _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

        Return saveResult.Success

      End With

    End Function

#End Region

  End Class

End Namespace
