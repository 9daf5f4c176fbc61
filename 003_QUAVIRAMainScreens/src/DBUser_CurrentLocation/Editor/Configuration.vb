' Configures and drives the current-location editor dialog. Initialise creates each collaborator
' once (Fields, DataBinder, BusinessLogic, Controller, View) and shares itself with them.
' Controller must come after Fields and BusinessLogic, because it attaches BusinessLogic handlers
' to the field controls. ShowScreen clears cached screen data and calls Refresh, which reloads the
' controls when needed and then recomputes permissions, subtitle, state and focus. IsInitialised
' becomes True only after the first full show, and it decides whether later refreshes reset the
' fields from SpawnParameters.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants


Imports CloudStreet.WinForms.Layout.Panels
Imports QUAVIRA.Common.DAO.SharedScreens
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures

Namespace DBUser_CurrentLocation.Editor

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Members"

    ''' <summary>
    ''' These are created on the first Initialise and reused if the screen is initialised again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


#End Region

    ''' <summary>
    ''' By default the screen starts uninitialised and closes with OK after a successful save,
    ''' without reset-on-save.
    ''' </summary>
    Public Sub New()
      IsInitialised = False
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    ''' <summary>
    ''' While False, RefreshControls clears the fields and takes DBUserID from SpawnParameters;
    ''' ShowScreen sets it to True after loading.
    ''' </summary>
    Public Property IsInitialised As Boolean
    Public Property SpawnParameters As SpawnParameters


#Region "Initialisation"
    ''' <summary>
    ''' Sets the screen specific configuration
    ''' </summary>
    ''' <param name="spawnParameters">Class containing the spawn parameters</param>
    ''' <remarks></remarks>
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)


      ' The cast requires this screen's own SpawnParameters type.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      'Interrupted initialization [after screen data changed and before screen shown] should always reinitialize default values
      IsInitialised = False

      ' Clears any abort left from an earlier show, so an old failure does not close this one.
      ClearAbortAndClose()

      DialogWidth = 520
      DialogHeight = 255
      ScreenName = "DBUser_CurrentLocation.Editor"
      ScreenTitle = "Change Current Sale Depot"

      Try

        ' Fields and BusinessLogic must exist before Controller is created, because its
        ' constructor subscribes BusinessLogic methods to events on the Fields controls.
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


        ' GetScreenView builds the layout from this View.
        If _view Is Nothing Then
          _view = New View(Me)
        End If


      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(QUAVIRA.Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError,, exception:=ex)
      Finally

        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub


    ''' <summary>
    ''' override ApplyInitialPermissions
    ''' sets the initial permissions for controls 
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .CurrentLocationIDComboBox.ControlPermissions.ApplyPermissionType()
        .CurrentLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .UserNameTextBox.ControlPermissions.ApplyPermissionType()
        .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

#End Region

    Public Overrides Sub ShowScreen()


      ' Events are suppressed while the cached user record and location list are cleared; with
      ' IsInitialised False, Refresh then reloads both.
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      SCREENDATA.CurrentLocationIDComboBox_CACHEITEM = Nothing

      WFSV.IsSuppressEvents = False


      Refresh()

      ' Enter now triggers Save, which runs only while Save is editable, and Esc triggers Cancel.
      CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
      CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl

      DataBinder.SetControlInitialValues()

      ' Later Refresh calls skip reloading unless the screen is dirty or the screen data is
      ' invalid.
      IsInitialised = True

    End Sub

    ''' <summary>
    ''' sets the screens data from the business layer objects.
    ''' specifies the screens business layer objects, loads the screen data  and then loads the screen items from the loaded data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Refresh()


      Try

        ' Controls reload when the screen is uninitialised, dirty, or holds invalid data. For
        ' example, on first show IsInitialised is False, so it reloads. When the screen is
        ' initialised and clean with valid data, the current values stay.
        If Not (IsInitialised AndAlso _dataBinder.IsDirty = False) _
         OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        ' Permissions are recomputed after the reload, because RefreshControls resets IsDirty.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.FULL_SCREEN_REFRESH)


        ' The subtitle is the display name that RefreshControls loaded.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        _businessLogic.RefreshState()

        SelectInitialControl()


        If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As QUAVIRA.Common.Structures.ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(QUAVIRA.Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError,, exception:=ex)
      Finally

        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If


      End Try


    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()


      ' Uses the explicit InitialControl when one is set; otherwise focus goes to the first tab
      ' stop.
      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub


#Region "Screen Specific Private Procedures"


    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Only tab stops are visited, nested containers are included, and the search wraps at either
      ' end.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' A text box reached first has its selection reset.
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub


#End Region

    ''' <summary>
    ''' Typed as Object, so calls such as ActiveControl and SelectNextControl bind late at run time.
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

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' True only when the active control's Name is exactly "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"

      End Get
    End Property

    ''' <summary>
    ''' When IsCloseOnSave is False, this chooses between reloading the saved user and a plain reset
    ''' after a save.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    
  End Class

End Namespace
