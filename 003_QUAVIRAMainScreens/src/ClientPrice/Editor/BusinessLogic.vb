Option Explicit On
Option Strict Off
Option Infer Off

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Constants

Namespace ClientPrice.Editor

    ''' <summary>
    ''' Drives the client price editor: shortcut keys, the client and product pickers, Save and
    ''' Cancel permissions, validation and the save sequence. All screen state is read through the
    ''' configuration passed in.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

#Region " Constructor "

        Public Sub New(config As Configuration)
            ' set the config class
            _cfg = config

        End Sub

#End Region

#Region " Stuff that is usually in MainCustomBase but can't be because it is 'Gen' code specific "

#Region " Control Events "

        ''' <summary>
        ''' Handle the key down event at the screen level
        ''' </summary>
        ''' <param name="e">The key event args</param>
        ''' <remarks>Handles all keyboard stuff for the screen</remarks>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg

                    ' F7 and F8 only move focus. F12 and F11 only highlight their buttons. Alt+S
                    ' and Alt+C actually run Save and Cancel.
                    If e.KeyCode = Keys.F7 Then
                        ' move back 1 control
                        .SelectNextControl(CType(.Screen.ActiveControl, Control), False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        ' move forward 1 control
                        .SelectNextControl(CType(.Screen.ActiveControl, Control), True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' Do the Save button
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Do the Save button
                        With .Fields.MainSaveButton
                            ' The shortcut runs Save only when the button is enabled, the same
                            ' rule as a mouse click. MainSaveButton_Click checks this again
                            ' itself.
                            If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .Select()
                                ' Sender and event args are Nothing here, so the save path,
                                ' including the custom PreSave, must not rely on them.
                                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End With
                    ElseIf e.KeyCode = Keys.F11 Then
                        ' Do the Cancel button
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Do the Cancel button
                        With .Fields.MainCancelButton
                            If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .Select()
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End With
                    End If

                End With
            Catch ex As ScreenDataException
                ' Any failure in a handler is routed to SetAbortAndClose, not rethrown. The
                ' Finally block then shows the critical error screen whenever the abort flag is
                ' set.
                With ex
                    _cfg.SetAbortAndClose(CType(.ErrorType, ExceptionDataType), ex.Message, Nothing, .ParameterText, .UserErrorMessage)
                End With
            Catch ex As Exception
                _cfg.SetAbortAndClose(CType(ExceptionDataType.UnhandledException, ExceptionDataType), Nothing, ex)
            Finally
                'Always check for critical error
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' The picker is opened with Main_IsActive True only when no ClientPriceID is loaded, that
        ''' is, when adding rather than editing.
        ''' </summary>
        Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                'Return dialog from the Client Selector
                Dim res As ScreenResult = MainForm.OpenDialog(GetType(Client.Selector.Configuration),
                    New Client.Selector.SpawnParameters() With {
                        .Main_IsActive = Not _cfg.Fields.ClientPriceID.HasValue,
                        .ClientID = Nothing
                    })

                'Set the Client value
                If res.Result <> DialogResult.Cancel Then
                    Dim currentID As Integer? = .ClientID

                    ' Events stay suppressed while both the ID and the display name are set. The
                    ' change handler is then called at most once, below.
                    WFSV.IsSuppressEvents = True
                    .ClientID = CType(res.Fields, Client.Selector.Fields).ClientID
                    .ClientIDSelector.Value = CType(res.Fields, Client.Selector.Fields).ClientName

                    WFSV.IsSuppressEvents = False

                    ' Comparing two Nullable Integers with <> gives Nothing when either side is
                    ' Nothing, and If treats that as False. The extra clauses catch those cases.
                    ' Nothing to 5 or 5 to Nothing calls the handler; 5 to 5 or Nothing to Nothing
                    ' does not.
                    If currentID <> .ClientID OrElse (Not currentID.HasValue AndAlso .ClientID.HasValue) OrElse (currentID.HasValue AndAlso Not .ClientID.HasValue) Then _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)

                End If

            End With

        End Sub

        ''' <summary>
        ''' Handle click of ProductID button
        ''' </summary>
        ''' <param name="sender">Control doing the event</param>
        ''' <param name="e">The event args</param>
        ''' <remarks>Spawn Product Selector to select the product</remarks>
        Public Sub ProductIDSelectorButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                'Return dialog from the Product Selector
                Dim res As ScreenResult = MainForm.OpenDialog(GetType(Product.Selector.Configuration),
                    New Product.Selector.SpawnParameters() With {
                        .Main_IsActive = Not _cfg.Fields.ClientPriceID.HasValue,
                        .ProductID = Nothing
                    })

                If res.Result <> DialogResult.Cancel Then

                    Dim currentID As Integer? = .ProductID

                    WFSV.IsSuppressEvents = True

                    .ProductID = CType(res.Fields, Product.Selector.Fields).ProductID
                    .ProductIDSelector.Value = CType(res.Fields, Product.Selector.Fields).ProductFullName

                    WFSV.IsSuppressEvents = False

                    If currentID <> .ProductID OrElse (Not currentID.HasValue AndAlso .ProductID.HasValue) OrElse (currentID.HasValue AndAlso Not .ProductID.HasValue) Then _cfg.BusinessLogic.ProductIDSelector_TextChanged(sender, e)

                End If

            End With

        End Sub

        ''' <summary>
        ''' Handle the text changed event of the Selector Control ClientIDSelector
        ''' </summary>
        ''' <param name="sender">The control that raised the event</param>
        ''' <param name="e">The event args</param>
        Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    ' Dirty must be set before the refresh, because the refresh reads IsDirty to
                    ' decide whether Save is enabled.
                    _cfg.DataBinder.IsDirty = True

                    ' Set the Permissions
                    Main_RefreshControlPermissions(UserInteractionType.None, Nothing)

                End With
            Catch ex As ScreenDataException
                With ex
                    _cfg.SetAbortAndClose(CType(.ErrorType, ExceptionDataType), ex.Message, Nothing, .ParameterText, .UserErrorMessage)
                End With
            Catch ex As Exception
                _cfg.SetAbortAndClose(CType(ExceptionDataType.UnhandledException, ExceptionDataType), Nothing, ex)
            Finally
                'Always check for critical error
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Handle the text changed event of the ItemPriceTextBox control
        ''' </summary>
        ''' <param name="sender">The control that raised the event</param>
        ''' <param name="e">The event args</param>
        Public Sub ItemPriceTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    ' Set the Permissions
                    Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
                End With
            Catch ex As ScreenDataException
                With ex
                    _cfg.SetAbortAndClose(CType(.ErrorType, ExceptionDataType), ex.Message, Nothing, .ParameterText, .UserErrorMessage)
                End With
            Catch ex As Exception
                _cfg.SetAbortAndClose(CType(ExceptionDataType.UnhandledException, ExceptionDataType), Nothing, ex)
            Finally
                'Always check for critical error
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Handle the text changed event of the Selector Control ProductIDSelector
        ''' </summary>
        ''' <param name="sender">The control that raised the event</param>
        ''' <param name="e">The event args</param>
        Public Sub ProductIDSelector_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    ' Set the Permissions
                    Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
                End With
            Catch ex As ScreenDataException
                With ex
                    _cfg.SetAbortAndClose(CType(.ErrorType, ExceptionDataType), ex.Message, Nothing, .ParameterText, .UserErrorMessage)
                End With
            Catch ex As Exception
                _cfg.SetAbortAndClose(CType(ExceptionDataType.UnhandledException, ExceptionDataType), Nothing, ex)
            Finally
                'Always check for critical error
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
#End Region

