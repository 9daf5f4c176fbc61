' Builds and runs a settings editor dialog. Initialise creates the Fields, DataBinder,
' BusinessLogic, Controller and View objects in a fixed order, and each one receives this
' configuration. ShowScreen clears the cached screen data with events suppressed and calls
' Refresh. It then makes the Save and Cancel buttons the form's accept and cancel buttons, and
' records the initial picker values. Refresh reloads the controls from data only when needed, then
' updates permissions and state through BusinessLogic and sets focus. Any exception in Initialise
' or Refresh becomes an abort-and-close state, which is reported to MainForm.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings

Namespace Config.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration


#Region " --- VBGenerics --- "

#Region " - Declarations - "

    Private _view As QUAVIRA.Main.Screens.Config.Editor.View
    Private _dataBinder As QUAVIRA.Main.Screens.Config.Editor.DataBinder
    Private _businessLogic As QUAVIRA.Main.Screens.Config.Editor.BusinessLogic
    Private _controller As QUAVIRA.Main.Screens.Config.Editor.Controller

#End Region

    ''' <summary>
    ''' False from Initialise until the end of ShowScreen. While False, DataBinder.RefreshControls
    ''' blanks every field and takes ConfigID from SpawnParameters. Once True, Refresh can skip
    ''' reloading the controls.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As QUAVIRA.Main.Screens.Config.Editor.SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#Region " - Properties - "

    ''' <summary>
    ''' Typed as Object, so the SelectNextControl and ActiveControl calls made through it are
    ''' resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return MyBase.DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As QUAVIRA.Main.Screens.Config.Editor.BusinessLogic
        Get
            Return Me._businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As QUAVIRA.Main.Screens.Config.Editor.DataBinder
        Get
            Return Me._dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields As QUAVIRA.Main.Screens.Config.Editor.Fields
        Get
            Return CType(_fields, QUAVIRA.Main.Screens.Config.Editor.Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " - Methods - "

#Region " -- Initialise -- "

    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        ' DataBinder.RefreshControls later reads ConfigID from this cast object when it resets the
        ' fields.
        Me.SpawnParameters = CType(spawnParameters, QUAVIRA.Main.Screens.Config.Editor.SpawnParameters)
        Me.IsInitialised = False

        ' Clears any earlier abort state, so the Finally check below reacts to this call's
        ' outcome.
        Me.ClearAbortAndClose()

        Me.DialogWidth = 1120  'No need to worry about this until a Design has been produced (just put something here for those developers who may wish to investigate).
        Me.DialogHeight = 545 'No need to worry about this until a Design has been produced (just put something here for those developers who may wish to investigate).
        Me.ScreenName = "Config.Editor"
        Me.ScreenTitle = "Vinotek Options"

        'Do NOT change the following lines : 
        Try
            'Must go here (1) instance of Fields; Note : this must be initialised first !!!!!!!!!!!!!!!!!!!!!!!!!!
            If _fields Is Nothing Then _fields = New QUAVIRA.Main.Screens.Config.Editor.Fields(Me)
            'Must go here (2) instance of DataBinder.
            If _dataBinder Is Nothing Then _dataBinder = New QUAVIRA.Main.Screens.Config.Editor.DataBinder(Me)
            'Must go here (3) instance of BusinessLogic.
            If _businessLogic Is Nothing Then _businessLogic = New QUAVIRA.Main.Screens.Config.Editor.BusinessLogic(Me)
            'Must go here (4) instance of Controller.
            If _controller Is Nothing Then _controller = New QUAVIRA.Main.Screens.Config.Editor.Controller(Me)
            'Must go here (5) instance of View.
            If _view Is Nothing Then _view = New QUAVIRA.Main.Screens.Config.Editor.View(Me)

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' and these are passed through unchanged.
            Me.SetAbortAndClose(CType(ex.ErrorType, QUAVIRA.Common.Constants.ScreenDataErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(QUAVIRA.Common.Constants.ScreenDataErrorType.Unknown, , ex)
        Finally
            ' Runs on success and on failure, so either catch above leads to
            ' MainForm.ScreenCriticalError.
            If Me.IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region " -- ApplyInitialPermissions -- "

    ''' <summary>
    ''' Applies permissions to each editable control, its label and the Save button. The Cancel
    ''' button is not included in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .BankDetailsTextTextBox.ControlPermissions.ApplyPermissionType()
            .BankDetailsTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompanyFooterTextTextBox.ControlPermissions.ApplyPermissionType()
            .CompanyFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CriticalStockLevelPercentTextBox.ControlPermissions.ApplyPermissionType()
            .CriticalStockLevelPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrentDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
            .CurrentDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderEmailCCTextBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderEmailCCTextBox_Label.ControlPermissions.ApplyPermissionType()
            .RRPMarginTextBox.ControlPermissions.ApplyPermissionType()
            .RRPMarginTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SageFromDateDatePicker.ControlPermissions.ApplyPermissionType()
            .SageFromDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .SageToDateDatePicker.ControlPermissions.ApplyPermissionType()
            .SageToDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .TestEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
            .TestEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WWAgencyBankDetailsTextTextBox.ControlPermissions.ApplyPermissionType()
            .WWAgencyBankDetailsTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WWAgencyCompanyFooterTextTextBox.ControlPermissions.ApplyPermissionType()
            .WWAgencyCompanyFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

