Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Text
Imports QUAVIRA.Common.Types
Imports QUAVIRA.Main.Enums
Imports QUAVIRA.Main.ScreenCustomisations.Address_SalesOrderInvoice.Editor
Imports QUAVIRA.Main.Screens.Base.Helpers
Imports QUAVIRA.Main.Screens.BusinessLogic
Imports QUAVIRA.Main.Screens.Common.Helpers

Namespace Address_SalesOrderInvoice.Editor

''' <summary>
''' Screen logic for one address editor. Each handler works through the fields, data binder and
''' dialog held by the Configuration passed in.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
    
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "ExtPostcodeMapButton"
    ''' <summary>
    ''' Shows the postcode on a map.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub Main_ExtPostcodeMapButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' The map opens from the PostcodeUrl field, and the button is locked while the
            ' postcode is empty or the data is dirty.
            Call MainFormHelpers.ViewItem(.PostcodeUrl)
        End With
    End Sub
#End Region

#Region "KeyDown control"
    ''' <summary>
    ''' Handles the keydown event. Handles the following key and Alt Combinations::-
    ''' F7 - Select Previous Control
    ''' F8 - Select Next Control
    ''' F12 - Highlight Save
    ''' Alt-S - Save
    ''' F11 - Highlight Cancel
    ''' Alt-C - Cancel
    ''' 
    ''' </summary>
    ''' <param name="e">The Key Parameter<see cref="System.Windows.Forms.KeyEventArgs" /></param>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs) '
        Try
            With _cfg
                If (e.KeyCode = Windows.Forms.Keys.F7) Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf (e.KeyCode = Windows.Forms.Keys.F8) Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf (e.KeyCode = Windows.Forms.Keys.F12) Then
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf ((e.Alt And (e.KeyCode = Windows.Forms.Keys.S)) _
                            AndAlso (_cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify)) Then
                        ' The button gets focus first, as it would on a mouse click, and then the
                        ' same handler runs.
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                ElseIf (e.KeyCode = Windows.Forms.Keys.F11) Then
                    'Cancel the screen
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf ((e.Alt And (e.KeyCode = Windows.Forms.Keys.C)) _
                        AndAlso (_cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify)) Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                End If
            End With
        Catch sdEx As ScreenDataException
            ' A ScreenDataException carries its own error type and messages. Any other exception
            ' is recorded under code 19.
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            ' The abort flag can also be set by code called inside the Try, so the check runs in
            ' Finally for every path.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region


#Region "Address1TextBox control"
    ''' <summary>
    ''' The Address1TextBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub Address1TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        ' Any edit marks the data dirty, then permissions are recomputed so Save, Cancel and the
        ' map button follow the change.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "Address2TextBox control"
    ''' <summary>
    ''' The Address2TextBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub Address2TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "Address3TextBox control"
    ''' <summary>
    ''' The Address3TextBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub Address3TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "CountryTextBox control"
    ''' <summary>
    ''' The CountryTextBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub CountryTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "CountyTextBox control"
    ''' <summary>
    ''' The CountyTextBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub CountyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "IsMainDeliveryAddressCheckBox control"
    ''' <summary>
    ''' The IsMainDeliveryAddressCheckBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub IsMainDeliveryAddressCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "IsMainInvoiceAddressCheckBox control"
    ''' <summary>
    ''' The IsMainInvoiceAddressCheckBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub IsMainInvoiceAddressCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "PostcodeTextBox control"
    ''' <summary>
    ''' The PostcodeTextBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub PostcodeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
                ' Postcode drives the HasNoPostcode state, so the map button state is refreshed
                ' here. Text-only fields skip this.
                RefreshState()
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "TownTextBox control"
    ''' <summary>
    ''' The TownTextBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub TownTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "IsClientAddressUpdateCheckBox control"
    ''' <summary>
    ''' The IsClientAddressUpdateCheckBox Control Value has changed
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub IsClientAddressUpdateCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None)
                ' This checkbox drives the IsNotClientAddressUpdate state, which shows or hides
                ' the main delivery and invoice flags.
                RefreshState()
    End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region

#Region "Main_RefreshControlPermissions"
    '''<summary>
    ''' Refresh the control permissions.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim newPermission As PermissionType
        Dim newStatePermission As PermissionType
        With _cfg.Fields
            ' Static keeps this flag on the instance between calls and starts False, so the
            ' postcode map button is only changed when IsDirty flips. A first call on clean data
            ' leaves the button as it is.
            Static lastIsDirty As Boolean
            Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim currentIsValid As Boolean = True

            If Not Main_IsValid() Then currentIsValid = False

            ' While there are unsaved edits the map button is ReadOnly, and it returns to Modify
            ' once the data is clean again.
            If currentIsDirty <> lastIsDirty Then
                lastIsDirty = currentIsDirty
                If currentIsDirty Then
                    newPermission = PermissionType.None
                    newStatePermission = PermissionType.ReadOnly
                Else
                    newPermission = PermissionType.Modify
                    newStatePermission = PermissionType.Modify
                End If
                .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = newStatePermission
            End If

            ' Save is only usable when there are unsaved edits and Main_IsValid passes. Editing a
            ' required line back to Nothing disables Save again.
            If currentIsDirty AndAlso currentIsValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

            'Apply The Cancel Caption
            If Not currentIsDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always usable, whether or not the data is dirty.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
            'Apply the Delete Permission

            If .AddressID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
            End If

        End With
    End Sub
#End Region

