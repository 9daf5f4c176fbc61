' Holds the region editor's screen behaviour: keyboard shortcuts, reactions to field edits,
' validation, button permissions and the save, cancel and delete actions. Each field edit handler
' marks the DataBinder dirty and then recalculates which of Save, Cancel and Delete are available,
' so dirtiness and validity drive the buttons. The add-or-edit State comes from whether a RegionID
' exists and is cached by RefreshState. Saving runs DataBinder pre-save and save, then the
' Configuration's close, stay or reset options, then a child-region refresh. Handler failures go
' to the Configuration's abort handling, and a critical screen error is raised whenever an abort
' is flagged.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.CONSTANTS
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace Region.Editor

Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Set only by RefreshState and read back through CurrentState, so it reflects the fields as
    ''' they were at the last refresh rather than live values.
    ''' </summary>
    Dim _currentState As State
    ''' <summary>
    ''' Last DataBinder.IsDirty value seen by Main_RefreshControlPermissions; it starts False and is
    ''' updated only when the dirty flag changes.
    ''' </summary>
    Private _lastIsDirty As Boolean

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Maps keys to screen actions: F7 and F8 move focus backward and forward through tab stops,
    ''' F12 and F11 highlight Save and Cancel, and Alt+S or Alt+C run the Save or Cancel handler
    ''' only when that button currently has full access.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg

                If e.KeyCode = Keys.F7 Then
                    .SelectNextControl(.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    .SelectNextControl(.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    .Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                        .Fields.MainSaveButton.Select()
                        ' The handler is reached through the Configuration with Nothing arguments;
                        ' neither click handler reads sender or e.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With

        Catch exScreen As ScreenDataException
            ' Screen data errors pass their own error type and messages, other exceptions pass a
            ' fixed code, and the Finally block raises the critical error whenever an abort has
            ' been flagged.
            _cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Halt the program execution if required.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
        End Try

    End Sub

#Region "Field Events"

    ''' <summary>
    ''' Copies three values from the parent region record: the parent's child region type becomes
    ''' this region's type, and the parent's name and child type name fill the display text boxes.
    ''' When ParentRegionID is Nothing all three are cleared, which makes Main_IsValid fail and
    ''' hides Save.
    ''' </summary>
    Public Sub ParentRegionID_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' Populate some fields that depend on the value of this field.

                .RegionTypeID = If(.ParentRegionID IsNot Nothing, RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionID, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Region.Fields.CHILDREGIONTYPEID, True), Nothing)

                .ParentRegionNameTextBox.Value = If(.ParentRegionID IsNot Nothing, RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionID, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Region.Fields.REGIONNAME, True), Nothing)
                .RegionTypeNameTextBox.Value = If(.ParentRegionID IsNot Nothing, RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionID, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Region.Fields.CHILDREGIONTYPENAME, True), Nothing)

                ' Marked dirty before the permission refresh so Save and the Cancel caption
                ' reflect this change.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)

            End With

        Catch exScreen As ScreenDataException
            _cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Halt the program execution if required.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
        End Try

    End Sub

    ' Standard Mandatory and Permissions Handling done for each field.

    Public Sub RegionCodeTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' The dirty flag must be set before Main_RefreshControlPermissions reads it: with
                ' a clean form Save is hidden, and refreshing first would leave it hidden after
                ' the edit.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)

            End With

        Catch exScreen As ScreenDataException
            _cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Halt the program execution if required.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
        End Try

    End Sub

    Public Sub RegionNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.None)

            End With

        Catch exScreen As ScreenDataException
            _cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Halt the program execution if required.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Recomputes button availability from the dirty flag, Main_IsValid and RegionID. Save gets
    ''' full access only when the form is both dirty and valid, Cancel is always available and reads
    ''' Cancel while changes are pending, and Delete appears only for an existing region. Example:
    ''' typing a name on a new region with a parent chosen gives dirty True, valid True and RegionID
    ''' Nothing, so Save shows and Delete stays hidden.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        Dim permissionTypeFromIsDirty As PermissionType
        Dim permissionTypeFromIsDirtyOpposite As PermissionType
        Dim isFormValid As Boolean

        With _cfg.Fields

            ' I think we want to do it regardless how we got here.
            isFormValid = True
            ' Validity is checked on every call, whatever interaction type is passed in.
            If Not Main_IsValid() Then isFormValid = False

            If _cfg.DataBinder.IsDirty <> _lastIsDirty Then

                _lastIsDirty = _cfg.DataBinder.IsDirty

                If _cfg.DataBinder.IsDirty Then
                    permissionTypeFromIsDirty = PermissionType.ReadOnly
                    permissionTypeFromIsDirtyOpposite = PermissionType.NonDisplay
                Else
                    permissionTypeFromIsDirty = PermissionType.FullAccess
                    permissionTypeFromIsDirtyOpposite = PermissionType.FullAccess
                End If

            End If

            If _cfg.DataBinder.IsDirty AndAlso isFormValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NonDisplay
            End If

            If _cfg.DataBinder.IsDirty Then
                .MainCancelButton.Caption = "&Cancel"
            Else
                ' With no pending changes the Cancel button goes back to its default caption.
                .MainCancelButton.ResetCaption()
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess

            If .RegionID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.NonDisplay
            End If

        End With

    End Sub

    ''' <summary>
    ''' Requires a region name, a region type ID and a region type name, using Is Nothing tests
    ''' only. The two type values are filled by the parent lookup in ParentRegionID_TextChanged, so
    ''' clearing the parent fails this check.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If .RegionNameTextBox.Value Is Nothing Then
                Return False
            End If
            If .RegionTypeID Is Nothing Then
                Return False
            End If
            If .RegionTypeNameTextBox.Value Is Nothing Then
                Return False
            End If

        End With

        Return True

    End Function

