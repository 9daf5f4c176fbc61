' Sets up and drives the purchase order line selector dialog. Initialise builds the Fields,
' DataBinder, BusinessLogic, Controller and View once and sizes the dialog; ShowScreen starts a
' fresh load; and Refresh fills the controls, the filters and the grid. IsInitialised stays False
' from Initialise until the end of ShowScreen. Because of that, the first Refresh resets controls
' and filters from SpawnParameters and always loads the grid, while later refreshes reload only
' when needed. Failures set an abort state that MainForm.ScreenCriticalError reports.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms.Base

Namespace PurchaseOrderLine.Selector

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        Private _view As View

        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property IsInitialised As Boolean = False
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        Public Property MainTab_IsInitialised As Boolean = False
        Public Property IsDisplayOnLoad As Boolean = False

        ''' <summary>
        ''' Filled from the initial parameters in Initialise; DataBinder reads the spawned line ID
        ''' and filter IDs from it.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters


#Region "Properties"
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


        Friend Shadows ReadOnly Property Fields As Fields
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

        Public Overrides Sub Initialise(initialParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(initialParameters, SpawnParameters)
            ' Reset here so that the Refresh inside ShowScreen treats the next showing as a first
            ' load.
            Me.IsInitialised = False
            Me.MainTab_IsInitialised = False

            MyBase.ClearAbortAndClose()
            MyBase.DialogWidth = 920
            MyBase.DialogHeight = 476

            MyBase.ScreenName = "PurchaseOrderLine.Selector"
            MyBase.ScreenTitle = "Select Purchase Order Line"

            Try

                ' Each part is built only once and reused on later Initialise calls. Controller
                ' must come after Fields and BusinessLogic, because its constructor attaches
                ' handlers to both.
                If _fields Is Nothing Then _fields = New Fields(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex1 As ScreenDataException
                MyBase.SetAbortAndClose(ex1.ErrorType, ex1.Message, ParameterText:=ex1.ParameterText, UserErrorMessage:=ex1.UserErrorMessage)
            Catch ex As Exception
                MyBase.SetAbortAndClose(MainForm.ErrorTypeEnum.CodeException, ex:=ex)
            Finally
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .SearchTextBox.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
                .MainClearButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()
            ' Dropping the cached item and clearing the grid means nothing from a previous showing
            ' is displayed before the new load.
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            Refresh()

            ' Set only after the first Refresh, which needs it to be False so that it resets
            ' controls and filters and forces a grid load.
            Me.IsInitialised = True
            ' As the form's CancelButton, the main Cancel button is clicked when Escape is
            ' pressed.
            MyBase.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.IsContentShowing = True
                If Not Me.IsInitialised Then

                    _dataBinder.RefreshControls()

                    ' The flag is True only while the filter values are being reset.
                    IsScreenTabFilterRefreshInProgress = True
                    _dataBinder.RefreshTabFilters_MainTab()
                    IsScreenTabFilterRefreshInProgress = False

                End If

                If Not Me.Fields.Grid.IsInitialised Then Me.Fields.Grid.Initialise()
                ' The grid reloads on the first showing, when it is dirty, or when Grid_DATA no
                ' longer reports valid data.
                If ((Not Me.IsInitialised OrElse Me.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid) AndAlso Me.IsContentShowing) Then
                    _dataBinder.Refresh_Grid()
                End If

                ' Focus goes to the first tab stop in the dialog once the content is loaded.
                SelectInitialControl()

            Catch ex1 As ScreenDataException
                Me.SetAbortAndClose(ex1.ErrorType, ex1.Message, ParameterText:=ex1.ParameterText, UserErrorMessage:=ex1.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(MainForm.ErrorTypeEnum.CodeException, ex:=ex)
            Finally
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return Me._view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            SelectFirstControl()
        End Sub

        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

    End Class


End Namespace
