' Holds the supplier selector's state and builds its collaborators, passing this object to each so
' they share the same flags and field values. The host calls Initialise with spawn parameters,
' then ShowScreen, which runs Refresh once with IsInitialised False to load controls, filters and
' grid. ShowScreen then marks the screen initialised, so later refreshes rebind the grid only when
' it is dirty or its cached data is invalid. Errors in these steps set abort-and-close and are
' reported as a critical screen error.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels

Namespace Supplier.Selector

Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#Region "Properties"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' False until ShowScreen finishes its first Refresh; DataBinder uses it to tell first load
    ''' from later searches.
    ''' </summary>
    Public Property IsInitialised As Boolean = False

    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

    Public Property MainTab_IsInitialised As Boolean = False

    Public Property IsDisplayOnLoad As Boolean = False

    Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Cache Relationships"
    ''' <summary>
    ''' Typed as Object, so calls made through it, such as SelectNextControl, are late bound.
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
            Return CType(MyBase.Fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property View As View
        Get
            Return _view
        End Get
    End Property

#End Region

#Region "Methods"

    Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParams, SpawnParameters)

        IsInitialised = False
        MainTab_IsInitialised = False

        ' Clears any abort state left from an earlier showing so the Finally check starts clean.
        ClearAbortAndClose()

        DialogWidth = 570
        DialogHeight = 476

        ScreenName = "Supplier.Selector"
        ScreenTitle = "Select Supplier"

        Try
            ' Each collaborator is created only once, so a repeat Initialise reuses them;
            ' Controller must come after BusinessLogic because its constructor hooks events to
            ' BusinessLogic's handlers.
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
            If _view Is Nothing Then
                _view = New View(Me)
            End If
        Catch cdex As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(cdex.ErrorType, cdex.Message, Nothing, cdex.ParameterText, cdex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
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
        ' Dropping the cached data and grid rows makes the next Refresh query afresh instead of
        ' showing an earlier search.
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        Me.Refresh()
        IsInitialised = True

        ' Form.CancelButton makes Escape press the cancel button, closing the dialog with Cancel.
        DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
    End Sub

    Public Overrides Sub Refresh()
        Try
            IsContentShowing = True
            If IsInitialised = False Then
                _dataBinder.RefreshControls()

                ' The flag is raised only while the tab filters are reset, so other code can tell
                ' this from a user filter change.
                IsScreenTabFilterRefreshInProgress = True
                _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False
            End If
            ' resetting the perms - must be done before showing no data image
            If Not Me.Fields.Grid.IsInitialised Then
                Me.Fields.Grid.Initialise()
            End If

            ' Rebinds on first load, when the grid is marked dirty, or when the cached search
            ' result is invalid.
            If ((IsInitialised = False) OrElse Me.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False) AndAlso IsContentShowing = True Then
                _dataBinder.Refresh_Grid()
            End If
            SelectInitialControl()

        Catch cdex As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(cdex.ErrorType, cdex.Message, Nothing, cdex.ParameterText, cdex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, , ex)
        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        SelectFirstControl()
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself with wrap on selects the first tab-stop control in tab
        ' order.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

End Class

End Namespace