#Region "State Handling"

    Protected Function GetState() As State

        With _cfg.Fields

            ' Exactly one flag is True: Add while there is no RegionID yet, Edit once a RegionID
            ' exists.
            Return New State(Add:=.RegionID Is Nothing, Edit:=.RegionID IsNot Nothing)

        End With

    End Function

    ''' <summary>
    ''' Configuration.Refresh calls this after Main_RefreshControlPermissions, so the modal
    ''' permission types chosen there are already set when Save and Delete are reset and reapplied.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields


                _currentState = GetState()   ' Cache the values for the current state

                ' Set the state based buttons
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch exScreen As ScreenDataException
            _cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Halt the program execution if required.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me._cfg)
        End Try

    End Sub

#End Region


#Region "Button Click Handlers"

    ''' <summary>
    ''' Stops unless Save has full access and DataBinder.Main_PreSave agrees, then saves. On success
    ''' the dialog closes with OK when IsCloseOnSave is set (the default); otherwise it either
    ''' reloads on the saved RegionID or, with IsResetOnSave, reloads after post-save. Main_PostSave
    ''' runs after every successful save, even when the dialog result is already set to close.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim saved, doNavigationAway, navigateAway As Boolean
        saved = True
        doNavigationAway = True
        navigateAway = False

        With _cfg.Fields

            ' Is Save Permitted.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.FullAccess Then Exit Sub

            ' Pre Save Business Logic
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            ' Save Data off to permanent storage and navigate away.
            saved = _cfg.DataBinder.Main_Save()
            If saved Then navigateAway = True

            If saved And doNavigationAway Then

                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    ' Clearing IsInitialised makes Configuration.Refresh call RefreshControls
                    ' whatever the dirty flag says.
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.RegionID = .RegionID ' we are now staying in "edit" mode
                    _cfg.Refresh()
                End If

            End If

            If navigateAway Then

                ' A failed child-region refresh is reported by Main_PostSave in a message box; the
                ' save itself is not reversed here.
                _cfg.BusinessLogic.Main_PostSave()

            End If

            If saved And doNavigationAway Then

                ' This reload happens after Main_PostSave, unlike the stay-in-edit reload above,
                ' which runs before it.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End If

        End With

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            ' We perform no logic on this button.  This immediately closes the screen,
            ' discarding any updates made, returning the user to the previous screen.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With

    End Sub

    ''' <summary>
    ''' Only a Yes answer calls DataBinder.Delete, and the dialog closes with OK only when the
    ''' delete succeeds; otherwise it stays open on the record.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
                Dim success As Boolean = False
                success = _cfg.DataBinder.Delete

                If success Then _cfg.DialogForm.DialogResult = DialogResult.OK

            End If

        End With

    End Sub

#End Region

#Region "PostSave Event"

    ''' <summary>
    ''' Refreshes the ChildRegion data after a save. On failure, non-validation results are logged
    ''' to the main form, the user is shown the result's error message and False is returned;
    ''' success returns True.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean

        With _cfg.Fields

            Dim procResult As ProcResult
            Dim success As Boolean = True

            'refresh our ChildRegion table
            procResult = RENNONOR.DataLayer.ChildRegion_Refresh.Execute

            If Not procResult.Success Then

                success = False

                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage())

            End If

            Return success


        End With

    End Function

#End Region


End Class
End Namespace
