' Runs the delivery address editor dialog, with this class as the hub that the fields, data
' binder, business logic, controller and view all receive and share. Initialise sizes and names
' the dialog and creates each part only if it is still Nothing, so calling it again reuses the
' existing instances. ShowScreen clears the cached screen data, runs Refresh, wires the dialog's
' Enter and Escape keys to the save and cancel buttons, and only then sets IsInitialised. Refresh
' asks the data binder to reload controls when needed, then reapplies permissions, state and focus
' through the business logic. Errors in Initialise or Refresh are recorded with SetAbortAndClose
' and reported through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos

Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants


Namespace Address_SalesOrderDelivery.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	''' <summary>
	''' Stays False until ShowScreen has finished. DataBinder.RefreshControls checks it to decide
	''' whether to clear every control and take AddressID and SalesOrderID from SpawnParameters.
	''' </summary>
	Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Declared without a type, so it is Object and member calls on it are late bound.
    ''' </summary>
    Friend ReadOnly Property Screen
        Get
            Return DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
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
            ' Casts the base class's _fields to this screen's Fields type. Initialise creates it
            ' before the other parts.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        Me.IsInitialised = False

        ' Resets the abort flag first, so a failure left from an earlier run does not make the
        ' Finally block report a critical error.
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 429
        ScreenName = "Address_SalesOrderDelivery.Editor"
        ScreenTitle = "Delivery Address"

        Try
                ' Each part is passed this configuration, and later code reaches the others
                ' through it.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

        Catch ex As ScreenDataException
            ' Keeps the error type, parameter text and user message from the data exception. The
            ' Finally block below then reacts to the flag this sets.
            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ErrorType.Unexpected, ex:=ex)

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies the permission type of each listed control. Text boxes and check boxes also have
    ''' their label done, while the three buttons have only the control itself.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .Address1TextBox.ControlPermissions.ApplyPermissionType()
            .Address1TextBox_Label.ControlPermissions.ApplyPermissionType
			.Address2TextBox.ControlPermissions.ApplyPermissionType()
            .Address2TextBox_Label.ControlPermissions.ApplyPermissionType
			.Address3TextBox.ControlPermissions.ApplyPermissionType()
            .Address3TextBox_Label.ControlPermissions.ApplyPermissionType
			.CountryTextBox.ControlPermissions.ApplyPermissionType()
            .CountryTextBox_Label.ControlPermissions.ApplyPermissionType
			.CountyTextBox.ControlPermissions.ApplyPermissionType()
            .CountyTextBox_Label.ControlPermissions.ApplyPermissionType
			.IsMainDeliveryAddressCheckBox.ControlPermissions.ApplyPermissionType()
            .IsMainDeliveryAddressCheckBox_Label.ControlPermissions.ApplyPermissionType
			.IsMainInvoiceAddressCheckBox.ControlPermissions.ApplyPermissionType()
            .IsMainInvoiceAddressCheckBox_Label.ControlPermissions.ApplyPermissionType
			.PostcodeTextBox.ControlPermissions.ApplyPermissionType()
            .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType
			.TownTextBox.ControlPermissions.ApplyPermissionType()
            .TownTextBox_Label.ControlPermissions.ApplyPermissionType
			.IsClientAddressUpdateCheckBox.ControlPermissions.ApplyPermissionType()
            .IsClientAddressUpdateCheckBox_Label.ControlPermissions.ApplyPermissionType
			.Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the cache is cleared, so no change handlers run.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh always reloads the controls on this first
        ' pass.
        Refresh()

        ' Standard WinForms behaviour: Enter presses the save button and Escape presses the cancel
        ' button.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

		' Setting up delete button as a clear button:
		Fields.MainDeleteButton.Caption = "Clear"

		DataBinder.SetControlInitialValues()
        ' Set only after the first full load. Later Refresh calls then keep AddressID, reloading
        ' the controls only when the screen is dirty or its data is not valid.
        IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()
        Try
            ' Example: after ShowScreen, if the binder is not dirty and SCREENDATA is valid, the
            ' controls keep their values and only permissions, state and focus are refreshed.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If
            ' Set even when the reload is skipped.
            IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.RefreshScreen)
            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As ScreenDataException
            SetAbortAndClose(CInt(ex.ErrorType), ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ErrorType.Unexpected, ex:=ex)

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub


    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub


    ''' <summary>
    ''' Uses InitialControl when one is set, otherwise the first tab-stop control on the dialog.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Not InitialControl Is Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' The arguments mean: stop only at tab stops, include nested controls, and wrap around at
        ' the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox
        ' then has its selection reset.
        Screen.SelectNextControl(Screen, True, True, True, True)
        If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub


End Class

End Namespace
