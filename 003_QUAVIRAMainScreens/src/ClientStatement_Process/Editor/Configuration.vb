' Builds and holds the Client Statement Notes editor's parts, each created once and handed this
' object so they can reach one another. Initialise sets the dialog size and titles and creates the
' parts. ShowScreen clears cached screen data, refreshes, ties Enter and Escape to Send and
' Cancel, and sets initial values. Refresh rebinds data when needed, then recomputes permissions,
' add or edit state, and focus, and the IsCloseOnSave and IsResetOnSave flags steer what
' BusinessLogic does after a save.
Imports CloudStreet
Imports QUAVIRA.Common.Helpers

Namespace ClientStatement_Process.Editor

  Public Class Configuration : Inherits WinForms.Base.Configuration


#Region " Declarations "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Holds the last Main_Save result so BusinessLogic can read its message and success flag.
    ''' </summary>
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' A successful save sets the dialog result to OK while this is True; with IsResetOnSave also
    ''' True the screen is refreshed as well.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

#End Region

    Public Sub New()
      Me.IsInitialised = False
      Me.IsCloseOnSave = True
      Me.IsResetOnSave = False
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Typed as Object, so ActiveControl and SelectNextControl calls on it are resolved at run time
    ''' against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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

    Friend ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      IsInitialised = False

      Me.ClearAbortAndClose()

      Me.DialogWidth = 620
      Me.DialogHeight = 342
      Me.ScreenName = "ClientStatement_Process.Editor"
      Me.ScreenTitle = "Client Statement Notes"
      Try
        ' Each part is built only if missing, so a repeat Initialise reuses them and the
        ' Controller never adds its handlers twice; Controller must follow Fields and
        ' BusinessLogic because its constructor wires one to the other.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        _customMethods.Initialise()
      Catch ex As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(21, , ex)
      Finally
        ' Standard procedure for dealing with critical error. DO NOT DELETE.
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub


    Public Overrides Sub ShowScreen()
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' When ShowScreen follows Initialise, IsInitialised is still False here, so this Refresh
      ' always rebinds the controls.
      Me.Refresh()

      ' Enter then clicks Send and Escape clicks Cancel.
      CType(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
      CType(Me.DialogForm, System.Windows.Forms.Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl
      Me.Fields.MainSaveButton.Caption = "Send"

      'Set controls initial values
      Me.DataBinder.SetControlInitialValues()

      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

      Try

        ' Rebinding happens on first show, after a notes edit marks the binder dirty, after a save
        ' clears IsInitialised, or when SCREENDATA fails validation; otherwise bound values are
        ' kept.
        If Not Me.IsInitialised OrElse Me.DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          'Bind data to UI
          Me.DataBinder.RefreshControls()
        End If

        Me.IsContentShowing = True

        'Refresh permissions
        Me.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.PreDataLoad)

        'Refresh state
        Me.BusinessLogic.RefreshState()

        'Select control
        Me.SelectInitialControl()

        'Refresh menu counts
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(21, , ex)
      Finally
        ' Standard procedure for dealing with critical error. DO NOT DELETE.
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As Windows.Forms.KeyEventArgs)
      Me._businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Uses the InitialControl when one is set, otherwise the first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Not (Me.InitialControl Is Nothing) Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If
    End Sub

#Region " Copied from child "


#Region " Base Overrides "

    ''' <summary>
    ''' Moves among tab stops only, entering nested containers and wrapping at either end; isForward
    ''' False goes backward.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
      Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    ''' <summary>
    ''' Starting from the form itself picks its first tab stop; a non-masked text box landed on has
    ''' its selection reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)

      If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub

#End Region

#End Region


  End Class

End Namespace
