Imports System.Windows.Forms

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Structures
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ClientStock_DutyOnly.Details

  ''' <summary>
  ''' Owns the screen's parts and drives Initialise, ShowScreen and Refresh. The parts are built
  ''' once and reused when the screen is shown again.
  ''' </summary>
  Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Sub New()
      IsInitialised = False
    End Sub

    Public Property IsInitialised As Boolean

    Public Overloads Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Declared without a type, so callers bind late to the content panel.
    ''' </summary>
    Friend ReadOnly Property Screen()
      'GET THE SCREEN PANEL WITHIN THE SCREEN WINDOW SO SPECIFIC CONTROLS CAN BE ISLOATED VIA fIND
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

    Friend ReadOnly Property Fields() As Fields
      Get
        Return _fields
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' Runs again when the screen is re-displayed. Abort state is reset first so an earlier failure
    ''' does not close the screen again.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      IsInitialised = False 'IsInitalised can be used to check whether Initialise has run already (re-displayed screen).

      ClearAbortAndClose()  'Reset Sub abort state

      ScreenName = "ClientStock_DutyOnly.Details"  'This is the name used for screen security and screen validation, and it must match the folder/namespace of the component
      ScreenTitle = "Client Stock Duty Payments"

      Try

        ' Fields is created first because every other part reads it.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If

        If _dataBinder Is Nothing Then
          _dataBinder = New DataBinder(Me)
        End If

        If _businessLogic Is Nothing Then
          _businessLogic = New BusinessLogic(Me)
        End If

        ' The Controller binds Grid.ButtonClick to BusinessLogic.Grid_ButtonClick, so
        ' BusinessLogic must exist before it. Otherwise creating the handler fails.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        'Reselect the first tab (We do not call this in the ShowScreen method, because we do not
        'want to change the actively selected tab on the initial showing of the screen)
        Fields.Tabs.SelectDefaultTab(True)

        'Create the Screen
        _view.Initialise()

      Catch dEx As ScreenDataException
        SetAbortAndClose(CInt(dEx.ErrorType), dEx.Message, Nothing, dEx.ParameterText, dEx.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ERROR_TYPE.ScreenFailure, Nothing, ex)
      Finally
        'Handle any Screen abort
        'This will replace a blank screen with an error message.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      Dim flds As Fields = Me.Fields

      'Assuming that all controls on the screen initially disabled to prevent user from selecting/interacting what data is not been bound yet,
      'resulting in to a hangup (see ControlPermission class as to WHY a control become disabled)
      flds.MainTab.ControlPermissions.ApplyPermissionType()
    End Sub

    ''' <summary>
    ''' Events are suppressed while the caches and grid are cleared, so clearing fires no handlers.
    ''' Data from an earlier showing is dropped before Refresh. IsInitialised becomes True only
    ''' after Refresh, so the first Refresh reads SalesOrderLineID from the spawn parameters.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      With Me.Fields
        ' Drawing resumes at the end of Refresh.
        .Tabs.SuspendDrawing()

        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        Grid_DATA.CacheItem = Nothing

        .Grid.Clear()
        WFSV.IsSuppressEvents = False
      End With

      Refresh()

      _dataBinder.SetControlInitialValues()

      IsInitialised = True

    End Sub

    ''' <summary>
    ''' Controls reload when the screen is not initialised, when the binder is dirty, or when the
    ''' screen data is invalid. Only the Main tab refreshes its grid. Failures become an abort,
    ''' which shows the critical error screen.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        Select Case Fields.Tabs.SelectedTab

          Case "Main"
            If (IsContentShowing) Then
              BusinessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If


        End Select

        ' Set after RefreshControls, which fills SubtitleText.
        Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

        Me.SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        Fields.Tabs.ResumeDrawing()

      Catch dEx As ScreenDataException
        SetAbortAndClose(CInt(dEx.ErrorType), dEx.Message, Nothing, dEx.ParameterText, dEx.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ERROR_TYPE.ScreenFailure, Nothing, ex)
      Finally
        'Handle any Screen abort
        'This will replace a blank screen with an error message.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If (Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing) Then Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()

        Return
      Else
        'We can not select any control on the screen at this point as it has no concrete tab selected
        '(tab selection is made through user navigation)
      End If
    End Sub

    ''' <summary>
    ''' Moves through tab-stop controls of the content panel, including nested ones, and wraps at
    ''' either end.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class

End Namespace
