' Owns one editor screen's settings and components and drives its lifecycle. Initialise stores the
' spawn parameters, sets size and titles, and creates the fields, binder, business logic,
' controller and view once each. ShowScreen then clears the cached screen data, refreshes, wires
' Enter and Escape to Save and Cancel, and marks the screen initialised. Refresh reloads the
' controls only when needed, then recomputes button permissions and state and picks the focus. The
' other components reach each other through this object, and IsInitialised decides whether a
' refresh resets the fields from the spawn parameters.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Exceptions
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ClientPriceGroup.Editor

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' When False, the next RefreshControls clears the fields and takes the ID from
    ''' SpawnParameters; ShowScreen sets it True, and a save clears it to force a reload.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' With these defaults, a successful save closes the dialog with OK and the reset-on-save path
    ''' is not taken.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so ActiveControl and SelectNextControl calls through it are late-bound and
    ''' resolved at run time.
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

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Compares the focused control's Name with a fixed string, so it depends on that control
        ' being named exactly CancelButton.
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      'Save any parameters
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      IsInitialised = False

      'Clear the Aborting and Closing Flags
      ClearAbortAndClose()

      '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

      DialogWidth = 620
      DialogHeight = 226

      'Name & Title
      ScreenName = "ClientPriceGroup.Editor"
      ScreenTitle = "Exception Group"

      '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

      Try

        'Create Fields/Controls
        If _fields Is Nothing Then
          ' Creation order matters: Controller attaches handlers from Fields and BusinessLogic, so
          ' both must exist first. The null checks stop repeat calls from building a second set
          ' and attaching the handlers twice.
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

      Catch ex As ScreenDataException
        ' A failure while building the components aborts the screen the same way as the handlers
        ' in BusinessLogic.
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType:=19, ErrorException:=ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .ClientPriceGroupNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientPriceGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      'Reset Session Variables Before Loading
      WFSV.IsSuppressEvents = True
      ' Events are suppressed only around clearing the cached item, so no handler reacts to it.
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      Refresh()

      'Set Screen "Accept"/"Cancel" (i.e. default) Keys
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

      'Setup any other objects now that need to be, similar to RefreshControls
      _dataBinder.SetControlInitialValues()

      'Set main Form Level flags
      IsInitialised = True

    End Sub

    'Overrides base class and refreshes the screen
    Public Overrides Sub Refresh()

      Try

        'NOTE: RefreshControls also sets the Dirty Flag to False
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If

        'Show the Secondary Panel now that screen has been refreshed
        IsContentShowing = True

        ' Permissions and state are computed after binding, so they see the freshly loaded values
        ' and dirty flag.
        _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.RefreshScreen)

        'Maintain Current State (after controls set to bound data)
        _businessLogic.RefreshState()

        'Select initial control
        SelectInitialControl()

        If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType:=19, ErrorException:=ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    'Gets the View/Screen that the content will be displayed in
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    'Allows Access To Control KeyDown
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    'Alter when using <Enter> instead of <Tab> to move through fields)
    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
      ' Wrap is on, so F8 on the last tab stop goes to the first and F7 on the first goes to the
      ' last.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself picks its first tab stop; if that is a plain text box, its
      ' selection is then reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class

End Namespace
