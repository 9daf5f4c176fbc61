' Holds the state of the product selector dialog and builds its parts. Initialise creates Fields,
' DataBinder, BusinessLogic, Controller and View around this instance. ShowScreen then runs
' Refresh, which on first load fills controls and filters from the spawn parameters and loads the
' grid through the DataBinder. IsInitialised stays False until that first Refresh ends, and the
' DataBinder checks it to tell the first load from later ones. Errors in Initialise and Refresh
' set the abort state and report a critical screen error.
Namespace Product.Selector

Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' True only while RefreshTabFilters_MainTab runs inside Refresh.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    Public Property MainTab_IsInitialised As Boolean = False
    Public Property IsDisplayOnLoad As Boolean = False
    Public Property SpawnParameters As SpawnParameters


#Region "Standard Properties"

    Friend ReadOnly Property Screen() As Object
        Get
            Return DialogForm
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
            Return CType(MyBase.Fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property View() As View
        Get
            Return _view
        End Get
    End Property

#End Region

    Public Sub New()

        MyBase.New()

    End Sub

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        IsInitialised = False
        MainTab_IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 920
        DialogHeight = 476

        ScreenName = "Product.Selector"

        ScreenTitle = "Select Product"

        Try

            ' Order matters: the Controller constructor wires handlers through Fields and
            ' BusinessLogic, so both must exist before it. The Is Nothing checks keep parts that
            ' already exist when Initialise runs again.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch e1 As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(e1.ErrorType, e1.Message, , e1.ParameterText, e1.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception,,ex)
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

        Grid_DATA.CacheItem = Nothing

        Fields.Grid.Clear()

        Refresh()

        ' IsInitialised is set only after Refresh. That way the first Refresh takes its first-load
        ' path, resetting controls and filters and loading the grid, and the DataBinder sees the
        ' screen as not yet initialised during it.
        IsInitialised = True

        ' Assigning the cancel button's control as the form's CancelButton lets Escape trigger it,
        ' and the Controller routes that click to CancelButton_Click.
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

    End Sub

    Public Overrides Sub Refresh()

        Try

            IsContentShowing = True

            ' Controls are filled before the filters, so the spawned ProductID is in place when
            ' the grid is first loaded below.
            If Not IsInitialised Then
                _dataBinder.RefreshControls()

                IsScreenTabFilterRefreshInProgress = True

                _dataBinder.RefreshTabFilters_MainTab()

                IsScreenTabFilterRefreshInProgress = False
            End If

            If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()
            ' The grid is reloaded on first load, when it is marked dirty, or when the cached
            ' search result is no longer valid.
            If (Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid) AndAlso IsContentShowing Then _dataBinder.Refresh_Grid()

            SelectInitialControl()

        Catch e1 As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(e1.ErrorType, e1.Message, , e1.ParameterText, e1.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception,,ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub


#Region "Tab Filters"

#Region "MainTab"

#End Region

#End Region


    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Handles dialog-level keyboard shortcuts.
    ''' </summary>
    ''' <param name="key">The values representing the key that was pressed.</param>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        SelectFirstControl()
    End Sub


    Friend Sub SelectFirstControl()
        ' Screen is typed Object, so this call is late bound. Starting from the form itself with
        ' wrap on moves focus to the first tab-stop control, nested ones included.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#Region "Tables"

#End Region


End Class

End Namespace
