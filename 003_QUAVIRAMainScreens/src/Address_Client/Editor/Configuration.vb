' Builds the editor's collaborators once and drives the screen lifecycle through them. Initialise
' stores the spawn parameters and creates Fields, DataBinder, BusinessLogic, Controller and View,
' each handed this Configuration as their shared context. ShowScreen then clears the cached row,
' refreshes the screen and hooks the form's accept and cancel buttons. Refresh reloads data only
' when it needs to, then reapplies permissions, state and focus. Failures in Initialise or Refresh
' become an abort-and-close state, which is reported to MainForm as a critical error.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace Address_Client.Editor
Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Initialise creates these only when they are Nothing, so a second Initialise on the same
    ''' Configuration reuses the existing instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' False from Initialise until ShowScreen completes; Refresh and DataBinder.RefreshControls
    ''' read it to decide whether to clear the fields and reload from the spawn parameters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' DataBinder reads this on first load: AddressID picks the record to edit, and when that is
    ''' Nothing, ClientID is used for a new address.
    ''' </summary>
    Public Overloads Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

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
            ' Matches by control name, so this is True only when the focused control is named
            ' exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Reset so that the next RefreshControls treats this as a first load and clears every
        ' field.
        IsInitialised = False

        ' Clears any abort left from an earlier run, so the Finally check reacts only to failures
        ' raised during this call.
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 429

        ScreenName = "Address_Client.Editor"
        ScreenTitle = "Client Address"

        Try
            Try
                ' Fields must exist first because the other constructors read it. Controller must
                ' follow Fields and BusinessLogic because its constructor attaches BusinessLogic
                ' handlers to the controls in Fields.
                If _fields Is Nothing Then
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

            Catch dataException As Common.Structures.ScreenDataException
                ' A ScreenDataException keeps its own error type, parameter text and user message;
                ' any other exception is reported as an initialisation failure with the exception
                ' attached.
                SetAbortAndClose(dataException.ErrorType, dataException.Message, Nothing, dataException.ParameterText, dataException.UserErrorMessage, Nothing)
            Catch exception As Exception
                SetAbortAndClose(ErrorTypes.InitialisationException, Nothing, exception, Nothing, Nothing, Nothing)
            End Try
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    ' Used to apply initial permissions after the screen has been created but before the data is bound.
    Public Overrides Sub ApplyInitialPermissions()
        ' Applies permissions to each input, its label and the action buttons before binding; a
        ' control added to Fields needs its own line here to receive permissions.
        With Fields
            .Address1TextBox.ControlPermissions.ApplyPermissionType()
            .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
            .Address2TextBox.ControlPermissions.ApplyPermissionType()
            .Address2TextBox_Label.ControlPermissions.ApplyPermissionType()
            .Address3TextBox.ControlPermissions.ApplyPermissionType()
            .Address3TextBox_Label.ControlPermissions.ApplyPermissionType()
            .CountryTextBox.ControlPermissions.ApplyPermissionType()
            .CountryTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CountyTextBox.ControlPermissions.ApplyPermissionType()
            .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsMainDeliveryAddressCheckBox.ControlPermissions.ApplyPermissionType()
            .IsMainDeliveryAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsMainInvoiceAddressCheckBox.ControlPermissions.ApplyPermissionType()
            .IsMainInvoiceAddressCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
            .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TownTextBox.ControlPermissions.ApplyPermissionType()
            .TownTextBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Suppress events and clear screen data
        WFSV.IsSuppressEvents = True
        ' The cached row is cleared while WFSV.IsSuppressEvents is set. Because IsInitialised is
        ' still False here, the Refresh below always calls RefreshControls and loads fresh data.
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()

        ' Must go on the form and not the DataTab
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        ' Set combo box values using list rather than binding to avoid ecssive visits to the database
        DataBinder.SetControlInitialValues()

        ' Set only after the first Refresh, so later Refresh calls can skip reloading when nothing
        ' is dirty.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            Try
                ' Set screen dirty unless the screen has been initialised and this is a swap between two items with the same
                ' parent(s). In all other cases there is no faster way of updating and the screen is fully populated from
                ' scratch.

                If Not _IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                ' dropped out of loading screen
                IsContentShowing = True

                ' dropped out of EnableDisable
                _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.NotSet, Nothing)

                ' Refresh state after data change or control enable/disable
                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch dataException As Common.Structures.ScreenDataException
                SetAbortAndClose(dataException.ErrorType, dataException.Message, Nothing, dataException.ParameterText, dataException.UserErrorMessage, Nothing)
            Catch exception As Exception
                SetAbortAndClose(ErrorTypes.InitialisationException, Nothing, exception, Nothing, Nothing, Nothing)
            End Try
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen

    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' An assigned InitialControl gets both Focus and Select; without one, focus goes to the
        ' first tab stop.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Visits only tab-stop controls, including those nested in containers; wrap makes a move
        ' past the last control return to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control; if that control is a
        ' NonMaskedTextBox, ResetSelection is called on it.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class
End Namespace
