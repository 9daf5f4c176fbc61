' Drives the product price import details screen through its life. Initialise creates Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View in that order, each given this
' object. ShowScreen empties both grid caches and grids, then calls Refresh, which rebinds
' controls, runs the custom hooks, loads the selected tab's grid and recomputes state.
' IsInitialised stays False until the end of the first ShowScreen, so that first Refresh binds
' controls, calls PostInitialise and forces a grid load. Failures in Initialise and Refresh set
' abort-and-close and are handed to MainForm.ScreenCriticalError.
Option Explicit On

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.SupportingFunctions

Namespace ProductPriceImport.Details

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        ' Member Variables
        Private _view As View
        ''' <summary>
        ''' These parts are created once in Initialise and then reused each time the screen is
        ''' shown.
        ''' </summary>
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#Region "Public Properties"
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Holds only the most recent custom-method result; each caller reads it straight after the
        ''' call that set it.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

#End Region  ' Public Properties

#Region "General Helper Properties"
        ''' <summary>
        ''' Finds the screen window's content panel; because it is typed Object, members such as
        ''' ActiveControl and SelectNextControl are bound late.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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
                Return CType(_fields, Fields)
            End Get
        End Property
        ''' <summary>
        ''' True when the focused control inside the content panel is named exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region ' General Helper Properties

#Region "Setup Methods"
        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters) ' Once Only
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Set True only at the end of ShowScreen, so the first Refresh takes the first-time
            ' path for binding, PostInitialise and grid loading.
            IsInitialised = False          ' used for initial setting of values
            ClearAbortAndClose()

            ScreenName = "ProductPriceImport.Details"
            ScreenTitle = "Product Price Import"

            Try
                ' Each part is created only when absent, so calling Initialise again keeps the
                ' existing objects but still reruns the three setup calls below.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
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

                _customMethods.Initialise()
                ' The default tab must be chosen before Refresh, which reads Tabs.SelectedTab to
                ' decide which grid to load.
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As ScreenDataException
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                ' Only an error caught above reaches the critical-error handler; a clean
                ' Initialise leaves the screen to ShowScreen.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .EditExcelImport_ProductPriceButton.ControlPermissions.ApplyPermissionType()
                .CommitImportedRecordsButton.ControlPermissions.ApplyPermissionType()
                .ProductPriceImport_DeleteButton.ControlPermissions.ApplyPermissionType()
                .ProductPrice_ValidImportTab.ControlPermissions.ApplyPermissionType()
                .ProductPrice_InvalidImportTab.ControlPermissions.ApplyPermissionType()

            End With
        End Sub ' ApplyInitialPermissions

        Public Overrides Sub ShowScreen() ' Each time the screen is opened
            Fields.Tabs.SuspendDrawing()

            ' Both caches are dropped and both grids cleared while the IsSuppressEvents flag is
            ' set, so data from an earlier opening is not shown.
            WFSV.IsSuppressEvents = True
            ProductPrice_ValidImportGrid_DATA.CacheItem = Nothing
            Fields.ProductPrice_ValidImportGrid.Clear()
            ProductPrice_InvalidImportGrid_DATA.CacheItem = Nothing
            Fields.ProductPrice_InvalidImportGrid.Clear()
            WFSV.IsSuppressEvents = False

            ' Refresh all the screen fields
            Refresh()

            ' Runs after Refresh, so initial values are set on controls that have already been
            ' bound.
            _dataBinder.SetControlInitialValues()

            IsInitialised = True
        End Sub
#End Region  ' Setup Methods

#Region "General Methods"
        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' Controls rebind on the first refresh, or later only when DataBinder has marked
                ' itself dirty.
                If Not IsInitialised OrElse _dataBinder.IsDirty Then _dataBinder.RefreshControls()

                IsContentShowing = True

                ' A message from PostInitialise counts as fatal: it is thrown as a
                ' ScreenDataException and caught below, which aborts the screen.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If

                ' Only the selected tab's grid loads here; the other loads when its tab is chosen,
                ' through BusinessLogic.TabChanged calling Refresh again.
                Select Case Fields.Tabs.SelectedTab
                    Case "ProductPrice_ValidImport"
                        If IsContentShowing Then _businessLogic.RefreshGrids_ProductPrice_ValidImportTab(Nothing, Nothing)
                    Case "ProductPrice_InvalidImport"
                        If IsContentShowing Then _businessLogic.RefreshGrids_ProductPrice_InvalidImportTab(Nothing, Nothing)
                End Select

                ' Unlike PostInitialise, a PostRefresh message is only shown and the refresh goes
                ' on; it aborts only when flagged as a screen data exception.
                CustomMethodResult = _customMethods.PostRefresh()
                If CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(CustomMethodResult)
                End If
                If CustomMethodResult.HasMessage Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
                End If

                ' State is computed after the grid load and custom hooks, so the commit rules see
                ' the current row counts.
                _businessLogic.RefreshState()

                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function
#End Region  ' General Methods

#Region "HotKeys Code"
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
#End Region ' HotKeys Code

#Region "Movement Between Screen Elements"
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
            End If
        End Sub

        ''' <summary>
        ''' Moves focus within the content panel, visiting only tab stops, including nested
        ''' controls, and wrapping at either end.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
#End Region  ' Movement Between Screen Elements

    End Class ' Configuration

End Namespace
