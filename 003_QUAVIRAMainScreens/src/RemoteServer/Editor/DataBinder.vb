Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace RemoteServer.Editor
  ''' <summary>
  ''' Loads the server and the server types into the controls and saves them back.
  ''' </summary>
  Public Class DataBinder

    ''' <summary>
    ''' The shared screen configuration. It gives access to Fields, SpawnParameters, IsInitialised
    ''' and HasRowVersionValidation.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set back to False after each refresh and after each successful save. Nothing in this class
    ''' sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Fills the SCREENDATA module. It holds the single server row when Fields has an ID, otherwise
    ''' Nothing, and in both cases the list of server types. A failed fetch throws
    ''' ScreenDataException. A fetch that returns no row or several rows throws one with its second
    ''' flag set.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .RemoteServerID.HasValue Then
          Dim ci = RENNONOR.DataLayer.RemoteServer.Get(.RemoteServerID)
          If Not ci.Success Then Throw New ScreenDataException(ci, False, False)
          If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True, False)
          SCREENDATA.CacheItem = ci
        Else
          SCREENDATA.CacheItem = Nothing
        End If

        ' The server types are fetched on every call, for both adding and editing, because
        ' RefreshControls re-initialises the combo from them each time.
        SCREENDATA.ServerTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.RemoteServerType.Get()
        If Not SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ServerTypeIDComboBox_CACHEITEM, False, False)
      End With
    End Sub

    ''' <summary>
    ''' Loads the data and pushes it into the controls with screen events suppressed, so the change
    ''' handlers wired by Controller do not fire while values are set. The Finally turns events back
    ''' on even if loading throws.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        Try

        ' Only the first refresh takes the ID from the spawn parameters. Later refreshes keep the
        ' ID already in Fields, which Main_Save replaces with the saved row's ID, so a refresh
        ' after adding a server loads the new row.
        If Not _cfg.IsInitialised Then .RemoteServerID = _cfg.SpawnParameters.RemoteServerID

        LoadScreenData()

        ' Binds the combo to the server types, with the type ID as the value and the type name as
        ' the text. This must run before SelectedValue is set below, or there would be no items to
        ' select.
        .ServerTypeIDComboBox.Initialize(SCREENDATA.ServerTypeIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.RemoteServerType.Fields.SERVERTYPEID, QUAVIRA.Common.DAL.Silos.RemoteServerType.Fields.SERVERTYPENAME)

        If .RemoteServerID.HasValue Then
          .ServerTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.RemoteServerType.Fields.SERVERTYPEID)
          .AdminNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.REMOTESERVERNAME)
          .ServerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.SERVERNAME)
          .PortTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.PORT)
          ' A null IsSecure column shows as unchecked.
          .IsSecureCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean?)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.ISSECURE).GetValueOrDefault()
          .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.USERNAME)
          .LoginPasswordTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.LOGINPASSWORD)
          .DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.DISPLAYNAME)
          .EmailSignatureTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.RemoteServer.Fields.EMAILSIGNATURE)
        ElseIf Not _cfg.IsInitialised Then
          .ServerTypeIDComboBox.SelectedValue = Nothing
          .AdminNameTextBox.Value = Nothing
          .ServerNameTextBox.Value = Nothing
          .PortTextBox.Value = Nothing
          .IsSecureCheckBox.IsChecked = False
          .UserNameTextBox.Value = Nothing
          .LoginPasswordTextBox.Value = Nothing
          .DisplayNameTextBox.Value = Nothing
          .EmailSignatureTextBox.Value = Nothing
        End If

        ' When editing, the subtitle shows the value just loaded into the name box. When adding,
        ' it shows the fixed text "New Remote Server".
        .HeaderPanelSubTitleLabel.Caption = If(.RemoteServerID.HasValue, .AdminNameTextBox.Value, "New Remote Server")

        Finally
        WFSV.IsSuppressEvents = False
        End Try
        ' Runs only when loading did not throw, so the screen starts clean after a successful
        ' refresh.
        Me.IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Has no body, so calling it changes nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Always returns True, so no check stands between the caller and Main_Save.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      Return True
    End Function

    ''' <summary>
    ''' Sends every control's value to the data layer in one call, where a null ID means a new row.
    ''' On success, the returned ID goes back into Fields, so a later save updates that row instead
    ''' of adding another. On failure, the user's message is shown. The row-version flag is copied
    ''' on both paths, and the success flag is returned.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' The arguments are positional, so their order must match the Save signature, not the
        ' screen order. Here display name comes before user name, and port comes after password.
        Dim result As ProcResult = RENNONOR.DataLayer.RemoteServer.Save(.RemoteServerID, .ServerTypeIDComboBox.SelectedValue, .AdminNameTextBox.Value, .ServerNameTextBox.Value,
                                                                       .DisplayNameTextBox.Value, .UserNameTextBox.Value, .LoginPasswordTextBox.Value, .PortTextBox.Value,
                                                                       .IsSecureCheckBox.IsChecked.GetValueOrDefault(), .EmailSignatureTextBox.Value)
        If result.Success Then
          .RemoteServerID = result.ReturnValue
          IsDirty = False
        Else
          ' Validation failures only show the message; any other failure is also logged.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)
        End If

        ' Copied even on success, which clears a flag left over from an earlier failed save.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With
    End Function

  End Class
End Namespace