#Region " Control State Validation and Processing "

#Region " Refresh Control Permissions "

        ''' <summary>
        ''' Set the permissions for the controls on the screen
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                ' Dirty state is read once, so the Save and Cancel decisions below agree with each
                ' other.
                Dim wasDirty As Boolean = _cfg.DataBinder.IsDirty

                Dim isValid As Boolean = True
                Static cancelButtonCaptionIsEdit As Boolean

                ' Main_IsValid
                If Not Main_IsValid() Then isValid = False

                If wasDirty <> cancelButtonCaptionIsEdit Then
                    ' caption
                    cancelButtonCaptionIsEdit = wasDirty
                End If

                ' Save is enabled only when there are changes and all required values are present.
                ' For example, with a client and a product chosen but the price empty, Save stays
                ' disabled.
                If wasDirty AndAlso isValid Then
                    ' the Save control is Enabled
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    ' the Save control is disabled
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' When nothing has changed, Cancel keeps its default caption. After any edit it
                ' reads "&Cancel", where the ampersand makes C its access key.
                If Not wasDirty Then
                    ' reset the Cancel caption
                    .MainCancelButton.ResetCaption()
                Else
                    ' set the Cancel caption
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel is always enabled, so the user can leave whether or not the data is
                ' valid.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            End With

        End Sub

