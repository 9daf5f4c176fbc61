' Runs the editor screen for one stock target record, which holds a location, a product, minimum
' and maximum quantities and a default stock location. It handles key presses and field changes,
' recomputes which buttons may be used, and runs the save, cancel and delete flows. Every method
' works through the Configuration held in _cfg, whose Fields, DataBinder and DialogForm carry
' screen state between calls. Field handlers mark the binder dirty and then call
' Main_RefreshControlPermissions. Saving runs the binder pre-save, then CustomMethods.Main_PreSave
' (which may set IsMoveStock), then the binder save, and finally Main_PostSave, which moves stock
' only when that flag is set.
Imports CloudStreet
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Queries
Imports QUAVIRA.Common.Queries.Filters
Imports QUAVIRA.Common.Queries.Views
Imports QUAVIRA.Common.Queries.ConditionProviders
Imports Security = CloudStreet.WinForms.Security
Imports Constants = CloudStreet.WinForms.Constants

Namespace StockTarget.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor and shared by every handler; fields, binder, dialog form and
    ''' abort flags are all reached through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " State "

    ''' <summary>
    ''' Written only by RefreshState, so it is Nothing until RefreshState has run at least once.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 both move focus forward, and F12 and F11 only highlight Save and Cancel. Alt+S and
    ''' Alt+C act only when that button's current permission is Allow; they select the button and
    ''' call its click handler with Nothing for sender and e.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        ' A ScreenDataException keeps its own error type and user message, and any other exception
        ' is recorded as a general error; the Finally block raises the critical screen error
        ' whenever the configuration is flagged to abort and close.
        Try
            With _cfg

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.General, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

#End Region

#Region " Main Screen Events "

    ''' <summary>
    ''' The default stock location is cleared first, so a value picked under the previous location
    ''' never survives a location change. With a location chosen, the dependent combo is enabled and
    ''' refilled from StockLocation.Get for that location; with none, the combo is disallowed.
    ''' </summary>
    Public Sub LocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                'Property changes
                .DefaultStockLocationIDComboBox.SelectedValue = Nothing
                If .LocationIDComboBox.SelectedValue.HasValue Then
                    .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Allow
                    SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDComboBox.SelectedValue)
                    ' A failed lookup becomes a ScreenDataException, so the catch below flags the
                    ' screen to abort and close rather than leaving an empty list.
                    If Not SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM, False, False)
                    End If
                    ' Events are suppressed only while the combo is refilled, so Initialize does
                    ' not trigger the change handlers for the list it loads.
                    WinForms.Settings.WFSV.IsSuppressEvents = True
                    .DefaultStockLocationIDComboBox.Initialize(SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM.Data, DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                    WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    .DefaultStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disallow
                End If

                'Set dirty
                _cfg.DataBinder.IsDirty = True
                ' Refreshing right after setting dirty lets Save become usable as soon as both
                ' required combos have values.
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Action)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.General, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Each keystroke marks the form dirty and reruns the permission refresh; the quantity text
    ''' itself is not checked here or in Main_IsValid.
    ''' </summary>
    Public Sub MaxQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                'Set dirty
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Action)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.General, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

    Public Sub MinQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                'Set dirty
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Action)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.General, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Product has no dependent control, unlike location, so a change only marks the form dirty and
    ''' refreshes permissions.
    ''' </summary>
    Public Sub ProductIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                'Set dirty
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Action)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.General, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Reached by user picks and by the clearing in the location handler; that clearing happens
    ''' outside the suppressed block.
    ''' </summary>
    Public Sub DefaultStockLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields

                'Set dirty
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Action)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.General, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region " Control Permissions "

    ''' <summary>
    ''' Dirty value recorded by the previous permission refresh; it is overwritten only when
    ''' DataBinder.IsDirty differs from it.
    ''' </summary>
    Private _mainIsDirty As Boolean

    ''' <summary>
    ''' Sets modal permissions on the three main buttons from the binder's dirty flag, Main_IsValid
    ''' and whether the record has an id. The caption and Cancel permission follow isDirty alone.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim newMainSavePermissionType As Security.PermissionType
        Dim newMainCancelPermissionType As Security.PermissionType

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            'Save validation Fields
            If Not Main_IsValid() Then
                isValid = False
            End If

            'Get form dirty states
            If isDirty <> _mainIsDirty Then
                _mainIsDirty = isDirty
                If isDirty Then
                    newMainSavePermissionType = Security.PermissionType.Disallow
                    newMainCancelPermissionType = Security.PermissionType.Edit
                Else
                    newMainSavePermissionType = Security.PermissionType.Allow
                    newMainCancelPermissionType = Security.PermissionType.Allow
                End If
            End If

            'Save
            If isDirty AndAlso isValid Then
                ' Save needs both conditions. For example, a dirty form with a location chosen but
                ' no product gives isValid False, so Save becomes View only.
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
            End If

            'Cancel
            If Not isDirty Then
                ' Cancel stays allowed in every case, and its caption switches to "&Cancel" only
                ' while there are unsaved changes.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow

            'Delete
            If .StockTargetID.HasValue Then
                ' Delete is offered only for a record that already has a StockTargetID, which is
                ' not the case for a new, unsaved target.
                .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
            End If

        End With

    End Sub

    ''' <summary>
    ''' Only location and product are required. Quantities and the default stock location can be
    ''' empty without blocking Save.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .LocationIDComboBox.SelectedValue.HasValue Then Return False
            If Not .ProductIDComboBox.SelectedValue.HasValue Then Return False
            Return True
        End With
    End Function

