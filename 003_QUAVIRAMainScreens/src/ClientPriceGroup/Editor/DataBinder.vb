Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ClientPriceGroup.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration
      IsDirty = False

    End Sub

    ''' <summary>
    ''' Throws ScreenDataException when the lookup fails or does not return exactly one row. The
    ''' callers' Catch blocks turn this into abort-and-close.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .ClientPriceGroupID.HasValue Then

          'Load Everything Based On Screen Filter
          Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.ClientPriceGroup.Get(ClientPriceGroupID:=.ClientPriceGroupID)
          If Not screenCacheItem.Success Then
            Throw New ScreenDataException(screenCacheItem, False)
          End If

          If Not screenCacheItem.IsSingleRow Then
            Throw New ScreenDataException(screenCacheItem, True)
          End If

          SCREENDATA.CacheItem = screenCacheItem

        Else

          ' With no ID (creating), the cached data is cleared so no earlier record's values are
          ' read.
          SCREENDATA.CacheItem = Nothing

        End If

      End With

    End Sub

    ''' <summary> Loads all the relevant information (based on Spawn parameters) from the Database and populates ALL the fields on the screen </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        'Suppress Events Whilst Setting Bound Values
        WFSV.IsSuppressEvents = True
        Try

        'Reset all controls
        If Not _cfg.IsInitialised Then

          'Reset/Set Variables
          .ClientPriceGroupID = Nothing

          .ClientPriceGroupNameTextBox.Value = Nothing

          'Set in Edit Mode If "Not Creating"
          .ClientPriceGroupID = _cfg.SpawnParameters.ClientPriceGroupID

        End If

        'Get Session Variables and Values from screen (based on screen spawn parameters)
        LoadScreenData()
        ' Events are switched back on before the early exit.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        'Sets All Object That Need Setting Based On Screen Parameters If "Not Creating" (i.e. in "Edit Mode")
        If .ClientPriceGroupID.HasValue Then
          .ClientPriceGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME)
        End If

        Finally
        'UnSuppress Events Whilst Setting Bound Values
        WFSV.IsSuppressEvents = False
        End Try

        'Set Dirty Flag
        IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim messages As New List(Of String)

        ' No pre-save checks are added, so this always returns True.
        If messages.Count > 0 Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages), False)
        End If

        Return (messages.Count = 0)

      End With

    End Function

    Public Function Main_Save() As Boolean

      Dim saveResult As ProcResult

      With _cfg.Fields

        saveResult = RENNONOR.DataLayer.ClientPriceGroup.Save(.ClientPriceGroupID,
                                                          .ClientPriceGroupNameTextBox.Value)

        If saveResult.Success Then
          ' Taking the returned ID turns a new record into the saved row for any later save.
          .ClientPriceGroupID = saveResult.ReturnValue
          IsDirty = False
        Else
          ' Validation failures are only shown to the user. Other failures are also logged.
          If saveResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(saveResult)
          End If
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(saveResult.UserErrorMessage(), False)
        End If

        ' This is recorded whether or not the save succeeded.
        _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

        Return saveResult.Success
      End With

    End Function

  End Class

End Namespace
