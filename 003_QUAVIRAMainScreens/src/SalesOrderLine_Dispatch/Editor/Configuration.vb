' Sets up and drives the dispatch confirmation dialog for one sales order line. Initialise builds
' the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View objects, and each is
' handed this Configuration as the shared hub through which they reach each other. ShowScreen
' clears the SCREENDATA cache items. Refresh then reloads the controls through DataBinder and asks
' BusinessLogic to recompute permissions and state. IsInitialised stays False until the end of
' ShowScreen, which makes the first refresh reset every field and read the line ID from
' SpawnParameters. Errors in Initialise and Refresh become an abort-and-close request that is
' reported to MainForm.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Namespace SalesOrderLine_Dispatch.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        ''' <summary>
        ''' The screen starts uninitialised so the first Refresh resets every control; IsCloseOnSave
        ''' and IsResetOnSave get fixed defaults here and nothing in this class changes them.
        ''' </summary>
        Public Sub New()
            IsInitialised = False
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Can run more than once: IsInitialised and the abort flag are reset, but each
        ''' collaborator is created only if missing, so a repeat call reuses the existing objects.
        ''' Creation order matters, because Controller's constructor attaches handlers taken from
        ''' Fields and BusinessLogic, so both must already be assigned.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ' Abort and Close
            ClearAbortAndClose()
            DialogWidth = 620
            DialogHeight = 545
            ScreenName = "SalesOrderLine_Dispatch.Editor"
            ScreenTitle = "Confirm Order Item Dispatch"
            Try
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New View(Me)
                End If
                _customMethods.Initialise()
            Catch ex As ScreenDataException
                ' ScreenDataException carries its own error type, parameter text and user message,
                ' and these are passed through; any other exception goes to the generic branch
                ' with code 19 and the exception attached.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(19, Nothing, ex)
            Finally
                ' Checked in Finally so that an abort requested by either catch, or one already
                ' set during the Try, reaches MainForm.ScreenCriticalError.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission to each listed control and its label, and then to the
        ''' main save button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OutstandingQtyTextBox.ControlPermissions.ApplyPermissionType()
                .OutstandingQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .ProductFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DefaultDispatchStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .DefaultDispatchStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                ' Buttons (Main)
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        Public Overrides Sub ShowScreen()
            ' Both cache items are cleared while WFSV.IsSuppressEvents is on, so the following
            ' Refresh has to fetch fresh data.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.DefaultDispatchStockLocationIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' IsInitialised is still False here, so Refresh always reloads the controls; it
            ' becomes True only after the buttons and initial values are set.
            Refresh()
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
            Fields.MainSaveButton.Caption = "Confirm"
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub
        Public Overrides Sub Refresh()
            Try
                ' Reloads unless the screen is initialised, clean and its SCREENDATA is valid.
                ' Example: initialised, IsDirty False, IsValid True gives Not True OrElse False,
                ' so nothing reloads; with IsDirty True the reload runs and the edited values are
                ' replaced with freshly loaded ones.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                ' Permissions are recalculated after the reload because RefreshControls sets the
                ' stock location combo's dependency permission.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenLoad)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(19, Nothing, ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' Falls back to the first tab stop on the dialog when no InitialControl is set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Screen is typed Object, so this is a late-bound call to the form's
            ' SelectNextControl: tab-stop controls only, nested containers included, wrapping at
            ' the ends.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Starting from the form itself picks its first tab-stop control; if that is a
            ' NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub


        ''' <summary>
        ''' Returns DialogForm as Object, so every member used through Screen is resolved at run
        ''' time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm
            End Get
        End Property
        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property
        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' Compares by control name only, so it needs an active control to exist and gives True
        ''' only when that control is named CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
    End Class
End Namespace
