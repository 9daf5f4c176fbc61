' Builds and owns the voucher picker screen. It creates the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View objects, sizes and titles the dialog, and drives showing and
' refreshing. Initialise must come before ShowScreen, because ShowScreen uses the objects
' Initialise creates. ShowScreen runs Refresh while IsInitialised is still False, so the controls
' are rebound and PostInitialise searches for the spawned voucher. Later Refresh calls skip
' rebinding when the screen is initialised, clean and holding valid data.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Constants

Namespace VoucherNo.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Properties "
        ''' <summary>
        ''' Each of these is created only the first time Initialise runs and is kept for later
        ''' calls.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult
        ''' <summary>
        ''' Save behaviour switches read by MainSaveButton_Click; the constructor defaults make Save
        ''' close the dialog.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        Public Sub New()
            IsInitialised = False
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

        ''' <summary>
        ''' Typed as Object, so ActiveControl and SelectNextControl on it are bound at run time
        ''' against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.DialogForm
            End Get
        End Property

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

        ''' <summary>
        ''' Shadows the base Fields so callers get this screen's Fields type. It is Nothing until
        ''' Initialise runs.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True when the focused control is named CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Startup Methods "

        ''' <summary>
        ''' Resets the initialised and abort flags on every call, but creates each helper object
        ''' only once. A reused configuration therefore keeps its objects, and the Controller does
        ''' not attach its handlers a second time.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False
            Me.ClearAbortAndClose()

            Me.DialogWidth = 340
            Me.DialogHeight = 400
            Me.ScreenName = "VoucherNo.Editor"
            Me.ScreenTitle = "Select Gift Voucher"

            Try
                ' Order matters: the Controller reads Fields and BusinessLogic, so both must exist
                ' before it is built.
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
                ' Runs on every Initialise, after all helper objects exist.
                _customMethods.Initialise()

            Catch eDataError As ScreenDataException
                Me.SetAbortAndClose(eDataError.ErrorType, eDataError.Message, Nothing, eDataError.ParameterText, eDataError.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrMsgCategory.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the permissions of the screen's controls
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            ' Applies each listed control's and label's configured permission; the Cancel button
            ' is not in this list.
            Me.Fields.ClientNameTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            Me.Fields.ValueRemainingTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.ValueRemainingTextBox_Label.ControlPermissions.ApplyPermissionType()
            Me.Fields.VoucherNoTextTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.VoucherNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            Me.Fields.VoucherValueTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.VoucherValueTextBox_Label.ControlPermissions.ApplyPermissionType()
            Me.Fields.WooCommerceVoucherNoTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.WooCommerceVoucherNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            Me.Fields.SearchTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.SearchTextBox_Label.ControlPermissions.ApplyPermissionType()

            Me.Fields.MainSaveButton.ControlPermissions.ApplyPermissionType()

        End Sub


        Public Overrides Sub ShowScreen()

            ' Events are suppressed only while the cached screen data is cleared, and are switched
            ' back on before Refresh.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing ' refresh data on showing

            WFSV.IsSuppressEvents = False
            ' Runs while IsInitialised is still False, so Refresh rebinds the controls and runs
            ' PostInitialise.
            Refresh()
            ' Enter presses Save and Escape presses Cancel.
            Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

            ' The save button is shown to the user as Select.
            Me.Fields.MainSaveButton.Caption = "Select"

            ''Need to set initial control values prior to first applying permissions 
            Me.DataBinder.SetControlInitialValues()

            ' Set last, so every Refresh from here on takes the initialised path.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()

            Try
                ' Rebinds unless the screen is initialised, clean and holding valid data. Example:
                ' IsInitialised True, IsDirty False and SCREENDATA valid make both sides of the
                ' OrElse False, so the controls are left as the user sees them.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse
                    Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True 'used in UserRefreshAllScreens(exclude cloud data refresh)

                ' PostInitialise runs only before the screen counts as initialised. Any message it
                ' returns aborts the screen through the Catch below.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If

                'done with response and set the specific screen uneditable and custom methods 
                ' thru all the DataBinding, LostFocus and UpdateControl  calls 
                ' so just use this one call to standardise the calling and setting 
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)

                _businessLogic.RefreshState() ''does NOT need Key datarow as no JSON grid


                SelectInitialControl()

                ' The main form's menu items are refreshed only when RENNONOR.IsRefreshMenuCount
                ' is set.
                If RENNONOR.IsRefreshMenuCount Then
                    QUAVIRA.Main.MainForm.RefreshMenuItems()
                End If

            Catch eDataError As ScreenDataException
                Me.SetAbortAndClose(eDataError.ErrorType, eDataError.Message, Nothing, eDataError.ParameterText, eDataError.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrMsgCategory.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' Forwarded so that BusinessLogic handles all the shortcut keys.
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region " Only ShowDialog Screens "

        ''' <summary>
        ''' Focuses InitialControl when one is set; otherwise it falls back to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
            ' Steps only through tab stops, enters nested containers, and wraps at either end.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Searching from the form itself selects its first tab stop. If that is a
            ' NonMaskedTextBox, its selection is then reset.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf (Me.Screen.ActiveControl) Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
