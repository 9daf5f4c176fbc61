' Drives an address editor screen: it marks the record dirty on each field edit, recomputes which
' buttons may be used, and runs the save, cancel and delete actions. Everything goes through the
' shared Configuration held in _cfg, which owns the field controls, the DataBinder with its
' IsDirty flag, and the dialog form. Field handlers set IsDirty and then call
' Main_RefreshControlPermissions, which sets modal permissions from the dirty and valid state. The
' postcode and client-update handlers also call RefreshState, which rebuilds a State snapshot and
' applies state permissions on top. Each event handler sends errors to SetAbortAndClose and, in
' its Finally block, raises ScreenCriticalError once the abort flag is set.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.QueuedItems
Imports QUAVIRA.Main.ScreenItems

Namespace Address_SalesOrderDelivery.Editor
Public Class BusinessLogic
    ''' <summary>
    ''' Shared screen context, set once in the constructor; every handler reads fields, the data
    ''' binder and the dialog through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region " Custom Code "

    ''' <summary>
    ''' Opens the postcode map; RefreshState makes this button ReadOnly while PostcodeTextBox has no
    ''' value.
    ''' </summary>
    Public Sub Main_ExtPostcodeMapButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Hands the URL from the fields to MainFormHelpers.ViewItem; nothing here checks the
            ' value before it is passed on.
            MainFormHelpers.ViewItem(.PostcodeUrl)
        End With
    End Sub

#End Region

#Region " Auto-Generated Code "

    ''' <summary>
    ''' Processes keys when key down.
    ''' </summary>
    Public Sub [KeyDown](e As System.Windows.Forms.KeyEventArgs)

        ' Each shortcut ends with Exit Sub, so only the first matching key is handled, and the
        ' Finally block still runs after it.
        Try

            With _cfg
                ' F7 and F8 call the same focus helper on the active control, differing only in
                ' the Boolean flag.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub
                End If
                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub
                End If
                ' F12 only highlights Save; Alt+S is the shortcut that actually saves.
                If e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub
                End If
                ' The comparison binds tighter than And, so this reads as Alt held and S pressed.
                ' Save runs only when the button currently has Full permission, and
                ' MainSaveButton_Click checks that permission again itself.
                If e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
                ' F11 and Alt+C mirror F12 and Alt+S for the Cancel button, with the same
                ' Full-permission gate before the cancel handler runs.
                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If
                If e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With

        Catch ex As ScreenDataException
            ' Screen data errors keep their own error type and messages; any other exception is
            ' recorded as UnidentifiedError with the exception attached.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            ' Checks the flag rather than whether a catch ran, so an abort already requested
            ' elsewhere also triggers the critical-error handling here.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles TextChanged event for the Address1TextBox field.
    ''' </summary>
    Public Sub Address1TextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                ' IsDirty must be set before the refresh call, because
                ' Main_RefreshControlPermissions reads it to decide the Save, Cancel and
                ' map-button permissions.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles TextChanged event for the Address2TextBox field.
    ''' </summary>
    Public Sub Address2TextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles TextChanged event for the Address3TextBox field.
    ''' </summary>
    Public Sub Address3TextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles TextChanged event for the CountryTextBox field.
    ''' </summary>
    Public Sub CountryTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles TextChanged event for the CountyTextBox field.
    ''' </summary>
    Public Sub CountyTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles ToggleStateChanged event for the IsMainDeliveryAddressCheckBox field.
    ''' </summary>
    Public Sub IsMainDeliveryAddressCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles ToggleStateChanged event for the IsMainInvoiceAddressCheckBox field.
    ''' </summary>
    Public Sub IsMainInvoiceAddressCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles TextChanged event for the PostcodeTextBox field.
    ''' </summary>
    Public Sub PostcodeTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
                ' The postcode also feeds the HasNoPostcode state, so this handler rebuilds the
                ' state permissions as well.
                RefreshState()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles TextChanged event for the TownTextBox field.
    ''' </summary>
    Public Sub TownTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Handles ToggleStateChanged event for the IsClientAddressUpdateCheckBox field.
    ''' </summary>
    Public Sub IsClientAddressUpdateCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChanged)
                ' The checkbox feeds the IsNotClientAddressUpdate state, which controls the two
                ' main-address checkboxes, so the state permissions are rebuilt.
                RefreshState()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Last IsDirty value seen by Main_RefreshControlPermissions. It starts False, so a refresh on
    ''' a clean screen leaves the map button's modal permission untouched until the first edit.
    ''' </summary>
    Private _Main_panelInvoicingAddress_previousStateIsDirty As Boolean

    ''' <summary>
    ''' Refresh control permissions.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields
            ' The dirty flag is read once and used for every decision below, so all of them agree
            ' within one refresh.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            'Check validity of main screen
            If Not Main_IsValid() Then
                isValid = False
            End If

            ' Updates only when dirtiness flips. For example, the first edit turns False into True
            ' and sets the map button's modal type to ReadOnly; later edits leave it alone until
            ' the screen is clean again, which sets it back to Full.
            If isDirty <> _Main_panelInvoicingAddress_previousStateIsDirty Then
                _Main_panelInvoicingAddress_previousStateIsDirty = isDirty
                Dim main_panelInvoicingAddress_visibleBorderPermissionType As PermissionType
                Dim main_panelInvoicingAddress_animatedBorderPermissionType As PermissionType
                If isDirty Then
                    main_panelInvoicingAddress_visibleBorderPermissionType = PermissionType.View
                    main_panelInvoicingAddress_animatedBorderPermissionType = PermissionType.ReadOnly
                Else
                    main_panelInvoicingAddress_visibleBorderPermissionType = PermissionType.Full
                    main_panelInvoicingAddress_animatedBorderPermissionType = PermissionType.Full
                End If
                .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = main_panelInvoicingAddress_animatedBorderPermissionType
            End If

            'Save
            If Not isDirty OrElse Not isValid Then
                ' Save is usable only when the record is dirty and valid. An edited record with an
                ' empty Town fails Main_IsValid and lands here as ReadOnly.
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            End If

            'Cancel
            If Not isDirty Then
                ' A clean screen keeps the button's default caption; a dirty one shows "&Cancel",
                ' whose ampersand marks C as the mnemonic key. Cancel stays Full either way.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full

            'Delete
            If .AddressID IsNot Nothing Then
                ' Delete needs an existing record, meaning a non-Nothing AddressID; a new, unsaved
                ' address leaves Delete ReadOnly.
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

        End With
    End Sub

    ''' <summary>
    ''' Run validity checks on MainForm.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            ' "Not ... IsNot Nothing" is true when the value is Nothing, so Address1, Postcode and
            ' Town are required. Only Nothing fails the check; these lines do not test for an
            ' empty string.
            If Not .Address1TextBox.Value IsNot Nothing Then
                Return False
            End If
            If Not .PostcodeTextBox.Value IsNot Nothing Then
                Return False
            End If
            If Not .TownTextBox.Value IsNot Nothing Then
                Return False
            End If

            Return True

        End With
    End Function

    ''' <summary>
    ''' Snapshot from the latest RefreshState; it stays at its default until RefreshState first
    ''' runs.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    Protected Function GetState() As State

        With _cfg.Fields
            ' Four positional flags: no AddressID, has AddressID, postcode is Nothing, and
            ' client-update is exactly False according to GeneralHelpers.ExactMatch. The argument
            ' order must match the State constructor.
            Return New State(
                Not .AddressID.HasValue,
                .AddressID.HasValue,
                (Not .PostcodeTextBox.Value IsNot Nothing),
                GeneralHelpers.ExactMatch(.IsClientAddressUpdateCheckBox.IsChecked, False)
            )
        End With
    End Function

    ''' <summary>
    ''' Refreshing permissions for affected controls.
    ''' </summary>
    Public Sub RefreshState()
        Try

            With _cfg.Fields

                ' VB names are case-insensitive, so getState calls GetState above.
                _currentState = getState()

                ' Clearing each control's state permission first means a condition that no longer
                ' holds, such as a postcode now entered, does not leave a stale View or ReadOnly
                ' behind.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .IsMainDeliveryAddressCheckBox.ControlPermissions.ResetState()
                .IsMainInvoiceAddressCheckBox.ControlPermissions.ResetState()
                .Main_ExtPostcodeMapButton.ControlPermissions.ResetState()

                ' With client-update unchecked, both main-address checkboxes drop to View; ticking
                ' it and refreshing restores their reset permission.
                If _currentState.IsNotClientAddressUpdate Then
                    .IsMainDeliveryAddressCheckBox.ControlPermissions.StatePermissionType = PermissionType.View
                End If
                If _currentState.IsNotClientAddressUpdate Then
                    .IsMainInvoiceAddressCheckBox.ControlPermissions.StatePermissionType = PermissionType.View
                End If
                ' No postcode means the map button cannot be used, whatever modal type
                ' Main_RefreshControlPermissions gave it.
                If _currentState.HasNoPostcode Then
                    .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Permissions are applied only after every state type is set, so each control is
                ' applied once with its final value.
                .IsMainDeliveryAddressCheckBox.ControlPermissions.ApplyPermissionType()
                .IsMainInvoiceAddressCheckBox.ControlPermissions.ApplyPermissionType()
                .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()

                ' No state rule sets anything for Save and Delete here; they are still reset and
                ' re-applied along with the rest.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ApplicationError.UnidentifiedError, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles Click event for the MainSaveButton control.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        ' saveScreen is never changed in this method, so the end-of-save blocks depend only on
        ' primaryScreenSuccess.
        Dim saveScreen As Boolean = True
        Dim primaryScreenSuccess As Boolean = True
        Dim mainFormSaveSuccess As Boolean = False

        With _cfg.Fields

            'Check permissions
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Full Then
                Exit Sub
            End If

            'Pre-save
            If Not _cfg.DataBinder.Main_PreSave() Then
                ' A False from Main_PreSave stops the save before any data is written.
                Exit Sub
            End If

            'Save data
            primaryScreenSuccess = _cfg.DataBinder.Main_Save()
            ' Main_Save's result decides whether the screen closes, refreshes or resets; on False
            ' the dialog stays open unchanged.
            If primaryScreenSuccess Then
                mainFormSaveSuccess = True
            End If

            'End save
            If primaryScreenSuccess And saveScreen Then

                'Close if requested
                If _cfg.IsCloseOnSave Then
                    ' Setting DialogResult on a modal WinForms form closes it, handing OK back to
                    ' the caller.
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    ' Without reset-on-save, the same record is reloaded. Marking the screen
                    ' uninitialised lets Refresh run its full load again.
                    If Not _cfg.IsResetOnSave Then

                        'If we are not using reset on save, refresh the current instance of the screen

                        'Spoof it so refresh works:
                        _cfg.IsInitialised = False
                        ' The current AddressID is copied into the spawn parameters so the refresh
                        ' reloads this record rather than the one the screen opened with.
                        _cfg.SpawnParameters.AddressID = .AddressID

                        'Refresh
                        _cfg.Refresh()
                    End If
                End If

            End If

            ' Reset-on-save refreshes without copying AddressID, so the screen reloads from its
            ' existing spawn parameters. This block also runs when close-on-save has already set
            ' DialogResult.
            If primaryScreenSuccess And saveScreen Then

                'Reset if requested
                If _cfg.IsResetOnSave Then

                    'Spoof it so refresh works:
                    _cfg.IsInitialised = False
                    'Refresh
                    _cfg.Refresh()
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Handles Click event for the MainCancelButton control.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        ' Closes with Cancel at once, whether or not the record is dirty; no confirmation is asked
        ' here.
        With _cfg.Fields
            'Close
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With

    End Sub

    ''' <summary>
    ''' Handles Click event for the MainDeleteButton control.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        ' The dialog closes with OK only when Delete_Action reports success; on False it stays
        ' open.
        With _cfg.Fields
            'Delete
            If _cfg.BusinessLogic.Delete_Action() Then
                'Successful - Close
                _cfg.DialogForm.DialogResult = DialogResult.OK
            End If
        End With

    End Sub

    ''' <summary>
    ''' Clears AddressID in the fields and always reports success, so DeleteButton_Click always
    ''' closes the dialog.
    ''' </summary>
    Friend Function Delete_Action() As Boolean

        With _cfg.Fields

            ' With AddressID cleared, Main_RefreshControlPermissions and GetState would treat the
            ' record as new if they ran again before the dialog closed.
            .AddressID = Nothing

            Return True

        End With

    End Function

#End Region

End Class
End Namespace