#End Region

#Region " Initialisation "

    ''' <summary>
    ''' Both flags come from StockTargetID.HasValue, so exactly one of the two is True for any
    ''' record.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .StockTargetID.HasValue, .StockTargetID.HasValue)
        End With
    End Function

    ''' <summary>
    ''' Permission state is reset on the four controls before new state rules are set, and applied
    ''' only at the end, so rules from an earlier state do not carry over.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields

                _currentState = GetState()

                'Get new PermissionType
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .LocationIDComboBox.ControlPermissions.ResetState()
                .ProductIDComboBox.ControlPermissions.ResetState()

                'Main Save Fields
                If _currentState.Edit Then
                    ' For an existing record, location and product are locked, so a saved target
                    ' cannot be moved to another location or product.
                    .LocationIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disallow
                End If
                If _currentState.Edit Then
                    .ProductIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disallow
                End If

                'Apply control permissions, etc
                .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.General, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region " Main Screen Save/Cancel/Delete "

    ''' <summary>
    ''' Each stage can stop the save and return quietly: the permission check, the binder pre-save,
    ''' and the custom pre-save (on failure or exception). After a successful save, the dialog may
    ''' close, the screen may reload in update mode, or it may reset.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim isMainSaveSuccess As Boolean = True
        Dim isMainSaveValid As Boolean = True
        Dim isSave As Boolean = False

        With _cfg.Fields

            'CHECK CONTROL PERMISSIONS
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Allow Then
                Return
            End If

            'RUN PRE SAVE DATABINDING
            If Not _cfg.DataBinder.Main_PreSave Then Return

            'RUN CUSTOM METHOD
            Try
                ' This step is where IsMoveStock is set, by asking the user, before any data is
                ' written; Main_PostSave depends on that flag later.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Return
                End If
            Catch ex As Exception
                ' An exception from the custom method is logged and the save is abandoned without
                ' writing data.
                MainForm.LogCustomMethodException(ex)
                Return
            End Try

            'SAVE DATA, BIND TO FORM
            isMainSaveSuccess = _cfg.DataBinder.Main_Save()

            'Get Save state
            If isMainSaveSuccess Then
                isSave = True
            End If

            'Set success save state
            If isMainSaveSuccess And isMainSaveValid Then
                ' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save applies,
                ' the screen is reinitialised on the same record.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf Not _cfg.IsResetOnSave Then
                    'Or return to existing screen in update mode
                    _cfg.IsInitialised = False
                    ' Read after Main_Save has bound the saved data back to the form, so a newly
                    ' created target reopens under its new id.
                    _cfg.SpawnParameters.StockTargetID = .StockTargetID
                    _cfg.Refresh()
                End If
            End If

            'POST SAVE BUSINESS LOGIC - WORKFLOW, COUNTERS ETC
            If isSave Then
                ' Runs after any refresh above, so it reads the combo selections and IsMoveStock
                ' as they stand at that point.
                _cfg.BusinessLogic.Main_PostSave()
            End If

            'ON SUCCESSFUL SAVE, RESET OR RETURN
            If isMainSaveSuccess And isMainSaveValid Then
                ' Reset-on-save reinitialises the screen only after post-save work, so the stock
                ' move still sees the saved values.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With

    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            ' No dirty check is made; setting DialogResult closes the form when it is shown as a
            ' modal dialog, discarding edits.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel

        End With

    End Sub

    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            ' Nothing is deleted unless the user answers Yes, and the dialog closes with OK only
            ' when the binder reports success.
            If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = Windows.Forms.DialogResult.Yes Then

                Dim isSuccess As Boolean = False

                'DELETE RECORD, SET FLAGS
                isSuccess = _cfg.DataBinder.Delete()

                'ON SUCCESS
                If isSuccess Then
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                End If

            End If
        End With
    End Sub

    ''' <summary>
    ''' Post Save methods are for any logic that needs to be run AFTER the save of the form has completed
    ''' Examples include running counters (outbound invoice number, picking list number, etc.)
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields

            'ONLY MOVE STOCK IF LOCATION CHANGED AND SAVE SUCCESSFUL AND USER SELECTED YES WHEN ASKED TO SELECT MOVE TO NEW DEFAULT STOCK LOCATION
            If Not .IsMoveStock Then
                Return True
            End If
            ' Returns True straight away when no move was requested, so only a failed stock move
            ' makes this method report failure.
            Dim isSuccess As Boolean = True
            ' Current stock is moved using the selected location and product; the remaining
            ' arguments are passed as Nothing and False.
            Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute( _
                 Nothing, _
                 .LocationIDComboBox.SelectedValue, _
                 .ProductIDComboBox.SelectedValue, _
                 Nothing, _
                 Nothing, _
                 False)
            If Not result.Success Then
                isSuccess = False
                ' Non-validation failures are also logged, but the user is shown the error message
                ' for every failure.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If
            Return isSuccess

        End With

    End Function

#End Region

End Class
End Namespace
