' Runs an address editor screen: it handles field and keyboard events, works out which buttons and
' checkboxes are usable, and finishes save, cancel and delete. Every piece of state is reached
' through the shared configuration object, including the fields, the data binder, the dialog form
' and the abort-and-close flag. Each field edit marks the binder dirty and then calls
' Main_RefreshControlPermissions, which sets modal permissions from the dirty flag, from
' Main_IsValid and from whether an AddressID exists. A postcode edit also calls RefreshState,
' which takes a State snapshot and applies state-level permissions on top. Most handlers record
' errors through SetAbortAndClose and then, in Finally, hand the configuration to
' MainForm.ScreenCriticalError when the flag is set.
#Region " Option Statements "
Option Explicit On
#End Region
#Region "User Screen Namespaces"
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.My.Resources.ClientResources
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
#End Region

Namespace Address_Client.Editor


    ''' <summary>
    ''' Keeps no field data of its own; its only state is the configuration, the previous dirty flag
    ''' and the last State snapshot.
    ''' </summary>
    Public Class BusinessLogic

#Region " Class Level Variables "

        ''' <summary>
        ''' Assigned once in the constructor, and every member depends on it being non-Nothing.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Returns whatever RefreshState last stored; until RefreshState first runs it holds the
        ''' field's default value.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Fully Implemented Event Handlers "

        ''' <summary>
        ''' Passes the postcode URL from Fields to MainFormHelpers.ViewItem; unlike the other
        ''' handlers it has no Try block, so errors are not routed to SetAbortAndClose.
        ''' </summary>
        Public Sub Main_ExtPostcodeMapButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Call MainFormHelpers.ViewItem(.PostcodeUrl)
            End With
        End Sub

#End Region

#Region " Partially Implemented Event Handlers "

        ''' <summary>
        ''' Shortcut dispatcher: F7 and F8 call SelectNextControl from the active control with False
        ''' and True, F12 and F11 only highlight the save and cancel buttons, and Alt+S or Alt+C run
        ''' the save or cancel handler directly.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' The branches are tested in order, so only the first matching key is acted
                    ' on.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The shortcut honours the same Enabled check as the mouse path, so Alt+S
                        ' does nothing while saving is disabled.
                        If (.Fields.MainSaveButton _
                            .ControlPermissions.CurrentPermissionType =
                            Security.PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and args are passed as Nothing, which works because neither
                            ' target handler reads them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If (.Fields.MainCancelButton _
                            .ControlPermissions.CurrentPermissionType =
                            Security.PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException brings its own error type, parameter text and user
                ' message, and these are forwarded unchanged.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is recorded as Unexpected, and the exception object itself
                ' is passed on instead of a message.
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs whether or not the Try failed, so it also fires if the flag was already set
                ' before this handler ran.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Sets IsDirty without comparing old and new text, so any raise of this event marks the
        ''' record dirty, whatever its source.
        ''' </summary>
        Public Sub Address1TextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' IsDirty must be set before the refresh, because
                    ' Main_RefreshControlPermissions reads it to decide the Save and Cancel
                    ' states.
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub Address2TextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub Address3TextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub CountryTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub CountyTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Checkbox toggles follow the same dirty-then-refresh pattern as the text boxes.
        ''' </summary>
        Public Sub IsMainDeliveryAddressCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub IsMainInvoiceAddressCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' The postcode is the only field whose edit also refreshes state, because GetState's
        ''' no-postcode flag controls whether the map button is usable.
        ''' </summary>
        Public Sub PostcodeTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                    ' Called after the permission refresh, so the map button's state permission is
                    ' reapplied on top of any modal change just made.
                    Me.RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub TownTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Maintenance, Nothing)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " Main_RefreshControlPermissions "


        ''' <summary>
        ''' Recomputes modal permissions from three inputs: the binder's dirty flag, Main_IsValid,
        ''' and whether AddressID is set; the dirty block runs only when the flag differs from the
        ''' value seen on the previous call.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)


            With _cfg.Fields
                Dim isDirty = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                ' Custom Validation

                If Not Me.Main_IsValid Then isValid = False
                ' DIRTY BLOCK
                If isDirty <> _isDirtyPrev Then
                    ' Recording the new value first means repeated edits while already dirty skip
                    ' this block; for example, the first edit moves False to True and sets the map
                    ' button to Read, and later edits leave it alone.
                    _isDirtyPrev = isDirty
                    Dim newPermission As Security.PermissionType
                    Dim newDeletePermission As Security.PermissionType
                    If isDirty Then
                        newPermission = Security.PermissionType.Update
                        newDeletePermission = Security.PermissionType.Read
                    Else
                        newPermission = Security.PermissionType.Enabled
                        newDeletePermission = Security.PermissionType.Enabled
                    End If

                    ' Only the second computed value is applied here: the map button is Read while
                    ' there are unsaved changes and Enabled once the record is clean again.
                    .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = newDeletePermission
                End If

                ' Save is Enabled only for a dirty record that passes validation; a dirty record
                ' with an empty Town gets Read.
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Read
                End If

                If isDirty Then
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    .MainCancelButton.ResetCaption()
                End If
                ' Cancel stays Enabled in both states; only its caption tracks the dirty flag.
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

                ' Delete needs an existing record, so in add mode, where AddressID is Nothing, it
                ' is Read.
                If .AddressID IsNot Nothing Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Read
                End If

            End With
        End Sub

        ' ------------------------------------------------------------------ 
        ' Validity Checking
        ' ------------------------------------------------------------------
        Public Function Main_IsValid() As Boolean

            ' Returns False at the first of Address1, Postcode or Town whose Value is Nothing; the
            ' other address fields are not checked.
            With _cfg.Fields
                If .Address1TextBox.Value Is Nothing Then Return False
                If .PostcodeTextBox.Value Is Nothing Then Return False
                If .TownTextBox.Value Is Nothing Then Return False
                Return True
            End With
        End Function

