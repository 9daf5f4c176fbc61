' This class runs the bonded pick list editor screen: it handles shortcut keys and field-change
' events, tracks whether there are unsaved changes, decides which controls are editable, and
' carries out save and cancel. All of its work goes through the Configuration passed to the
' constructor, which holds the Fields, DataBinder, dialog form and abort flag. A field change
' usually marks the DataBinder dirty and calls Main_RefreshControlPermissions, which enables Save
' only when Main_IsValid passes. Changes that affect other fields also call RefreshState, which
' builds a State snapshot and makes dependent controls read-only. Handlers wrapped in Try record
' any exception with SetAbortAndClose, and their Finally block hands the screen to
' MainForm.ScreenCriticalError once an abort has been flagged.
Imports QUAVIRA.Main.Screens.BondedPickList.Editor.SCREENDATA
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Main.Screens.BondedPickList.Editor
Imports QUAVIRA.Main.Screens.BondedPickList.Editor.CustomMethodResults
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants.WinFormsConstants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Silos.SiloFieldMessageHelpers

Namespace BondedPickList.Editor
''' <summary>
''' The only data kept here is the last State snapshot; every field value lives in the shared
''' Configuration.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor; every handler reads and writes screen data through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Nothing until RefreshState first runs, and replaced as a whole on each later call.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Gives the snapshot from the most recent RefreshState, not live field values, so it can lag
    ''' behind edits made since then.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Maps F7 and F8 to _cfg.SelectNextControl (with False and True), F12 and F11 to highlighting
    ''' Save and Cancel, and Alt+S and Alt+C to running save or cancel. Any other key falls through
    ''' and nothing happens.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try

            With _cfg
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) : Exit Sub
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) : Exit Sub
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight() : Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The Alt shortcuts act only when the button's current permission is Edit, so
                    ' a disabled Save cannot be started from the keyboard.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight() : Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With

        Catch ex As ScreenDataException

            ' The second optional argument is left out; the exception passes on its own error
            ' type, parameter text and user-facing message.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            ' Finally also runs after the Exit Sub branches above, so the abort check happens on
            ' every path out of the handler.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the client selector dialog and copies the chosen client's ID and name into the screen.
    ''' Main_IsActive is True only for a new record, meaning BondedPickListID has no value. This
    ''' handler has no Try block, so any exception goes to the caller.
    ''' </summary>
    Public Sub ClientIDSelectorButton_Click(sender As Object, e As System.EventArgs)

        With _cfg.Fields

            Dim selectorResult = MainForm.OpenDialog(
                    GetType(Client.Selector.Configuration),
                    New Client.Selector.SpawnParameters With {
                        .Main_IsActive = Not (_cfg.Fields.BondedPickListID.HasValue),
                        .ClientID = Nothing
                    }
                )

            ' If the dialog is cancelled, the current client is left as it was.
            If selectorResult.Result = Windows.Forms.DialogResult.Cancel Then Exit Sub

            Dim oldClientID = .ClientID

            ' Events are suppressed while the ID and display text are written, so the change
            ' handler is not raised here; it is called explicitly below, and only when the ID
            ' really changed.
            WFSV.IsSuppressEvents = True
            .ClientID = DirectCast(selectorResult.Fields, Client.Selector.Fields).ClientID
            .ClientIDSelector.Value = DirectCast(selectorResult.Fields, Client.Selector.Fields).ClientName
            WFSV.IsSuppressEvents = False

            ' For nullable values, <> gives Nothing when either side is empty, and If treats that
            ' as False. The two HasValue clauses cover those cases. For example, old Nothing and
            ' new 5 fails the first test but passes the second; Nothing and Nothing passes none.
            If (oldClientID <> .ClientID) OrElse (Not oldClientID.HasValue AndAlso .ClientID.HasValue) OrElse (oldClientID.HasValue AndAlso Not .ClientID.HasValue) Then

                _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)

            End If

        End With

    End Sub
    ''' <summary>
    ''' Copies the notes and subtitle text from the related pick list, or clears both when there is
    ''' no related ID. It then refreshes State, because a related list locks the type, client and
    ''' from-location controls.
    ''' </summary>
    Public Sub RelatedBondedPickListID_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' Notes
                If .RelatedBondedPickListID.HasValue Then
                    ' The related record is fetched separately for the notes and for the subtitle
                    ' below, so there are two data-layer calls.
                    .NotesTextBox.Value = RENNONOR.DataLayer.BondedPickList.Get(.RelatedBondedPickListID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.NOTES, True)
                Else
                    .NotesTextBox.Value = Nothing
                End If
                ' Called directly so the notes change marks the form dirty and refreshes
                ' permissions, whether or not setting Value raises the event itself.
                NotesTextBox_TextChanged(sender, e)

                ' RelatedBondedPickListSubtitleTextTextBox
                If .RelatedBondedPickListID.HasValue Then
                    .RelatedBondedPickListSubtitleTextTextBox.Value = RENNONOR.DataLayer.BondedPickList.Get(.RelatedBondedPickListID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.SUBTITLETEXT, True)
                Else
                    .RelatedBondedPickListSubtitleTextTextBox.Value = Nothing
                End If

                ' State
                RefreshState()

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' When the type changes, the to-location list is reloaded for that type, and the client, from
    ''' location and to location are cleared. The handler then marks the form dirty and refreshes
    ''' permissions and State.
    ''' </summary>
    Public Sub BondedPickListTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try

            With _cfg.Fields

                ' ToLocationID
                .ToLocationIDComboBox.SelectedValue = Nothing
                ' With a type selected, to-location becomes editable and its list is filled from
                ' locations filtered by that type. A failed fetch throws a ScreenDataException,
                ' which the catch below turns into an abort.
                If .BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ToLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit
                    SCREENDATA.ToLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByBondedPickListType.Get(.BondedPickListTypeIDComboBox.SelectedValue)
                    If Not SCREENDATA.ToLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ToLocationIDComboBox_CACHEITEM, False, False)
                    ' Events are suppressed during Initialize so loading the list does not raise
                    ' ToLocationIDComboBox_SelectedValueChanged partway through.
                    WFSV.IsSuppressEvents = True
                    .ToLocationIDComboBox.Initialize(
                        SCREENDATA.ToLocationIDComboBox_CACHEITEM.Data,
                        QUAVIRA.Common.DAL.Silos.Location_ByBondedPickListType.Fields.LOCATIONID,
                        QUAVIRA.Common.DAL.Silos.Location_ByBondedPickListType.Fields.LOCATIONNAME
                    )
                    WFSV.IsSuppressEvents = False
                Else
                    ' With no type, to-location is made read-only through its dependency
                    ' permission, and the list that is already loaded is not touched.
                    .ToLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' ClientID
                If .BondedPickListTypeIDComboBox.SelectedValue Is Nothing Then .ClientID = Nothing
                ' The paired Is Nothing / IsNot Nothing lines do the same thing in both branches,
                ' so any type change clears the client (and refreshes its display text), the from
                ' location and the to location.
                If .BondedPickListTypeIDComboBox.SelectedValue Is Nothing Then _cfg.DataBinder.ClientIDSelector_SetDisplayValue()
                If .BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing Then .ClientID = Nothing
                If .BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing Then _cfg.DataBinder.ClientIDSelector_SetDisplayValue()

                ' FromLocationID
                If .BondedPickListTypeIDComboBox.SelectedValue Is Nothing Then .FromLocationIDComboBox.SelectedValue = Nothing
                If .BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing Then .FromLocationIDComboBox.SelectedValue = Nothing

                ' ToLocationID
                If .BondedPickListTypeIDComboBox.SelectedValue Is Nothing Then .ToLocationIDComboBox.SelectedValue = Nothing
                If .BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing Then .ToLocationIDComboBox.SelectedValue = Nothing

                ' Standard
                _cfg.DataBinder.IsDirty = True
                ' Permissions are refreshed before RefreshState, so State reads the flags of the
                ' newly selected type's row.
                Main_RefreshControlPermissions(UserInteractionType.Initialize)
                RefreshState()

            End With


        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Only marks the form dirty and refreshes permissions; State does not depend on the client, so
    ''' it is not rebuilt.
    ''' </summary>
    Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields

                ' Standard
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Initialize)

            End With


        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the standard dirty and permission steps first, then the custom hook. A result flagged
    ''' as a ScreenDataException is rethrown into the abort path, and a plain message is shown in an
    ''' OK box.
    ''' </summary>
    Public Sub FromLocationIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try

            With _cfg.Fields

                ' Standard
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Initialize)

                ' Custom Dependencies
                _cfg.CustomMethodResult = _cfg.CustomMethods.FromLocationIDComboBox_SelectedValueChanged(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Notes do not affect validity or State; this only marks the form dirty and refreshes
    ''' permissions.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As System.EventArgs)
        Try

            With _cfg.Fields

                ' Standard
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Initialize)

            End With


        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' To location is not part of Main_IsValid, so this only marks the form dirty and refreshes
    ''' permissions.
    ''' </summary>
    Public Sub ToLocationIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try

            With _cfg.Fields

                ' Standard
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Initialize)

            End With


        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the modal permissions of the Save and Cancel buttons. Save gets Edit only when
    ''' Main_IsValid passes, and Disabled otherwise; Cancel always gets Edit.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' RCP Rule Definition: BondedPickList.MAIN.RCP built from FirstPass

        Static _Main_RCP_FormMode As Boolean
        Dim _Main_RCP_NewMode As PermissionType
        Dim _Main_RCP_EditMode As PermissionType

        With _cfg.Fields

            ' Initialization
            Dim newFormMode = True ' Used instead of RefreshAllDependencies since I seem to need it to be called again when an RCP change triggers a field value changing.
            ' newFormMode is fixed at True, so the Static flag changes only on the first call, and
            ' only the valid test decides whether Save is enabled.
            Dim newValid = True

            ' Not Valid checks
            If Not Main_IsValid() Then newValid = False

            ' Perform Dependencies
            If newFormMode <> _Main_RCP_FormMode Then
                _Main_RCP_FormMode = newFormMode
                If newFormMode Then
                    _Main_RCP_NewMode = PermissionType.ReadOnly
                    _Main_RCP_EditMode = PermissionType.Disabled
                Else
                    _Main_RCP_NewMode = PermissionType.Edit
                    _Main_RCP_EditMode = PermissionType.Edit
                End If
            End If

            ' Control Permissions
            If (newFormMode) AndAlso (newValid) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Because newFormMode is True, the Cancel caption is always set to "&Cancel"; the
            ' ampersand underlines C, which matches the Alt+C shortcut.
            If (Not newFormMode) Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

        End With

    End Sub
    ''' <summary>
    ''' A record is valid only when both a type and a from location are chosen; client and to
    ''' location are optional. For example, with a type chosen but no from location, this returns
    ''' False and Save is disabled.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields

            If (.BondedPickListTypeIDComboBox.SelectedValue Is Nothing) Then Return False
            If (.FromLocationIDComboBox.SelectedValue Is Nothing) Then Return False

            Return True ' No Invalid conditions matched

        End With
    End Function

#Region "State"
    ''' <summary>
    ''' The State arguments are positional, in this order: new record, type without client, type
    ''' without to-location, existing record, no type, has related list. AndAlso makes sure
    ''' SelectedDataRow is read only when a type is selected. Each row flag is checked against False
    ''' with ExactMatch.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields

            Return New State(
              (.BondedPickListID.HasValue = False) _
            , (.BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing AndAlso (ExactMatch(.BondedPickListTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(QUAVIRA.Common.DAL.Silos.BondedPickListType.Fields.HASCLIENT), False))) _
            , (.BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing AndAlso (ExactMatch(.BondedPickListTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(QUAVIRA.Common.DAL.Silos.BondedPickListType.Fields.HASTOLOCATION), False))) _
            , (.BondedPickListID.HasValue = True) _
            , (.BondedPickListTypeIDComboBox.SelectedValue Is Nothing) _
            , (.RelatedBondedPickListID.HasValue = True)
            )

        End With
    End Function

    ''' <summary>
    ''' Rebuilds State, then resets each control's state permission, sets ReadOnly wherever a rule
    ''' matches, and applies the result. The rules can only add restrictions, so when several match,
    ''' the control stays read-only. For example, a related list locks the type, client, client
    ''' button and from location.
    ''' </summary>
    Public Sub RefreshState()
        Try

            With _cfg.Fields

                ' Set new State
                _currentState = GetState()
                ' The reset clears locks left by the previous State; without it, removing a
                ' related list would leave its controls read-only.
                .MainSaveButton.ControlPermissions.ResetState()
                .BondedPickListTypeIDComboBox.ControlPermissions.ResetState()
                .ClientIDSelector.ControlPermissions.ResetState()
                .ClientIDSelector_Button.ControlPermissions.ResetState()
                .FromLocationIDComboBox.ControlPermissions.ResetState()
                .ToLocationIDComboBox.ControlPermissions.ResetState()

                ' Apply State to Other Controls
                If (_currentState.HasRelatedBondedPickListID = True) Then
                    .BondedPickListTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.BondedPickListTypeID_HasNoClient Then
                    .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.BondedPickListTypeID_HasNoClient Then
                    .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If (_currentState.HasNoBondedPickListTypeID = True) Then
                    .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If (_currentState.HasNoBondedPickListTypeID = True) Then
                    .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.HasRelatedBondedPickListID Then
                    .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.HasRelatedBondedPickListID Then
                    .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If (_currentState.HasNoBondedPickListTypeID = True) Then
                    .FromLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.HasRelatedBondedPickListID Then
                    .FromLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.BondedPickListTypeID_HasNoToLocation Then
                    .ToLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.HasNoBondedPickListTypeID Then
                    .ToLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                ' Permissions are applied only after every rule has been checked, so each control
                ' is updated once with its combined result. Save is reset and applied here, but no
                ' State rule changes it.
                .BondedPickListTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .FromLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .ToLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()


            End With


        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception


            _cfg.SetAbortAndClose(ErrorType.UnspecifiedError, , ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Checks the Save permission again, since Alt+S also calls this. It then lets Main_PreSave
    ''' stop the save, and runs Main_Save. After a successful save, the dialog closes with OK when
    ''' IsCloseOnSave is set; otherwise the screen is reinitialised through _cfg.Refresh.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

        Dim result As Boolean = True
        Dim displayMessages As Boolean = True
        Dim valueChanged As Boolean = False

        With _cfg.Fields

            ' Leave if there's no permission due to data restrictions
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Edit Then Exit Sub

            ' Pre
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub ' Custom

            ' Save
            result = _cfg.DataBinder.Main_Save()
            ' valueChanged and displayMessages are local values; displayMessages is always True,
            ' so the message checks below depend only on result.
            If result Then valueChanged = True

            ' Messages
            If result And displayMessages Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
            ' When IsCloseOnSave is off, Refresh runs either in the ElseIf above or here,
            ' depending on IsResetOnSave. With both IsCloseOnSave and IsResetOnSave on,
            ' DialogResult is set to OK and Refresh still runs here.
            If result And displayMessages AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Only sets DialogResult to Cancel and leaves closing to the owning dialog. Unsaved changes
    ''' are discarded without checking the dirty flag.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub

End Class
End Namespace
