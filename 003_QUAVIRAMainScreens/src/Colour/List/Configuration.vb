#Region "   Imports"

Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Panels

#End Region

Namespace Colour.List
	''' <summary>
	''' Screen configuration for the product tag list, an editable grid of product tags with no
	''' filter panel.
	''' </summary>
	Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

#Region "   Members"

    ''' <summary>
    ''' Initialise creates these collaborators only when they are missing and passes this
    ''' Configuration to each, so they reach one another only through its properties.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "   Properties"

    ''' <summary>
    ''' Initialise sets this to False and ShowScreen sets it to True. While it is False,
    ''' RefreshGrids_GridTab reloads the grid even when the grid is clean.
    ''' </summary>
    Public Property [IsInitialised] As Boolean = False
    Public Property [SpawnParameters] As SpawnParameters

    ''' <summary>
    ''' The content panel is looked up on every read, so this works only after the layout from
    ''' GetScreenView has been built with a CONTENT_PANEL.
    ''' </summary>
    Friend ReadOnly Property [Screen] As Object
      Get
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property
    Friend ReadOnly Property [BusinessLogic] As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property
    Friend ReadOnly Property [DataBinder] As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property
    Friend ReadOnly Property [Fields] As Fields
      Get
        Return _fields
      End Get
    End Property
    Friend ReadOnly Property [IsCancelButtonActive] As Boolean
      Get
        ' This is True only when the focused control in the content panel is named "CancelButton".
        ' A Cancel button with any other name gives False.
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

#End Region

#Region "   Initialise"

    ''' <summary>
    ''' A repeated Initialise reuses the existing instances, so the handlers that Controller added
    ''' are not added again. Controller must come after Fields and BusinessLogic because it binds to
    ''' the instances those properties return.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      Me.IsInitialised = False

      Me.ClearAbortAndClose()

      Me.ScreenName = "Colour.List"
      Me.ScreenTitle = "Colours"
      Try
        If (_fields Is Nothing) Then _fields = New Fields(Me)
        If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
        If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
        If (_controller Is Nothing) Then _controller = New Controller(Me)
        If (_view Is Nothing) Then _view = New View(Me)

        Me.Fields.Tabs.SelectDefaultTab()

        _view.Initialise()
      Catch cscNothingFoundException As QUAVIRA.Common.Structures.ScreenDataException
        ' A ScreenDataException keeps its own error type and user message. Any other exception is
        ' recorded as the generic Exception type. In both cases the Finally block reports a
        ' critical error.
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
            .GridCancelButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
      Me.Fields.Tabs.SuspendDrawing()

      ' Events are suppressed while the cache is cleared and the grid is emptied, so grid handlers
      ' do not react to the clearing.
      WFSV.IsSuppressEvents = True
      Grid_DATA.CacheItem = Nothing
      Me.Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      Me.Refresh()

      ' This is set only after the first Refresh, so after Initialise that Refresh reloads the
      ' grid. Later refreshes can keep the loaded data while the grid is clean.
      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Me.Fields.Tabs.SuspendDrawing()

        ' With no filters the content always shows.
        MyBase.IsContentShowing = True

        ' Only the "Grid" tab has work here. The grid reloads first, so the permission refresh
        ' sees the new dirty and valid state. Any other tab name skips both steps.
        Select Case Me.Fields.Tabs.SelectedTab
          Case Is = "Grid"
            Me.BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            Me.BusinessLogic.Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.REFRESH)
        End Select

        Me.SelectInitialControl()

        ' Menu item counts are refreshed only when this RENNONOR flag is set.
        If (RENNONOR.IsRefreshMenuCount) Then MainForm.RefreshMenuItems()

        Me.Fields.Tabs.ResumeDrawing()
      Catch cscNothingFoundException As QUAVIRA.Common.Structures.ScreenDataException
        Me.SetAbortAndClose(cscNothingFoundException.ErrorType, cscNothingFoundException.Message, Nothing, cscNothingFoundException.ParameterText, cscNothingFoundException.UserErrorMessage)
      Catch cscException As Exception
        Me.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, cscException)
      Finally
        If (Me.IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      Me.BusinessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Both checks let this run safely before Initialise has built Fields or when Tabs is
      ' Nothing.
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then
        Me.Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If (Not Me.Fields Is Nothing) AndAlso (Not Me.Fields.Tabs Is Nothing) Then
        Me.Fields.Tabs.SelectPrevious()
      End If
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' With no filter panel the grid takes the focus.
      If (Not MyBase.InitialControl Is Nothing) Then
        MyBase.InitialControl.Focus()
        MyBase.InitialControl.Select()
      Else
        Me.Fields.Grid.Focus()
      End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Focus moves among tab-stop controls inside the content panel. It goes into nested
      ' containers and wraps from the last control back to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
#End Region

	End Class

End Namespace
