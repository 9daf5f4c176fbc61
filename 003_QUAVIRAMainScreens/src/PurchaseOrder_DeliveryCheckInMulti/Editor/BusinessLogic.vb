' Drives the behaviour of the multi-delivery confirmation editor: keyboard shortcuts, filling the
' location and supplier name boxes from their IDs, Save/Cancel button permissions, the Add/Edit
' state and the save flow. Every member works through the shared Configuration held in _cfg, which
' supplies the fields, data binder, custom methods and dialog form. Most public handlers send a
' ScreenDataException or any other exception to SetAbortAndClose, then check IsAbortAndClose in
' Finally so the main form can report a critical error. Saving runs a permission check,
' DataBinder.Main_PreSave, then CustomMethods.Main_Save, and then closes the dialog or
' re-initialises the screen.
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Business
Imports QUAVIRA.Common.Tools.StringEngine
Imports QUAVIRA.Common.Structures


Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

#Region " State Management "

    ''' <summary>
    ''' Only RefreshState sets this, so before its first call CurrentState is the default State with
    ''' Add and Edit both False.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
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

#Region " Business Logic "

    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg
                ' F7 and F8 move focus backward and forward through tab stops, wrapping at the
                ' ends; F12 and F11 only highlight the buttons, while Alt+S and Alt+C actually run
                ' them.
                If (e.KeyCode = Keys.F7) Then

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf (e.KeyCode = Keys.F8) Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf (e.KeyCode = Keys.F12) Then

                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' The handler runs only while the button is Enabled, and the Nothing arguments
                    ' are accepted because the handlers ignore sender and e.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With


        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception

            _cfg.SetAbortAndClose(ErrorTypes.Exception, exception:=ex)
        Finally

            ' Both catch paths only set the abort flag, so the critical-error report happens here,
            ' once, after either kind of failure.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region


#Region " Exposed Event Handlers "

    ''' <summary>
    ''' Manages the text changed event for the Delivery Location control and the related Location name
    ''' </summary>
    Public Sub DeliveryLocationID_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                ' An empty ID clears the name box, so a name from an earlier ID is never left
                ' showing.
                If .DeliveryLocationID.HasValue Then
                    ' The Location lookup result is read down to the single LOCATIONNAME value.
                    .LocationNameTextBox.Value = RENNONOR.DataLayer.Location.Get(False, False, .DeliveryLocationID, False).GetSingleValue(Of String)(DAL.Silos.Location.Fields.LOCATIONNAME)
                Else
                    .LocationNameTextBox.Value = Nothing
                End If
            End With


        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, exception:=ex)
        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    Public Sub SupplierID_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                If .SupplierID.HasValue Then
                    ' Same pattern as the location lookup, reading SUPPLIERNAME for the current
                    ' supplier ID.
                    .SupplierTextBox.Value = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(DAL.Silos.Supplier.Fields.SUPPLIERNAME)
                Else
                    .SupplierTextBox.Value = Nothing
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, exception:=ex)
        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If

        End Try
    End Sub


#End Region


#Region " Screen Population "



#End Region

#Region " Control Permissions "

    ''' <summary>
    ''' Starts False, so the first call, where isDraft is True, enters the change block below.
    ''' </summary>
    Private mIsDraft As Boolean

    Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            ' Both flags are set True here, so with these values Save gets Enabled and Cancel gets
            ' the "&Cancel" caption.
            Dim isDraft As Boolean = True
            Dim isWorkOrderSelected As Boolean = True

            Dim editPermissionType As PermissionType
            Dim createPermissionType As PermissionType

            If isDraft <> mIsDraft Then
                mIsDraft = isDraft

                If isDraft Then
                    editPermissionType = PermissionType.Disabled
                    createPermissionType = PermissionType.Optional
                Else
                    editPermissionType = PermissionType.Enabled
                    createPermissionType = PermissionType.Enabled
                End If
            End If


            'save button
            If (isDraft) AndAlso isWorkOrderSelected Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Optional
            End If


            If Not isDraft Then
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand makes C the button's access key in WinForms.
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With

    End Sub


#End Region

#Region " State Methods "

    ''' <summary>
    ''' Exactly one flag is True: Add when PurchaseOrderID is empty, Edit when it has a value.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Add:=Not .PurchaseOrderID.HasValue, Edit:=.PurchaseOrderID.HasValue)
        End With

    End Function

    Public Sub RefreshState()

        Try
            With _cfg.Fields
                _currentState = GetState()
                ' The save button's permissions are reset and reapplied after the state changes,
                ' so the button reflects the new state.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorTypes.Exception, exception:=ex)
        Finally

            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region

#Region " SAVE Button "

    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        ' isClosing is True throughout, so only isSaveSuccess decides the branches below.
        Dim isSaveSuccess As Boolean = True, isClosing As Boolean = True, isSaved As Boolean = False

        With _cfg.Fields

            ' Repeats the permission check, so a disabled button cannot save even when this
            ' handler is called directly.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

            ' A False result from PreSave ends the save before Main_Save runs.
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            Try

                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()


                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If

                isSaveSuccess = _cfg.CustomMethodResult.Success
                If isSaveSuccess Then isSaved = True


            Catch ex As Exception
                ' The exception is logged and the method returns before the close/refresh steps,
                ' so the dialog stays open.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            ' With the defaults (IsCloseOnSave True, IsResetOnSave False), a successful save sets
            ' DialogResult OK and closes the dialog. With both flags False, the screen instead
            ' reloads: Refresh with IsInitialised False reloads the controls and reruns
            ' PostInitialise.
            If isSaveSuccess And isClosing Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then

                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

            ' This runs independently of the block above, so if both IsCloseOnSave and
            ' IsResetOnSave are True, the dialog result is set to OK and the screen is also
            ' refreshed.
            If isSaveSuccess And isClosing AndAlso _cfg.IsResetOnSave Then

                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If


        End With

    End Sub

#End Region

#Region " CLOSE Button "

    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            ' Setting DialogResult closes the modal dialog without saving anything.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        End With

    End Sub

#End Region


End Class

End Namespace
