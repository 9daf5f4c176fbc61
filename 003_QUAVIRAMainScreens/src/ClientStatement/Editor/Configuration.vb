' Configures the Generate Client Statement dialog and owns its collaborators: Fields, DataBinder,
' BusinessLogic, Controller and View, each created once and handed this object. Initialise sets
' the size and titles and builds them. ShowScreen clears cached screen data and refreshes, wires
' Enter and Escape to Generate and Cancel, then marks the screen initialised. Refresh reloads
' controls when needed, then recomputes permissions and state and sets focus. Errors in Initialise
' and Refresh go through SetAbortAndClose to MainForm.ScreenCriticalError.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Client.Selector
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings.Subscribe
Imports CloudStreet.WinForms.Messageboxes
Imports CloudStreet.WinForms.Subscription
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework.Screen
Imports QUAVIRA.Common.Interfaces

Namespace ClientStatement.Editor

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' These defaults make a successful Generate close the dialog rather than reset it.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

#Region " Private Members "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Public Members"

    ''' <summary>
    ''' Stays False until ShowScreen finishes. While it is False, RefreshControls clears the IDs and
    ''' seeds a new statement's ClientID from SpawnParameters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    ''' <summary>
    ''' Has no declared type, so members such as ActiveControl and SelectNextControl are resolved
    ''' late against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen()
      Get
        Return Me.DialogForm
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

    ''' <summary>
    ''' Shadows the base Fields to return the screen-specific type stored in the base _fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Compares by control name, so it depends on the active control being named CancelButton.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Clears any previous abort before building. The Is Nothing checks create each collaborator
    ''' only on the first call. Controller comes after Fields and BusinessLogic because it attaches
    ''' handlers to both.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      'SpawnParameters
      Me.SpawnParameters = spawnParameters

      IsInitialised = False

      MyBase.ClearAbortAndClose()

      DialogWidth = 520
      DialogHeight = 226
      ScreenName = "ClientStatement.Editor"
      ScreenTitle = "Generate Client Statement"

      Try
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(, , ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Applies the starting permissions of the client selector, its label and button, and Save.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ClientIDSelector.ControlPermissions.ApplyPermissionType()
        .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
        .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()


      End With
    End Sub

    ''' <summary>
    ''' CacheItem is cleared with events suppressed, so no handlers react to the reset. Refresh then
    ''' runs while IsInitialised is still False, so the controls are cleared and reloaded.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()

      ' Enter triggers Generate and Escape triggers Cancel.
      DirectCast(DialogForm, System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl
      DirectCast(DialogForm, System.Windows.Forms.Form).CancelButton = Fields.MainCancelButton.ButtonControl

      Fields.MainSaveButton.Caption = "Generate"

      DataBinder.SetControlInitialValues()

      ' Set last, so later Refresh calls reload controls only when the data is dirty or SCREENDATA
      ' is invalid.
      IsInitialised = True
    End Sub

    ' Only necessary to customise the stuff that cant be done with data
    Public Overrides Sub Refresh()
      Try
        ' Reloads unless the screen is initialised, clean and SCREENDATA is valid. For example,
        ' initialised with IsDirty True gives Not (True AndAlso False) = True, so the controls
        ' reload.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        ' Permissions are recomputed before RefreshState, so its reapplication of Save uses the
        ' new modal setting.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Program)
        _businessLogic.RefreshState()

        ' Focus
        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(, , ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub


    ''' <summary>
    ''' Prefers the configured InitialControl, otherwise the first tab stop.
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
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself moves to its first tab stop. A NonMaskedTextBox that
      ' receives focus has its selection reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

  End Class

End Namespace
