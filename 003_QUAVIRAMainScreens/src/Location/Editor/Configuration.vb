' Sets up and drives a dialog for editing one location record, named "Location.Editor" and titled
' "Depot". Initialise builds the screen's Fields, DataBinder, BusinessLogic, Controller and View,
' and each is given this configuration, through whose properties they reach one another.
' ShowScreen clears cached data and calls Refresh, which reloads the controls, reapplies
' permissions and state, and moves focus. IsInitialised is set only after that, and it changes how
' later refreshes treat unsaved edits. A failure in Initialise or Refresh ends in SetAbortAndClose
' and a critical error reported to the main form.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports QUAVIRA.Common.Helpers

Namespace Location.Editor

Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' False until ShowScreen completes. While it is False, DataBinder.RefreshControls clears every
    ''' control and takes LocationID from SpawnParameters, and Refresh reloads even when there are
    ''' unsaved edits.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Screen is typed as Object, so ActiveControl, SelectNextControl and the other members used on
    ''' it are resolved late, at run time.
    ''' </summary>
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
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' True when focus is on the control whose Name is "CancelButton". Only the name is compared.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#Region " Interface "

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Cleared here so that the Refresh run by ShowScreen treats the screen as newly opened,
        ' even when this configuration object is reused.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        Me.DialogWidth = 620
        Me.DialogHeight = 574

        Me.ScreenName = "Location.Editor"
        Me.ScreenTitle = "Depot"
        Try
            ' Each part is created at most once per configuration, and the order matters.
            ' Controller's constructor reads Fields and BusinessLogic to attach its handlers, so
            ' both must exist before it. Keeping existing instances also stops a repeated
            ' Initialise from wiring the same handlers twice.
            If Fields Is Nothing Then
                _fields = New Fields(Me)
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
        Catch ex As Common.Structures.ScreenDataException
            ' A data-load failure carries its own error type, parameter text and user message. Any
            ' other exception is passed on as an unknown error.
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(CloudStreet.ERRORTYPE.UNKNOWN, Nothing, ex)
        Finally
            ' Runs whether or not an exception was caught, so an abort flag set at any point
            ' during setup leads to a critical error report.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Location\Location.Editor\Configuration.vb", "Initialise")
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AddressTextTextBox.ControlPermissions.ApplyPermissionType()
            .AddressTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ContactTextTextBox.ControlPermissions.ApplyPermissionType()
            .ContactTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .DepartmentCodeTextBox.ControlPermissions.ApplyPermissionType()
            .DepartmentCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LocationTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .LocationTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .RemoteServerIDComboBox.ControlPermissions.ApplyPermissionType()
            .RemoteServerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
            .DefaultStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .DefaultStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Suppress events while refreshing combo boxes etc
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        ' Clear any cache items so we have the latest information to work with
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.LocationTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.RemoteServerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = Nothing
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh clears the controls and loads the
        ' record named in SpawnParameters.
        Me.Refresh()

        ' Setting the form's AcceptButton and CancelButton makes Enter press the save button and
        ' Escape press the cancel button, so the keyboard reaches the same Click handlers that
        ' Controller attached.
        CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl

        DataBinder.SetControlInitialValues()

        ' From this point on, Refresh keeps the user's unsaved edits unless SCREENDATA reports
        ' that it is not valid.
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are reloaded unless the screen is already shown and has unsaved edits, but
            ' a not-valid SCREENDATA forces a reload anyway. For example, IsInitialised True,
            ' IsDirty True and IsValid True skips the reload. The same values with IsValid False
            ' reload the controls and drop the edits.
            If (Not (IsInitialised AndAlso _dataBinder.IsDirty)) OrElse (Not SCREENDATA.IsValid) Then
                _dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            ' Runs after any reload of control values, and it runs on every refresh whether or not
            ' the controls were reloaded.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(CloudStreet.ERRORTYPE.UNKNOWN, Nothing, ex)
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Location\Location.Editor\Configuration.vb", "Refresh")
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' A set InitialControl takes priority. Otherwise focus goes to the first tab stop on the form.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
            Exit Sub
        End If
        SelectFirstControl()
    End Sub

#End Region

#Region " Methods "

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' With wrap True the move cycles from the last tab stop back to the first. With nested
        ' True, controls inside containers are included.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control. If that control is a
        ' NonMaskedTextBox, its selection is then reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

End Class

End Namespace
