' Runs the bottling item editor dialog and wires its parts together. Initialise sets the dialog
' size and title and creates the Fields, DataBinder, BusinessLogic, Controller and View objects,
' each given this Configuration so they share its state. ShowScreen must follow Initialise: it
' clears the cached row, calls Refresh, binds Enter and Escape to the save and cancel buttons, and
' only then marks the screen initialised. Refresh reloads controls through the DataBinder when
' needed, then asks BusinessLogic to recompute permissions and state. Any failure goes through
' SetAbortAndClose and is then reported to MainForm.ScreenCriticalError.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Types
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings

Namespace BondedPickListItem.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares by control name, so a control named "CancelButton" counts wherever it
                ' sits on the form.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Cleared so that the next RefreshControls treats the screen as new, resets every
            ' field and takes the id again from SpawnParameters.
            _IsInitialised = False
            ' Clears any earlier abort request, so the Finally check below reacts only to a
            ' failure in this call.
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 458
            ScreenName = "BondedPickListItem.Editor"
            ScreenTitle = "Bottling Item"

            Try
                ' Each part is created only when missing, so calling Initialise again on the same
                ' Configuration keeps the existing instances and their state.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                ' ScreenDataException carries its own error type, parameter text and user message;
                ' any other exception is recorded as Unknown with the exception itself.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ErrorType.Unknown, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Reports to MainForm only when an abort was requested, whether by the catches
                ' above or by the code run inside the Try.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each editable control together with its label,
        ''' plus the product selector button and the save button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                .BottlingCostExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .BottlingCostExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()

                .FromRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                .FromRotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MiscCostExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .MiscCostExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()

                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .PurchaseOrderLineNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ToItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ToItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ToRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                .ToRotationNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ToProductIDSelector.ControlPermissions.ApplyPermissionType()
                .ToProductIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ToProductIDSelector_Button.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached row is cleared, so change handlers do not
            ' react to the reset.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            ' Runs while IsInitialised is still False, so RefreshControls does the full first-load
            ' reset and read.
            Refresh()
            ' AcceptButton and CancelButton make Enter press the save button and Escape press the
            ' cancel button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()
            ' Set last so that later Refresh calls skip the first-load reset and keep the current
            ' id.
            _IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Reloads when not yet initialised, when the binder is dirty, or when SCREENDATA
                ' is not valid. Example: initialised, IsDirty False and data valid gives Not(True
                ' And True) = False, so nothing is reloaded; with IsDirty True the controls are
                ' reloaded.
                If (Not (_IsInitialised AndAlso Not _dataBinder.IsDirty)) OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' Permissions are recomputed on every refresh, whether or not the controls were
                ' reloaded.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Display, Nothing)

                _businessLogic.RefreshState()

                SelectInitialControl()
                ' The main menu is refreshed only when RENNONOR asks for menu counts to be
                ' updated.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ErrorType.Unknown, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' Relies on _view, which exists only after Initialise has run.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' An InitialControl set elsewhere takes priority; otherwise the first tab-stop control
            ' gets focus.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' With wrap on, moving past the last tab stop returns to the first, and nested
            ' controls inside containers are included.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself picks the first tab-stop control in tab order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' For a NonMaskedTextBox the selection is reset after focus lands, so the first field
            ' does not start with a leftover selection.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class
End Namespace
