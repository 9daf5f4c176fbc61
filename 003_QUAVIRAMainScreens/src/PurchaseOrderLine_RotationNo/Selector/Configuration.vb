Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace PurchaseOrderLine_RotationNo.Selector

'===============================================================================
Public Class Configuration
Inherits CloudStreet.WinForms.Base.Configuration

#Region "Constructors"

    ''' <summary>
    ''' These are created once in Initialise and reused if the screen is initialised again.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region

#Region "Screen States"

    '-- The IsInitialised property correlates to whether a screen should
    '-- perform default intialisation process if it is the first time opening.
    Public Property IsInitialised As Boolean = False

    '-- The IsScreenTabFilterRefreshInProgress property correlates to whether the screen
    '-- tab filter should perform refresh process every user keystroke activity.
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

    '-- The MainTab_IsInitialised property correlates to whether the screen selected
    '-- tab has been set back to the Main Tab and control breaks are relevant.
    Public Property MainTab_IsInitialised As Boolean = False

    '-- The IsDisplayOnLoad property controls whether the selector should auto search
    '-- on form load, or display the grid empty.
    Public Property IsDisplayOnLoad As Boolean = True

#End Region

#Region "Spawn Parameters"

    Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Screens Variables"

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

#Region "Initialisation"

    ''' <summary>
    ''' Each call resets the state flags and the abort state before any component is created.
    ''' </summary>
    Public Overrides Sub Initialise(screenSpawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(screenSpawnParameters, SpawnParameters)

        IsInitialised = False
        MainTab_IsInitialised = False

        '-- Reset the abort and close process.
        ClearAbortAndClose()

        '-- Set the dialog form and title bar information.
        DialogWidth = 920
        DialogHeight = 476
        ScreenName = "PurchaseOrderLine_RotationNo.Selector"
        ScreenTitle = "Select Rotation No"

        Try
            '-- Create the YML components.
            If (_fields Is Nothing) Then _fields = New Fields(Me)
            If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
            If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
            ' Controller attaches handlers from Fields and BusinessLogic, so both must exist
            ' before it is built.
            If (_controller Is Nothing) Then _controller = New Controller(Me)
            If (_view Is Nothing) Then _view = New View(Me)
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, , ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

#End Region

#Region "Apply Initial Permissions"

    ''' <summary>
    ''' Only the search box and the two main buttons are set here. Grid permissions are applied in
    ''' Refresh_Grid.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            '-- TextBoxes
            .SearchTextBox.ControlPermissions.ApplyPermissionType()

            '-- Buttons:
            .MainCancelButton.ControlPermissions.ApplyPermissionType()
            .MainClearButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "Show Screen"

    Public Overrides Sub ShowScreen()
        '-- Reset the grid caching.
        Grid_DATA.CacheItem = Nothing

        '-- Reset the Grid.
        Fields.Grid.Clear()

        '-- Refresh the screen content.
        Refresh()

        ' This is set only after the first Refresh, so that pass resets controls and filters from
        ' the spawn parameters and always queries the grid.
        IsInitialised = True
        ' With the form's CancelButton set, Esc clicks the cancel button, which closes with
        ' DialogResult Cancel.
        DirectCast(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl
    End Sub

    Public Overrides Sub Refresh()
        Try
            '-- Set the flags to notify the framework that we want to view the screen content.
            IsContentShowing = True

            '-- Set up any default values and screen display.
            If Not IsInitialised Then
                '-- Initialise the screen control content.
                _dataBinder.RefreshControls()

                '-- Refresh the visible Screen Tab filters.
                IsScreenTabFilterRefreshInProgress = True
                ' The flag is raised only while the tab filters are reloaded.
                _dataBinder.RefreshTabFilters_MainTab()
                IsScreenTabFilterRefreshInProgress = False
            End If

            '-- Initialise the Grid.
            If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()
            ' The grid is queried on first show, when it is dirty, or when the cache is invalid.
            ' IsContentShowing was set just above, so that term is True here.
            If ((Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()) AndAlso IsContentShowing) Then
                _dataBinder.Refresh_Grid()
            End If

            SelectInitialControl()
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, , ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

#End Region

#Region "Screens Panel View"

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        SelectFirstControl()
    End Sub

    Friend Sub SelectFirstControl()
        ' The search starts from the form itself and wraps, so focus goes to its first tab stop
        ' control.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

End Class

End Namespace
