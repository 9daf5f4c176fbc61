Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Panels
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Helpers
Imports QUAVIRA.Main.DataStructures
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids

Namespace SalesOrderLine.Selector
''' <summary>
''' Holds the selector screen's parts and state and drives its lifecycle. Initialise builds the
''' parts, ShowScreen drops cached grid data and runs a full Refresh, and later Refresh calls reload
''' the grid only when needed.
''' </summary>
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


    Public Property IsInitialised() As Boolean = False
    Public Property IsScreenTabFilterRefreshInProgress() As Boolean = False
    Public Property MainTab_IsInitialised() As Boolean = False
    Public Property IsDisplayOnLoad() As Boolean = True

    Public Property SpawnParameters() As SpawnParameters

    ''' <summary>
    ''' Returned as Object, so SelectFirstControl calls SelectNextControl on it through late
    ''' binding.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return MyBase.DialogForm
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

    ''' <summary>
    ''' Shadows the base Fields with the screen-specific type. DirectCast throws if the base holds
    ''' any other Fields type.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return DirectCast(MyBase.Fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property View() As View
        Get
            Return _view
        End Get
    End Property

    ''' <summary>
    ''' Can run repeatedly: the flags are reset each time, but each part is created only while it is
    ''' still Nothing, so existing instances and their event subscriptions are kept.
    ''' </summary>
    Public Overrides Sub Initialise(parameters As ISpawnParameters)
        SpawnParameters = parameters

        IsInitialised = False
        MainTab_IsInitialised = False

        ClearAbortAndClose()

        ' 920 by 476 is the dialog size; the view's main column is fixed at 900 wide inside it.
        DialogWidth = 920
        DialogHeight = 476

        ScreenName = "SalesOrderLine.Selector"
        ScreenTitle = "Select Sales Order Line"

        Try
            ' Order matters. Controller's constructor reads Fields and BusinessLogic to attach
            ' handlers, so both must exist before it; View reads Fields only later, in
            ' CreateScreen.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message)
        Catch ex As Exception
            SetAbortAndClose(Nothing, ex)
        Finally
            If IsAbortAndClose Then Main.MainForm.ScreenCriticalError(Me)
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
        ' Dropping the cached item, clearing the grid and refreshing while IsInitialised is still
        ' False forces a full reload of controls, tab filters and grid rows on every show.
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        Refresh()
        ' Set only after Refresh, so that Refresh takes its first-load path above.
        IsInitialised = True

        ' Making this the form's CancelButton lets Escape press Cancel, which reaches
        ' CancelButton_Click.
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Set just before the grid test below, so that test's IsContentShowing condition holds
            ' whenever Refresh runs.
            IsContentShowing = True

            If Not IsInitialised Then
                _dataBinder.RefreshControls()

                ' Brackets the main-tab filter reload with a flag that other code can read while
                ' the reload runs.
                IsScreenTabFilterRefreshInProgress = True
                _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False
            End If

            If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()

            ' Grid rows reload on first load, when the grid is marked dirty, or when the cached
            ' data is no longer valid; otherwise the existing rows stay.
            If (Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid) AndAlso IsContentShowing Then _dataBinder.Refresh_Grid()

            SelectInitialControl()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message)
        Catch ex As Exception
            SetAbortAndClose(Nothing, ex)
        Finally
            If IsAbortAndClose Then Main.MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        SelectFirstControl()
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself with wrap on, this moves focus to the first tab-stop
        ' control in tab order, searching nested containers.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
