' Sets up and drives a three-tab details screen (Main, DeliveryItemCost, DeliveryBandCost).
' Initialise creates the Fields, DataBinder, BusinessLogic, Controller and View helpers once each,
' passing itself so they share its state. ShowScreen then clears cached items and both grids and
' calls Refresh. Refresh reloads controls through the DataBinder when needed, then has
' BusinessLogic refresh grids and permissions for the selected tab only, followed by the subtitle,
' state and tab count. Any failure in Initialise or Refresh becomes an abort-and-close request
' that is reported to MainForm as a critical screen error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CS = CloudStreet

Namespace DeliveryMethod.Details
    Public Class Configuration
        Inherits CS.WinForms.Base.Configuration

        ''' <summary>
        ''' The helpers are created in Initialise only when missing and are kept across later
        ''' Initialise calls, so the handlers that Controller attaches are added only once.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Sub New()
            IsInitialised = False
        End Sub

        ''' <summary>
        ''' Initialise sets this to False and the end of ShowScreen sets it to True; Refresh uses it
        ''' to decide whether controls must be reloaded.
        ''' </summary>
        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsDeleteAllowed As Boolean = True

        ''' <summary>
        ''' Typed as Object, so ActiveControl and SelectNextControl are resolved late at run time;
        ''' the content panel is looked up by its id on every read.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CS.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
                ' Narrows the base class's _fields, which Initialise fills with a Fields instance,
                ' to this screen's type.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control in the content panel is named exactly
                ' CancelButton; the match is by name, not by reference.
                Const CANCEL_BUTTON_NAME = "CancelButton"
                Return Screen.ActiveControl.Name = CANCEL_BUTTON_NAME
            End Get
        End Property


        Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
            ' The cast sits outside the Try, so a wrong ISpawnParameters type throws here instead
            ' of becoming an abort request.
            SpawnParameters = CType(spawnParams, SpawnParameters)

            ' Clearing the flag and any earlier abort request means the Finally below reports only
            ' failures from this run.
            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "DeliveryMethod.Details"
            ScreenTitle = "Delivery Method Details"

            Try
                ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach
                ' handlers, so both must exist before it is created.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message into the abort request; any other exception is passed whole with error
                ' type 19.
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs on success too, but reports only when one of the catches has set the abort
                ' flag.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Each editable control and its label, the delete button, and each tab together with its
        ''' save button get their configured permission type applied.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .DeliveryCostTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryCostTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .DeliveryMethodNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryMethodNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .FlatCostTextBox.ControlPermissions.ApplyPermissionType()
                .FlatCostTextBox_Label.ControlPermissions.ApplyPermissionType()

                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .PackingCostUpTo12ItemTextBox.ControlPermissions.ApplyPermissionType()
                .PackingCostUpTo12ItemTextBox_Label.ControlPermissions.ApplyPermissionType()

                .PackingCostUpTo1ItemTextBox.ControlPermissions.ApplyPermissionType()
                .PackingCostUpTo1ItemTextBox_Label.ControlPermissions.ApplyPermissionType()

                .PackingCostUpTo3ItemTextBox.ControlPermissions.ApplyPermissionType()
                .PackingCostUpTo3ItemTextBox_Label.ControlPermissions.ApplyPermissionType()

                .PackingCostUpTo6ItemTextBox.ControlPermissions.ApplyPermissionType()
                .PackingCostUpTo6ItemTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ShippingCostFirstBatchTextBox.ControlPermissions.ApplyPermissionType()
                .ShippingCostFirstBatchTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ShippingCostSubsequentBatchTextBox.ControlPermissions.ApplyPermissionType()
                .ShippingCostSubsequentBatchTextBox_Label.ControlPermissions.ApplyPermissionType()

                .DeleteButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .DeliveryItemCostTab.ControlPermissions.ApplyPermissionType()
                .DeliveryItemCostSaveButton.ControlPermissions.ApplyPermissionType()

                .DeliveryBandCostTab.ControlPermissions.ApplyPermissionType()
                .DeliveryBandCostSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Drawing is suspended here and again inside Refresh; only Refresh resumes it, at its
            ' end.
            Fields.Tabs.SuspendDrawing()
            ' Events stay suppressed while cached items are cleared and both grids are emptied,
            ' and are turned back on before Refresh runs.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SCREENDATA.DeliveryCostTypeIDComboBox_CACHEITEM = Nothing

            DeliveryItemCostGrid_DATA.CacheItem = Nothing
            DeliveryItemCostGrid_DATA.ProductTypeID_CACHEITEM = Nothing

            Fields.DeliveryItemCostGrid.Clear()

            DeliveryBandCostGrid_DATA.CacheItem = Nothing
            Fields.DeliveryBandCostGrid.Clear()

            WFSV.IsSuppressEvents = False
            ' Because Initialise left IsInitialised False, this Refresh always reloads controls;
            ' SetControlInitialValues then runs on the reloaded controls.
            Refresh()

            DataBinder.SetControlInitialValues()

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' Reloads when the screen is not yet initialised, when DataBinder.IsDirty is True,
                ' or when SCREENDATA.IsValid() is False; for example, initialised, clean and valid
                ' gives Not (True AndAlso True) = False, OrElse False, so no reload happens.
                If Not (IsInitialised AndAlso (Not _dataBinder.IsDirty)) OrElse Not SCREENDATA.IsValid() Then _
               _dataBinder.RefreshControls()

                IsContentShowing = True

                ' Only the selected tab's grids and permissions are refreshed; a tab name other
                ' than these three refreshes neither.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ControlGainedFocus, Nothing)
                    Case "DeliveryItemCost"
                        If IsContentShowing Then _businessLogic.RefreshGrids_DeliveryItemCostTab(Nothing, Nothing)
                        _businessLogic.DeliveryItemCost_RefreshControlPermissions(UserInteractionType.ControlGainedFocus, Nothing)
                    Case "DeliveryBandCost"
                        If IsContentShowing Then _businessLogic.RefreshGrids_DeliveryBandCostTab(Nothing, Nothing)
                        _businessLogic.DeliveryBandCost_RefreshControlPermissions(UserInteractionType.ControlGainedFocus, Nothing)
                End Select

                ' The subtitle, state and tab count are refreshed after the tab-specific work,
                ' whichever tab is selected.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()

                SelectInitialControl()

                _businessLogic.ApplyTabCount()

                ' MainForm's menu items are rebuilt only when RENNONOR.IsRefreshMenuCount is set.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then
                    ' On abort, the dirty flag is cleared and Main tab permissions are refreshed
                    ' before MainForm is told of the critical error.
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.ControlGainedFocus, Nothing)
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            ' _view is created in Initialise, so this must be called after it.
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' The null checks allow tab navigation to be requested before Initialise has created
            ' Fields.
            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' InitialControl comes from the base class; without one, focus falls to the first tab
            ' stop in the content panel.
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Moves among tab stops inside nested containers and wraps from the last control back
            ' to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting the search from the panel itself makes the forward search land on its first
            ' tab stop.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' A NonMaskedTextBox that receives focus this way also has its selection reset.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then _
           CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub

    End Class
End Namespace
