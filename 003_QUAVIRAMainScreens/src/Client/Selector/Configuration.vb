' Holds the client selector's state and owns its collaborators, which reach each other and the
' shared fields through this object. Initialise resets the flags and builds each collaborator
' once. ShowScreen clears the cached grid data and runs the first Refresh. Later Refresh calls
' reload the grid only when it is dirty or its cache is invalid, and IsInitialised switches
' between first-time and repeat behaviour.
Imports QUAVIRA.Common
Imports QUAVIRA.Main.Screens.Client.Selector.Fields

Namespace Client.Selector
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Public Properties"

    Public Property IsInitialised As Boolean = False
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

    Public Property MainTab_IsInitialised As Boolean = False

    Public Property IsDisplayOnLoad As Boolean = False
    Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Internal Objects"

    Friend ReadOnly Property Screen
        Get
            Return DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businesslogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _databinder
        End Get
    End Property

    Friend ReadOnly Property Fields As Fields
        Get
            Return MyBase.Fields
        End Get
    End Property

    Friend ReadOnly Property View As View
        Get
            Return _view
        End Get
    End Property

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businesslogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Overrides"

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        ' Each call resets the initialisation flags and any earlier abort, so a reused
        ' configuration starts over while keeping the objects it has already built.
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        MainTab_IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 920
        DialogHeight = 476
        ScreenName = "Client.Selector"
        ScreenTitle = "Select Client"

        Try
            ' Creation order matters: Controller's constructor attaches handlers to controls in
            ' Fields and to methods of BusinessLogic, so both must exist before it.
            If _Fields Is Nothing Then _Fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businesslogic Is Nothing Then _businesslogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex As Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ErrorTypes.GeneralError,,ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .SearchTextBox.ControlPermissions.ApplyPermissionType()
            .MainCancelButton.ControlPermissions.ApplyPermissionType()
            .MainClearButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Clearing the cache and the grid rows, then calling Refresh while IsInitialised is still
        ' False, makes Refresh take the first-time path: it loads spawn values, sets filters and
        ' queries the grid.
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        Refresh()
        ' This is set only after the first Refresh, so later calls skip the control and filter
        ' reset.
        IsInitialised = True
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl    ' have to use the Button control directly, does not pick up the inherited .ButtonControls Overridable property.
    End Sub

    Public Overrides Sub Refresh()
        Try
            IsContentShowing = True
            If Not IsInitialised Then
                _dataBinder.RefreshControls()
                ' The flag brackets the filter refresh. RefreshTabFilters_MainTab catches its own
                ' exceptions, so the reset below still runs when it fails.
                IsScreenTabFilterRefreshInProgress = True
                _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False
            End If
            If Not Fields.Grid.IsInitialised Then
                Fields.Grid.Initialise()
            End If
            ' For example, once shown with a clean grid and a valid cache, Refresh does not query
            ' again; a dirty grid or an invalid cache forces Refresh_Grid.
            If (Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()) AndAlso IsContentShowing Then _dataBinder.Refresh_Grid()

            SelectInitialControl()
        Catch ex As Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ErrorTypes.GeneralError,,ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub



    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _BusinessLogic.KeyDown(key)
    End Sub


#End Region

    Public Overrides Sub SelectInitialControl()
        SelectFirstControl()
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the dialog itself with wrap on, this focuses the first tab-stop control
        ' inside it, including nested containers.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


End Class
End Namespace
