' Sets up the client select-or-add dialog. Initialise resets the state flags, sets the dialog size
' and titles, and builds the screen's helper objects, creating each one once and reusing it on
' later calls. ShowScreen clears the cached search result and the grid, then calls Refresh, which
' uses the DataBinder to load controls, filters and grid data. Initialise and Refresh hand any
' exception to SetAbortAndClose, and report a critical error to the main form whenever the abort
' flag ends up set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces

Namespace Client_WithAdd.Selector

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region " Declarations "
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

#Region " Properties "

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Resetting these flags makes the next Refresh take the first-load path again, and
      ' ClearAbortAndClose removes an old abort so the Finally block reports only new failures.
      IsInitialised = False
      MainTab_IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 920
      DialogHeight = 476
      ScreenName = "Client_WithAdd.Selector"
      ScreenTitle = "Select / Add Client"

      Try

        ' Fields and BusinessLogic must exist before Controller is built, because its constructor
        ' attaches Fields events to BusinessLogic handlers.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)

        If _view Is Nothing Then _view = New View(Me)

      Catch ex As Common.Structures.ScreenDataException
        ' Screen data errors keep their own error type and user message; any other exception is
        ' reported as a generic screen load error.
        SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ApplicationErrors.ScreenLoadError, exception:=ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Client_WithAdd\Client_WithAdd.Selector\Configuration.vb", "Initialise")
      End Try

    End Sub

    ''' <summary>
    ''' Stays False until the first Refresh inside ShowScreen finishes. While it is False, Refresh
    ''' and the DataBinder clear the controls and filters and reload them from the spawn parameters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' True only while Refresh runs the main-tab filter refresh; that call catches its own
    ''' exceptions, so the flag is always lowered again.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .SearchTextBox.ControlPermissions.ApplyPermissionType()
        .Main_AddClientButton.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()
        .MainClearButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      Refresh()

      IsInitialised = True
      ' Setting the form's CancelButton to the cancel button lets the Esc key trigger it.
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

    End Sub

    ''' <summary>
    ''' While False, RefreshTabFilters_MainTab copies filter values from the spawn parameters.
    ''' </summary>
    Public Property MainTab_IsInitialised As Boolean = False
    Public Property IsDisplayOnLoad As Boolean = False

    Public Overrides Sub Refresh()

      Try

        IsContentShowing = True

        If Not IsInitialised Then
          _dataBinder.RefreshControls()
          IsScreenTabFilterRefreshInProgress = True
          _dataBinder.RefreshTabFilters_MainTab()
          IsScreenTabFilterRefreshInProgress = False
        End If

        If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()
        ' The grid reloads on first show, when it is marked dirty, or when the cached search
        ' result is invalid; IsContentShowing was set True above, so it never blocks the reload.
        If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then If IsContentShowing Then _dataBinder.Refresh_Grid()

        SelectInitialControl()

      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ApplicationErrors.ScreenLoadError, exception:=ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Client_WithAdd\Client_WithAdd.Selector\Configuration.vb", "Refresh")
      End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen
    End Function

#End Region

#Region " Member Functions "

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      SelectFirstControl()
    End Sub

    Friend Sub SelectFirstControl()
      ' Moving to the next tab-stop control after the form itself, with nesting and wrap on,
      ' focuses the first focusable control in tab order.
      Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

#End Region

#Region " Reference Functions "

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

    Public ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As Fields
      Get
        ' Casts the base class's Fields to this screen's Fields type so its named controls and
        ' filter values can be reached.
        Return CType(MyBase.Fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property View As View
      Get
        Return _view
      End Get
    End Property

#End Region

  End Class

End Namespace