#Region "Main_IsValid"
    '''<summary>
    ''' When a field that impacts valididity is modified, the save button permissions are changed accordingly.
    ''' I.e. if the screen is marked invalid, the save button is made ReadOnly.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            ' Only Nothing counts as missing. Address1, Postcode and Town are the required lines,
            ' and all other fields are optional for saving.
            If .Address1TextBox.Value Is Nothing Then Return False
            If .PostcodeTextBox.Value Is Nothing Then Return False
            If .TownTextBox.Value Is Nothing Then Return False
        End With

        Return True
    End Function
#End Region

    ''' <summary>
    ''' Gets the state.
    ''' </summary>
    Protected Function GetState() As State 

        With _cfg.Fields

            ' The arguments are positional and must follow the State constructor order: new record
            ' (no AddressID), existing record, no postcode, client address update explicitly
            ' unchecked.
            Return New State(Not .AddressID.HasValue, 
                                   .AddressID.HasValue, 
                                   .PostcodeTextBox.Value Is Nothing, 
                                   GeneralHelpers.ExactMatch(.IsClientAddressUpdateCheckBox.IsChecked, New Boolean?(False))
                                            )
        End With
    End Function

    ''' <summary>
    ''' Refreshes the control states based on OnCreate and OnChange events
    ''' </summary>
    Public Sub RefreshState()
        Try

            With _cfg.Fields
                ' State is rebuilt from the current field values on every call, and CurrentState
                ' exposes the result.
                _currentState = GetState()

                'reset "ResetState permissions" so correct ApplyControlState will work correctly
                .MainSaveButton.ControlPermissions.ResetState()
                ' Each state permission is reset before the rules below run. Without this, a None
                ' or ReadOnly set on an earlier call would stay after the condition clears, for
                ' example once a postcode is entered.
                .MainDeleteButton.ControlPermissions.ResetState()
                .IsMainDeliveryAddressCheckBox.ControlPermissions.ResetState()
                .IsMainInvoiceAddressCheckBox.ControlPermissions.ResetState()
                .Main_ExtPostcodeMapButton.ControlPermissions.ResetState()

                ' When the client address is not being updated, the main delivery and main invoice
                ' flags are hidden.
                If _currentState.IsNotClientAddressUpdate
                    .IsMainDeliveryAddressCheckBox.ControlPermissions.StatePermissionType = PermissionType.None
                End If

                If _currentState.IsNotClientAddressUpdate
                    .IsMainInvoiceAddressCheckBox.ControlPermissions.StatePermissionType = PermissionType.None
                End If

                ' With no postcode there is nothing to map, so the map button is locked rather
                ' than hidden.
                If _currentState.HasNoPostcode
                    .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                'reapply permissions, so we update based on the change in the above code
                .IsMainDeliveryAddressCheckBox.ControlPermissions.ApplyPermissionType()
                .IsMainInvoiceAddressCheckBox.ControlPermissions.ApplyPermissionType()
                .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()

                ' Save and Delete get no state rule here, but they were reset above, so they must
                ' be reapplied to drop any earlier state restriction.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch sdEx As ScreenDataException
            _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#Region "Main Screen Save Button"
    ''' <summary>
    '''  Handle Valid and Save Button processing here.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'Local Variables 
        Dim allowSave As Boolean = True
        Dim allowDirtyReset As Boolean = True
        Dim isSaved As Boolean = False

        With _cfg.Fields
            'If we cannot obtain modify permission then exit immediately
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Modify Then
                ' The keyboard path already checks this, but a direct click or call is stopped
                ' here as well.
                Exit Sub
            End If

            'Perform Any Pre save checks
            If Not _cfg.DataBinder.Main_PreSave Then
                ' A failed pre-save check leaves the screen open with the edits still dirty.
                Exit Sub
            End If

            'Save the Data
            allowSave = _cfg.DataBinder.Main_Save()

            If allowSave Then isSaved = True

            ' allowDirtyReset is never set False in this method, so this depends only on whether
            ' Main_Save succeeded.
            If allowSave And allowDirtyReset Then
                ' Close on save takes precedence over the refresh below. If reset on save is also
                ' set, the second block still clears IsInitialised and refreshes.
                If _cfg.IsCloseOnSave
                    'Close the screen if the data has been saved successfully
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave
                    _cfg.IsInitialised = False
                    ' Passing the saved AddressID back into the spawn parameters makes the refresh
                    ' reload this record, including one that was new before the save.
                    _cfg.SpawnParameters.AddressID = .AddressID
                    'Refresh the screen to reflect the changes
                    _cfg.Refresh()
                End If
            End If

            If allowSave And allowDirtyReset Then
                ' Reset on save refreshes without passing AddressID into the spawn parameters.
                If _cfg.IsResetOnSave
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With
    End Sub
#End Region

#Region "Main Screen Cancel Button: Close the screen"
    ''' <summary>
    '''  Handle Cancel Button Processing here.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Unsaved edits are dropped without a prompt.
        With _cfg.Fields
            'close the screen
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        End With
    End Sub
#End Region

#Region "DeleteButton Click Event"
     Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields

            If _cfg.BusinessLogic.Delete_Action() Then

                ' Only a True result closes the dialog, and it closes with OK rather than Cancel.
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

            End If
        End With
    End Sub
#End Region


#Region "Default Delete_Action"
    ''' <summary>
    ''' Clears the address identifier.
    ''' </summary>
    ''' <returns>True when the record is deleted.</returns>
    Friend Function Delete_Action() As Boolean

        With _cfg.Fields

            'Delete_Action() returns True if the record is deleted 
            .AddressID = Nothing

            Return True
        End With
    End Function
#End Region


End Class
End Namespace
