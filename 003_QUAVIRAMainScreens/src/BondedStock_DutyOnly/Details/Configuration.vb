' Drives the bonded stock duty details screen: it builds the fields, data binder, business logic,
' controller and view, then loads the purchase order line named by the spawn parameters into the
' header and grid. Initialise must run before GetScreenView, ShowScreen or KeyDown, since they use
' the objects it creates. ShowScreen empties the caches and runs Refresh while IsInitialised is
' still False, so the line ID is taken from the spawn parameters, and only then marks the screen
' initialised. Initialise and Refresh turn any exception into an abort-and-close and show the
' critical error.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace BondedStock_DutyOnly.Details

    Public Class Configuration

        Inherits CloudStreet.WinForms.Base.Configuration

        ''' <summary>
        ''' Collaborators are created lazily in Initialise and kept for later calls; each receives
        ''' this configuration.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Sub New()
            Me.IsInitialised = False
        End Sub

        ''' <summary>
        ''' False until ShowScreen completes its first Refresh. While False,
        ''' DataBinder.RefreshControls re-reads the purchase order line ID from the spawn
        ''' parameters, and the main-tab grid never skips its reload.
        ''' </summary>
        Public Property IsInitialised As Boolean
            Get
                Return _IsInitialised
            End Get
            Set(value As Boolean)
                _IsInitialised = value
            End Set
        End Property
        Private _IsInitialised As Boolean

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property
        Private _SpawnParameters As SpawnParameters

#Region "Screen Properties"

        ''' <summary>
        ''' Looks up the content panel on every access; being typed as Object, its ActiveControl and
        ''' SelectNextControl members are resolved late-bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields As Fields
            Get
                Return Me._fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control of the content panel is named CancelButton.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Override Screen Methods"

        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            ' Set the spawn parameters
            Me.SpawnParameters = spawnParameters

            ' Resetting here means a repeated Initialise starts with a clear abort flag and
            ' reloads spawn data on the next Refresh.
            Me.IsInitialised = False
            Me.ClearAbortAndClose()

            ' Set up the screen title properties ...
            Me.ScreenName = "BondedStock_DutyOnly.Details"
            Me.ScreenTitle = "Bonded Stock Duty Payments"

            Try

                ' The main screen class stuff ...
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)
                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                ' Controller must be created after Fields and BusinessLogic, because its
                ' constructor attaches the grid button handler through both.
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                If Me._view Is Nothing Then Me._view = New View(Me)

                ' Set any controls that need to be set
                Me.Fields.Tabs.SelectDefaultTab()

                ' Initialise the user controls
                Me._view.Initialise()

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrorTypeCodes.UnexpectedError, , ex)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .MainTab.ControlPermissions.ApplyPermissionType()


            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while the caches are emptied and the grid cleared, so no
            ' handler reacts to the blank state before Refresh reloads it.
            WFSV.IsSuppressEvents = True

            ' Load any pre-loaded cache data, or clear the cache out (if wanted) ...
            SCREENDATA.CacheItem = Nothing
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False
            Me.Refresh()
            Me.DataBinder.SetControlInitialValues()

            ' Set last so the Refresh above still treated the screen as new.
            Me.IsInitialised = True

        End Sub


        Public Overrides Sub Refresh()

            Try

                ' Header data is reloaded only when the screen is new, the binder is dirty or the
                ' cached screen data is invalid. The grid is then handled per selected tab, and
                ' only the Main tab has a refresh.
                With Me.Fields
                    .Tabs.SuspendDrawing()

                    ' Load the screen data from the database into the screen cache(s) ...
                    If Me.IsInitialised = False OrElse Me._dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then Me._dataBinder.RefreshControls()
                    Me.IsContentShowing = True

                    Select Case Me.Fields.Tabs.SelectedTab
                        Case "Main"
                            If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                    End Select


                    ' Refresh the header properties ...
                    .HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                    ' Select the initial control of the form ...
                    Me.SelectInitialControl()

                    ' Refresh the screen tree menu for this screen (if edited while running) ...
                    If RENNONOR.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()

                    ' Resume the tabs drawing
                    .Tabs.ResumeDrawing()

                End With

            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ErrorTypeCodes.UnexpectedError, , ex)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            ' Requires Initialise to have created the view first.
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards against calls arriving before Initialise has built the fields.
            If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then Exit Sub
            Me.Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then Exit Sub
            Me.Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Does nothing when no initial control has been assigned.
            If Me.InitialControl Is Nothing = False Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
            ' Moves focus among tab-stop controls of the content panel, including nested ones,
            ' wrapping from the last control to the first, or the reverse when going backwards.
            Me.Screen.SelectNextControl(ctl:=currentControl,
                                  forward:=isForward,
                                  tabStopOnly:=True,
                                  nested:=True,
                                  wrap:=True)
        End Sub

#End Region

    End Class
End Namespace