#End Region

#Region " RefreshState "

        ''' <summary>
        ''' Starts False, so on a clean screen the dirty block first runs only when the record
        ''' becomes dirty.
        ''' </summary>
        Private _isDirtyPrev As Boolean

        ''' <summary>
        ''' Builds a snapshot whose arguments are, in order: whether AddressID is Nothing, whether
        ''' it is set, whether ClientID is Nothing, and whether the postcode Value is Nothing.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Dim isAdd = (.AddressID Is Nothing)
                Return New State(isAdd, (.AddressID IsNot Nothing), (.ClientID Is Nothing),
                    .PostcodeTextBox.Value Is Nothing)
            End With
        End Function


        ''' <summary>
        ''' Works in three phases: reset state permissions, set Read where the snapshot requires it,
        ''' then apply. Resetting first lets a condition clear; for example, once a postcode is
        ''' typed into an empty box the map button loses its Read state and is left with only its
        ''' modal permission.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Stored before the permissions are touched, so CurrentState matches what is
                    ' applied below.
                    _currentState = Me.GetState
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .IsMainDeliveryAddressCheckBox.ControlPermissions.ResetState()
                    .IsMainDeliveryAddressCheckBox_Label.ControlPermissions.ResetState()
                    .IsMainInvoiceAddressCheckBox.ControlPermissions.ResetState()
                    .IsMainInvoiceAddressCheckBox_Label.ControlPermissions.ResetState()
                    .Main_ExtPostcodeMapButton.ControlPermissions.ResetState()

                    ' With no ClientID, both main-address checkboxes and their labels become
                    ' read-only.
                    If _currentState.HasNoClientID Then .IsMainDeliveryAddressCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    If _currentState.HasNoClientID Then .IsMainDeliveryAddressCheckBox_Label.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    If _currentState.HasNoClientID Then .IsMainInvoiceAddressCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    If _currentState.HasNoClientID Then .IsMainInvoiceAddressCheckBox_Label.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    ' The map button is blocked while no postcode is present, because the map has
                    ' nothing to show.
                    If _currentState.HasNoPostcode Then .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = Security.PermissionType.Read

                    ' Apply must follow all of the state assignments above, or a control would
                    ' show the permission from before this refresh.
                    .IsMainDeliveryAddressCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsMainDeliveryAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
                    .IsMainInvoiceAddressCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsMainInvoiceAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
                    .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()

                    ' Save and Delete get no state-level rule here; they are reset and reapplied
                    ' so that their modal permissions take effect.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Backing field for CurrentState, written only by RefreshState.
        ''' </summary>
        Private _currentState As State

#End Region

#Region " End-User Implementation "


        ''' <summary>
        ''' Save runs in order: permission guard, then PreSave, then Save, and only then the close
        ''' or reload handling; an early exit leaves the screen unchanged.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim isOK As Boolean = True
            Dim isSuccess As Boolean = True
            Dim isCacheRefresh As Boolean = False

            With _cfg.Fields

                ' Repeats the keyboard path's check, so the save runs only when the button is
                ' Enabled, whichever path called it.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub
                ' A False from PreSave stops the save before anything is written.
                If _cfg.DataBinder.Main_PreSave() = False Then Exit Sub

                isOK = _cfg.DataBinder.Main_Save()

                If isOK Then isCacheRefresh = True
                ' -------------------------------------------------------------------
                ' Post-Save Part II - Close / Reset
                ' -------------------------------------------------------------------
                If isOK And isSuccess Then
                    ' IsCloseOnSave is checked first; if both flags are set, the dialog result
                    ' becomes OK and the reset block below still runs.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf _cfg.IsResetOnSave Then

                    Else
                        ' Passing the current AddressID into SpawnParameters before Refresh makes
                        ' the reinitialised screen load this record.
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.AddressID = .AddressID
                        _cfg.Refresh()
                    End If
                End If
                ' The reset path reinitialises without setting an AddressID, unlike the reload
                ' branch above.
                If (isOK And isSuccess) AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End With
        End Sub
        ''' <summary>
        ''' Closes with Cancel without checking the dirty flag or asking for confirmation.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel

            End With
        End Sub
        ''' <summary>
        ''' Deletes only after the user answers Yes; a failed delete leaves the dialog open, and
        ''' only success sets the result to OK.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> DialogResult.Yes Then Exit Sub

                Dim isOK As Boolean = False
                isOK = _cfg.DataBinder.Delete()
                If isOK Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End With
        End Sub


#End Region

    End Class

End Namespace