#End Region

#Region " Validate the Control Valid state "

        ''' <summary>
        ''' Do the screen level Business Validation on all controls
        ''' </summary>
        ''' <returns>True When all controls are valid, otherwise False</returns>
        Public Function Main_IsValid() As Boolean

            ' Only presence is checked: client, price and product must all be set. A zero or
            ' negative price passes this check.
            With _cfg.Fields

                ' If Client value missing
                If Not .ClientID.HasValue Then Return False

                ' If ItemPrice value missing
                If .ItemPriceTextBox.Value Is Nothing Then Return False

                ' If the Product value missing
                If Not .ProductID.HasValue Then Return False

            End With

            Return True

        End Function

#End Region

#End Region

#End Region

#Region " Business Logic and Control Events "

#Region " State Control "

        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#Region " Methods "

        ''' <summary>
        ''' The two flags are always opposite. The first is True for a new record (no ClientPriceID)
        ''' and the second is True for an existing one.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(
                    Not .ClientPriceID.HasValue,
                    .ClientPriceID.HasValue)

            End With

        End Function

#Region " Refresh State "
        ''' <summary>
        ''' Recomputes the state from the current ClientPriceID, then resets and reapplies the Save
        ''' button permissions so they match it.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                With ex
                    _cfg.SetAbortAndClose(CType(.ErrorType, ExceptionDataType), ex.Message, Nothing, .ParameterText, .UserErrorMessage)
                End With
            Catch ex As Exception
                _cfg.SetAbortAndClose(CType(ExceptionDataType.UnhandledException, ExceptionDataType), Nothing, ex)
            Finally
                'Always check for critical error
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#End Region

#End Region

#End Region


#Region " Save Button "

        ''' <summary>
        ''' Steps run in a fixed order: permission check, DataBinder validation, custom PreSave
        ''' (which may ask the user), the save, then close or refresh. Any earlier step failing ends
        ''' the click with nothing saved.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            ' Does the user have permission for this control 
            Dim isLeaveDirty As Boolean = True
            ' This is always True here, so the close and reset blocks below depend only on whether
            ' Main_Save succeeded.
            Dim closeOnSuccess As Boolean = True
            Dim isSaveSuccess As Boolean = False

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
                    Exit Sub
                End If

            End With

            ' ****** Do the Validation PreSave **********
            If Not _cfg.DataBinder.Main_PreSave() Then
                Exit Sub
            End If

            ' ****** Run Custom Code PreSave **********

            Try
                ' The result is kept on the configuration. If it fails, its message, if any, is
                ' shown and the save stops. An exception is logged and also stops the save.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                If Not _cfg.CustomMethodResult.Success Then

                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    Exit Sub
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            ' ****** Do the Saving *********

            isLeaveDirty = Not _cfg.DataBinder.Main_Save()

            ' isLeaveDirty is True whenever Main_Save returns False, so a failed save leaves the
            ' form open with its edits intact.
            If Not isLeaveDirty Then

                isSaveSuccess = True
            End If

            ' ****** See if the screen closes on Save *********

            If Not isLeaveDirty And closeOnSuccess Then
                ' Just set the DialogResult
                ' As this WILL close the form
                If _cfg.IsCloseOnSave Then
                    ' Setting DialogResult on a modal form closes it.
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    ' This refresh runs only when neither closing nor reset-on-save applies.
                    ' Reset-on-save refreshes in the next block, so the screen never refreshes
                    ' twice. If both IsCloseOnSave and IsResetOnSave are set, the dialog result is
                    ' set and the screen is refreshed as well.
                    If Not _cfg.IsResetOnSave Then
                        ' Refresh the screen
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If

            ' ****** Do the Reset on the Screen *********

            If Not isLeaveDirty And closeOnSuccess Then

                If _cfg.IsResetOnSave Then
                    ' Refresh the screen
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End If

        End Sub

#End Region

#Region " Cancel Button "

        ''' <summary>
        ''' Closes with a Cancel result without saving or asking, even when there are unsaved edits.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Just set the DialogResult
                ' As this WILL close the form
                _cfg.DialogForm.DialogResult = DialogResult.Cancel

            End With

        End Sub

#End Region

#End Region

    End Class

End Namespace
