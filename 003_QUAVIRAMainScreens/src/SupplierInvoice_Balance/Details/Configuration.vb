' Builds and drives one screen: Initialise creates each helper object once, passing this
' configuration so they can reach one another through its properties, then prepares custom
' methods, the default tab and the view. ShowScreen clears cached screen and grid data with events
' suppressed, runs Refresh, sets button captions and initial values, and only then marks the
' screen initialised. Refresh rebinds controls when needed, refreshes the Main tab grids and
' permissions, and runs the post-refresh custom hook. Both Initialise and Refresh turn any
' exception into an abort-and-close state that the main form reports as a critical error.
Namespace SupplierInvoice_Balance.Details
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#Region "Public Properties"

    ''' <summary>
    ''' The Screen has been configured correctly and the initial setup is complete
    ''' Refresh does not need to run the initialise method again
    ''' </summary>
    ''' <remarks>Property set in the Initialise Method</remarks>
    Public Property IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Friend Properties"

    Friend Property CustomMethodResult As QUAVIRA.Common.Structures.ICustomMethodResult

    ''' <summary>
    ''' this is a pointer to CONTENT_PANEL
    ''' Need to specifiy the object, can not be strongly typed
    ''' ContentPanel object is in the windows forms project, it is not available in this project
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            ' Looks up the content panel by id on every access, and the result is typed Object, so
            ' calls such as ActiveControl and SelectNextControl on it are resolved at run time.
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Compares the active control by its Name string, not by reference, so any control
            ' named "CancelButton" counts.
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        'set me.spanparameters
        Me.SpawnParameters = spawnParameters
        ' Reset so that Refresh, which ShowScreen calls, always rebinds controls until ShowScreen
        ' sets this back to True.
        Me.IsInitialised = False
        ' Clears any earlier abort flag so the check in Finally reflects only this run.
        Me.ClearAbortAndClose()
        Me.ScreenName = "SupplierInvoice_Balance.Details"
        Me.ScreenTitle = "Supplier Invoice Reconciliation"

        Try

            ' Each helper is created only when missing, so a repeated Initialise reuses the
            ' existing instances.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If

            If Me._customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If Me._businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' Custom methods are initialised before the default tab is selected and the view is
            ' initialised.
            Me._customMethods.Initialise()
            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own error type, parameter text and user message;
            ' any other exception falls to the generic branch with error type 19.
            Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            Me.SetAbortAndClose(19, ex:=ex)
        Finally
            ' Runs after either catch branch; on success IsAbortAndClose stays cleared and nothing
            ' is reported.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
            .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierBalanceTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UnallocatedInvoiceAmtTextBox.ControlPermissions.ApplyPermissionType()
            .UnallocatedInvoiceAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .UnallocatedOrderAmtTextBox.ControlPermissions.ApplyPermissionType()
            .UnallocatedOrderAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderTotalTextBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SupplierInvoiceTotalTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierInvoiceTotalTextBox_Label.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while the caches and grids are cleared, and re-enabled before
        ' Refresh so later changes raise events normally.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        PurchaseOrder_UnallocatedGrid_DATA.CacheItem = Nothing
        Fields.PurchaseOrder_UnallocatedGrid.Clear()
        SupplierInvoice_UnallocatedGrid_DATA.CacheItem = Nothing
        Fields.SupplierInvoice_UnallocatedGrid.Clear()
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so the condition in Refresh forces RefreshControls.
        Refresh()

        Fields.MainSaveButton.Caption = "Match"
        Fields.MainCancelButton.Caption = "Clear"

        DataBinder.SetControlInitialValues()

        ' Set last, so only refreshes after the first full show can skip rebinding.
        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()

            ' Rebinds unless the screen is initialised, not dirty and SCREENDATA is valid.
            ' Example: initialised, clean and valid skips; initialised but dirty rebinds; not yet
            ' initialised always rebinds.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            Else
                'we have already refreshed controls

            End If

            ' Set just before the tab check, so the IsContentShowing test under "Main" always
            ' passes here.
            Me.IsContentShowing = True

            ' Only the Main tab has refresh work; any other selected tab skips grid and permission
            ' refresh.
            Select Case Fields.Tabs.SelectedTab

                Case "Main"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                    End If
                    _businessLogic.Main_RefreshControlPermissions(CType(2, CloudStreet.WinForms.Constants.UserInteractionType), Nothing)

                Case Else
                    'No tab to be refreshed


            End Select

            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            'CUSTOM METHODS
            CustomMethodResult = _customMethods.PostRefresh
            ' A screen-data error from the hook is rethrown into the catch below and aborts the
            ' screen; a plain message is shown in an OK box and the refresh continues.
            If CustomMethodResult.IsScreenDataException Then
                Throw New QUAVIRA.Common.Structures.ScreenDataException(CustomMethodResult)
            End If
            If CustomMethodResult.HasMessage Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
            End If
            '/CUSTOM METHODS

            _businessLogic.RefreshState()

            SelectInitialControl()

            'Menu Count (if true the call to the ws was successful, don't want to show a message to the user.. silent
            If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            Fields.Tabs.ResumeDrawing()
        Catch ex As QUAVIRA.Common.Structures.ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(19, ex:=ex)
        Finally
            If IsAbortAndClose Then
                ' On abort the dirty flag is cleared and permissions recalculated before the
                ' critical error is reported.
                _dataBinder.IsDirty = False
                _businessLogic.Main_RefreshControlPermissions(CType(2, CloudStreet.WinForms.Constants.UserInteractionType), Nothing)
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        ' The layout panel comes from the view, so Initialise must have created it first.
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' Returns quietly when called before Initialise has built the fields or tabs.
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then
            Return
        End If
        Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then
            Return
        End If
        Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' Try to select any control, if that fails select the FIRST control
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        'controls are selected via the SELECTINDEX of the individual tabs
        If Me.InitialControl IsNot Nothing Then
            ' Focus is given first, then Select, to the control chosen as initial.
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

#End Region

#Region " Friend Methods "

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        ' With wrap True, moving past the last tab-stop control returns to the first; nested True
        ' includes controls inside child containers.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the panel itself selects its first tab-stop control; a plain text box then
        ' has its text selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class
End Namespace