#End Region

#Region " -- ShowScreen -- "

    ''' <summary>
    ''' The order matters. Refresh must run while IsInitialised is still False so the data is
    ''' loaded. SetControlInitialValues then captures the loaded values. IsInitialised is set last,
    ''' so later Refresh calls may skip the reload.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        ' == Reset Screen Data = NO EVENTS
        WFSV.IsSuppressEvents = True
        ' Events are suppressed around this step so control handlers do not react while the cache
        ' is cleared.
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        ' == Refresh ==
        Me.Refresh()

        ' == Set Initial Button Focus ==
        CType(Me.DialogForm, Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        ' Pressing Escape triggers the Cancel button, and Enter (line above) triggers Save.
        CType(Me.DialogForm, Windows.Forms.Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

        ' == Reset and Set Initial Values IN Controls ==
        Me.DataBinder.SetControlInitialValues()

        ' == Set Initialise FLag ==
        Me.IsInitialised = True

        ' == Set Next Control as ViewButon ==
        'NO FOCUS CHANGE FROM HERE

    End Sub

#End Region

#Region " -- Refresh -- "

    ''' <summary>
    ''' Example: after a clean ShowScreen with valid SCREENDATA, the reload is skipped and only
    ''' permissions, state and focus are refreshed. If the DataBinder is dirty, not yet initialised,
    ''' or the data is invalid, the controls are reloaded from the data layer, which overwrites
    ''' edits and clears IsDirty.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try

            ' == Data Load == 
            If Not ((Me.IsInitialised = True AndAlso Me._dataBinder.IsDirty = False) AndAlso SCREENDATA.IsValid = True) Then Me._dataBinder.RefreshControls()

            ' == DialogForm Is Loaded ==
            Me.IsContentShowing = True

            ' == Main - Refresh Control Permissions == 
            Me._businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ScreenRefresh)

            ' Runs after permissions so the state logic sees the permissions just applied.
            Me._businessLogic.RefreshState()

            ' == Set Next Control == 
            Me.SelectInitialControl()

            ' == RefreshMenuCount == 
            If RENNONOR.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' Reached, for example, when DataBinder.LoadScreenData throws because the config
            ' lookup fails or does not return a single row.
            Me.SetAbortAndClose(CType(ex.ErrorType, QUAVIRA.Common.Constants.ScreenDataErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(QUAVIRA.Common.Constants.ScreenDataErrorType.Unknown, , ex)
        Finally
            If Me.IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

#End Region

#Region " -- ScreenView -- "

    ''' <summary>
    ''' _view is created in Initialise, so that must run before the screen view is requested.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

        'if you do need to add code then Add it to View.vb
        Return Me._view.CreateScreen()

    End Function

#End Region

#Region " -- KeyDown - "

    ''' <summary>
    ''' Key handling is delegated entirely to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        Me._businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " -- SpecialMethods -- "

    ''' <summary>
    ''' Uses InitialControl when one is set, otherwise falls back to the first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
        ' With wrap set, moving past the last tab stop returns to the first one, and moving back
        ' before the first goes to the last.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab stop. A NonMaskedTextBox that
        ' receives focus then has its selection reset.
        Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf (Me.Screen.ActiveControl) Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

#End Region

#End Region

End Class

''' <summary>
''' Immutable pair of Add and Edit flags, which can only be set through the constructor.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
        Me.Add = Add
        Me.Edit = Edit
    End Sub
End Structure

End Namespace
