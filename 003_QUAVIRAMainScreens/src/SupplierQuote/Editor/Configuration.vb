Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings

Namespace SupplierQuote.Editor

''' <summary>
''' Owns the screen's Fields, DataBinder, BusinessLogic, Controller and View, and drives Initialise,
''' ShowScreen and Refresh. The helpers reach each other through this object.
''' </summary>
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Regions"

#Region "Fields"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Constructor"

#End Region

#Region "Properties"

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
            ' Compares against the control's Name, so it depends on the cancel control being named
            ' exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region "Methods"

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters
        ' Set to False so the next RefreshControls clears the controls and applies the spawn
        ' defaults again.
        IsInitialised = False

        ' Clears an abort flag left from an earlier run, since the Finally block below acts on it.
        ClearAbortAndClose()

        DialogWidth = 520
        DialogHeight = 342
        ScreenName = "SupplierQuote.Editor"
        ScreenTitle = "Supplier Quote"

        Try

            ' Each helper is created only while missing, so calling Initialise again reuses the
            ' existing ones. Fields must come first, and BusinessLogic must exist before
            ' Controller, because the Controller constructor attaches handlers from .Fields to
            ' .BusinessLogic.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch sdEx As Common.Structures.ScreenDataException
            ' Failures are not rethrown. They set the abort flag, and the Finally block reports
            ' them through ScreenCriticalError.
            SetAbortAndClose(CInt(sdEx.ErrorType), sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(ErrorType.OtherError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
            .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .StockTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .StockTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
            .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
            .SupplierQuoteNameTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierQuoteNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
            .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    'Purpose:  To display the screen for the first time, completely refreshing the screen.
    Public Overrides Sub ShowScreen()

        ' Both caches are emptied so the Refresh below cannot show data from an earlier showing of
        ' this screen.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.StockTypeIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()

        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        DataBinder.SetControlInitialValues()

        ' Set last. Until here RefreshControls treats the screen as new, blanking the controls and
        ' applying the spawn defaults.
        IsInitialised = True

    End Sub

    ''' <summary>
    ''' Reads the data from the DB and populates a memory copy of the data.
    ''' Then refresh the controls' data-bindings and Visibility/Enabled/Textbox Locked/Color depending on the User's permission for various data scenarios
    ''' </summary>
    Public Overrides Sub Refresh()
        ' Data is reloaded only when the screen is not yet initialised, when IsDirty is set, or
        ' when SCREENDATA reports itself invalid. Otherwise the in-memory data and control values
        ' are kept.
        Try
            ' NOTE: DO NOT TRIGGER REFRESH FROM WITHIN THE REFRESH METHOD!!!
            ' The screen is completely refreshed in its current state, so a Refresh trigger would result an endless loop.

            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                'Load the screen's data-objects and set up the values in the controls.
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True

            'Enable/Disable all the fields.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialisation, Nothing)

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle() 'Needs to be done after Fields.SupplierQuoteNameTextBox's value is set

            ' Runs after permissions and the subtitle are set, and before focus is placed.
            _businessLogic.RefreshState()
            SelectInitialControl()

            If Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch sdEx As Common.Structures.ScreenDataException
            SetAbortAndClose(CInt(sdEx.ErrorType), sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(ErrorType.OtherError, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try

    End Sub

    'Purpose: To return a view of the screen, that contains (will contain) all of the screen's controls.
    'Output: a View containing the required UI of the screen
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    'INPUT: A key that is being pressed on the keyboard
    'PURPOSE: to Handle any special (alternate) actions if a key is pressed on the keyboard. 
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' With no InitialControl set, focus goes to the first tab-stop control.
        If InitialControl Is Nothing Then
            SelectFirstControl()
        Else
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    ' Purpose: To select the NEXT available control, going in either direction (forwards or backwards), in the Tab order.
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' wrap:=True makes the last control move to the first, and the first to the last when
        ' going backwards.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ' Purpose: To select the first control in the tab order, on the current form-level.
    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

#End Region

End Class

End Namespace
