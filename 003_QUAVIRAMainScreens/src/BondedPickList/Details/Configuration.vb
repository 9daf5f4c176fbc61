' Configures and drives the bonded stock pick-list details screen. Initialise creates the screen's
' helper objects, handing each of them this configuration, then runs custom initialisation,
' selects the default tab and initialises the view. ShowScreen clears cached screen, filter and
' grid data with events suppressed, calls Refresh, and only then marks the screen initialised, so
' the first Refresh always sees IsInitialised as False. Refresh rebinds controls and filters when
' needed, decides whether the content panel shows, does tab-specific binding and permissions, then
' restores focus, menu and filter panel state. Any exception in Initialise or Refresh becomes an
' abort-and-close followed by a critical error on the main form.
Option Explicit On

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Imports System.ComponentModel
Imports System.ComponentModel.Container

Namespace BondedPickList.Details

''' <summary>
''' Screen configuration that owns the helper objects; they are created in Initialise, so the Friend
''' properties that return them give Nothing until it has run.
''' </summary>
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' IsFilterButtonClicked starts True, so once the filters are valid the content panel is shown
    ''' on the first Refresh without the user pressing the filter button.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        IsInitialised = False
        IsFilterButtonClicked = True
    End Sub


#Region " Public Properties "

    ''' <summary>
    ''' False until the end of ShowScreen; Refresh uses it to force rebinding and to run
    ''' PostInitialise only on the first pass, and Initialise resets it.
    ''' </summary>
    Property IsInitialised As Boolean
    Property IsFilterButtonClicked As Boolean
    ''' <summary>
    ''' Assigned by DirectCast in Initialise, before its Try block, so a spawn parameter of another
    ''' type throws straight to the caller instead of taking the abort path.
    ''' </summary>
    Property SpawnParameters As SpawnParameters

#End Region


#Region " Internal Properties "

    ''' <summary>
    ''' Looks up the content panel on every access and returns it as Object, so ActiveControl and
    ''' SelectNextControl on it are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            ' Casts the base class's field holder to this screen's Fields type; Nothing before
            ' Initialise.
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend Readonly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control inside the content panel has the Name
            ' "CancelButton".
            Return (Me.Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ''' <summary>
    ''' Holds the latest PostInitialise result; Refresh turns a result that carries a message into a
    ''' ScreenDataException.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

#End Region


#Region " Base Methods "

    ''' <summary>
    ''' Can run more than once: the abort state and IsInitialised are reset each time, but existing
    ''' helpers are kept.
    ''' </summary>
    Public Overloads Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

        ' Reset the initialization state.
        Me.IsInitialised = False

        ' Initialise basic aborting variables.
        ClearAbortAndClose()

        ' Initialise the screen name and title.
        ScreenName = "BondedPickList.Details"
        ScreenTitle = "Bonded Stock Pick List Items"

        Try
            ' Each helper is created only when missing and receives Me, so all of them share this
            ' configuration's state and repeated calls reuse the same instances.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' Custom initialise.
            _customMethods.Initialise()


            ' Set the default tab.
            Fields.Tabs.SelectDefaultTab(True)

            ' Initialise the view.
            _view.Initialise()

        Catch dataEx As ScreenDataException
            ' Copies the screen data exception's error type and texts into the abort state.
            SetAbortAndClose(CInt(dataEx.ErrorType), dataEx.Message, Nothing, dataEx.ParameterText, dataEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception aborts with the fixed error type 19 and the exception object in
            ' place of a message.
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Runs even after success, because code inside the Try can set the abort flag without
            ' throwing.
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the configured permission type to each listed control; FilterPanelCollapseButton is
    ''' not listed here and gets its modal permission from SetContentPanelVisibility.
    ''' </summary>
    Public Overloads Overrides Sub ApplyInitialPermissions()
        With Fields
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ConfirmBondedStockPickListButton.ControlPermissions.ApplyPermissionType()
            .DiscardBondedStockPickListButton.ControlPermissions.ApplyPermissionType()
            .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
            .EditPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
            .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
            .AddBondedPickListButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .NotesTab.ControlPermissions.ApplyPermissionType()
            .NotesSaveButton.ControlPermissions.ApplyPermissionType()
            .BondedPickListReportTab.ControlPermissions.ApplyPermissionType()
            .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            .ProductIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .ProducerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            .SupplierIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .IsNotZeroFilterCheckBox.ControlPermissions.ApplyPermissionType()
            .HasStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Expected after Initialise, which leaves IsInitialised False, so the Refresh below rebinds
    ''' everything and runs PostInitialise.
    ''' </summary>
    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()

        ' Remove any parameters passed in.
        WFSV.IsSuppressEvents = True


        ' These caches are cleared while events are suppressed so that no change handlers fire
        ' during the reset.
        SCREENDATA.CacheItem = Nothing


        FILTER_PANEL_DATA.ProducerID_CACHEITEM = Nothing

        FILTER_PANEL_DATA.SupplierID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing

        ' Dont clear delegate.
        Fields.Grid.Clear()
        ' Events are switched back on before Refresh so that the bindings it makes raise events
        ' normally.
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so this refresh is the first pass; the flag is set
        ' only after initial control values are applied.
        Me.Refresh()

        ' Set default values if required.
        _dataBinder.SetControlInitialValues()

        ' Confirm that the screen is initialised.
        Me.IsInitialised = True

    End Sub

    ''' <summary>
    ''' Both rebind steps are skipped only for an initialised, clean screen whose data is valid; for
    ''' example, an initialised screen whose binder is dirty rebinds its controls and filters even
    ''' when SCREENDATA and the filter panel data are valid.
    ''' </summary>
    Public Overrides Sub Refresh()
        Try
            ' Suspend drawing whilst we refresh the screen.
            Fields.Tabs.SuspendDrawing()

            ' Carry out the refresh of the screen based on the defaults.
            If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()


            ' Check for changes in screen paramters by rebinding the controls.
            If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

            ' Custom post initialise (the filters' defaults, and the depot and movement type Stock
            ' History shows), only on the first refresh.
            If Not Me.IsInitialised Then
                Me.CustomMethodResult = _customMethods.PostInitialise()
                ' The thrown exception is caught below and routed into the abort-and-close path,
                ' so a message from PostInitialise stops the rest of the refresh.
                If Me.CustomMethodResult.HasMessage Then Throw New ScreenDataException(Me.CustomMethodResult)
            End If

            ' Check for changes in screen filters.
            If Not _dataBinder.Filters_IsValid() Then
                ' Invalid filters always hide the content and fall back to the default tab,
                ' whatever the filter button state.
                Me.IsContentShowing = False

                Fields.Tabs.SelectDefaultTab(False)
            Else
                ' With valid filters, content shows only if the filter button has been clicked.
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            ' Set whether to show the content panel.
            SetContentPanelVisibility(Me.IsContentShowing)

            ' Carry out any tab specific screen refresh.
            Select Case Fields.Tabs.SelectedTab
                ' The tab names are matched as exact strings; a selected tab that matches no case
                ' gets no tab-specific binding or permission refresh.
                Case "Main"
                    ' Bind data to the tab's grids.
                    If Me.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                    ' Set the permissions for the tab.
                    _businessLogic.Main_RefreshControlPermissions(UserInteractionType.All, Nothing)

                Case "Notes"
                    ' Set the permissions for the tab.
                    _businessLogic.Notes_RefreshControlPermissions(UserInteractionType.All, Nothing)

                ' The report is bound and its panel displayed only while content is showing;
                ' otherwise the tab is left unbound.
                Case "BondedPickListReport"
                    ' Bind different data to the tab's grids.
                    If Me.IsContentShowing Then
                        ' Bind the report to the report windows form panel.
                        _dataBinder.BondedPickListReportTab_BindReport()

                        ' Display the report windows form panel.
                        _view.DisplayBondedPickListReportReportPanel()

                    End If

            End Select

            ' Set the screen's sub title (MAIN TITLE IS SET IN THE STUB).
            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

            ' Reset the scrollbars.
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            ' Set the any modal pErmission restrictions set for this screen.
            _businessLogic.RefreshState()

            ' Select the default control based on a set hierarchy.
            Me.SelectInitialControl()

            ' Refresh the menu.
            If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

            ' Show the filter panel.
            If (Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel) Then
                ' The filter panel collapses only when content is showing and auto-collapse is
                ' enabled; in every other case it is expanded, and both calls receive the content
                ' flag.
                CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            ' Resume the paint event.
            Fields.Tabs.ResumeDrawing()

        Catch dataEx As ScreenDataException
            ' Same mapping as in Initialise, so a refresh failure aborts the screen in the same
            ' way.
            SetAbortAndClose(CInt(dataEx.ErrorType), dataEx.Message, Nothing, dataEx.ParameterText, dataEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Unexpected exceptions use the same fixed error type 19 as Initialise.
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' On abort, the dirty flag is cleared so that pending changes are dropped, and the
            ' Main tab permissions are refreshed whichever tab is selected, before the critical
            ' error is raised.
            If IsAbortAndClose Then
                ' Reset the binder to ensure changes are lost.
                _dataBinder.IsDirty = False

                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.All, Nothing)

                ' TRIGGER A CRITICAL ERROR.
                My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Needs Initialise to have run first; otherwise _view is Nothing and the call throws
    ''' NullReferenceException.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' Key handling is delegated wholly to the business logic helper.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' The guard lets tab cycling be called before Initialise without failing; in that case it does
    ''' nothing.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            ' Cycle the tab.
            Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub


#End Region


#Region " Internal Methods "

    ''' <summary>
    ''' Focuses the base class's InitialControl if one is set; otherwise focus falls to the first
    ''' filter control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Moves among tab-stop controls only, descending into nested containers and wrapping from
        ' the last control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Passing the panel itself as the start control selects its first tab-stop control; a
        ' NonMaskedTextBox then has its selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts the search from the collapse button inside the expanded filter panel, so focus
        ' moves to the next tab-stop control after it, wrapping if needed.
        ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            ' Get content panel.
            Dim contentPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            ' If the content panel is not found, nothing changes, including the collapse button's
            ' permission.
            If contentPanel Is Nothing Then Exit Sub

            ' Show/Hide filter panel.
            contentPanel.Visible = isVisible

            ' Enable the filter panel collapse button only when the filter panel is displayed.
            If (isVisible) Then
                ' The collapse button is allowed only while content is visible and disabled
                ' otherwise, through its modal permission rather than its base permission.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Allowed
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
        End With
    End Sub

#End Region

End Class


''' <summary>
''' Immutable set of Boolean flags that can only be set through the constructor; the default value
''' of the structure has every flag False.
''' </summary>
Public Structure State
#Region "Public States"
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property BondedPickListTypeID_NotCBSBondedRedemption As Boolean
    Public ReadOnly Property CompleteBSBottling As Boolean
    Public ReadOnly Property CompleteBSDutyPaidRedemption As Boolean
    Public ReadOnly Property CompleteBSDutyPayment As Boolean
    Public ReadOnly Property CompleteBSTransfer As Boolean
    Public ReadOnly Property CompleteCBSBondedRedemption As Boolean
    Public ReadOnly Property CompleteCBSDutyPaidRedemption As Boolean
    Public ReadOnly Property CompleteCBSDutyPayment As Boolean
    Public ReadOnly Property CompleteCBSTransfer As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasRelatedBondedPickList As Boolean
    Public ReadOnly Property InProgressBSBottling As Boolean
    Public ReadOnly Property InProgressBSDutyPaidRedemption As Boolean
    Public ReadOnly Property InProgressBSDutyPayment As Boolean
    Public ReadOnly Property InProgressBSTransfer As Boolean
    Public ReadOnly Property InProgressCBSBondedRedemption As Boolean
    Public ReadOnly Property InProgressCBSDutyPaidRedemption As Boolean
    Public ReadOnly Property InProgressCBSDutyPayment As Boolean
    Public ReadOnly Property InProgressCBSTransfer As Boolean
    Public ReadOnly Property IsNotConfirmedDutyPayment As Boolean
    Public ReadOnly Property IsNotToUnit As Boolean
#End Region

    ''' <summary>
    ''' All 22 arguments are positional Booleans in the same order as the properties, so callers
    ''' must keep that order; a transposed argument still compiles and silently sets the wrong flag.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, _
    ByVal BondedPickListTypeID_NotCBSBondedRedemption As Boolean, _
    ByVal CompleteBSBottling As Boolean, _
    ByVal CompleteBSDutyPaidRedemption As Boolean, _
    ByVal CompleteBSDutyPayment As Boolean, _
    ByVal CompleteBSTransfer As Boolean, _
    ByVal CompleteCBSBondedRedemption As Boolean, _
    ByVal CompleteCBSDutyPaidRedemption As Boolean, _
    ByVal CompleteCBSDutyPayment As Boolean, _
    ByVal CompleteCBSTransfer As Boolean, _
    ByVal Edit As Boolean, _
    ByVal HasRelatedBondedPickList As Boolean, _
    ByVal InProgressBSBottling As Boolean, _
    ByVal InProgressBSDutyPaidRedemption As Boolean, _
    ByVal InProgressBSDutyPayment As Boolean, _
    ByVal InProgressBSTransfer As Boolean, _
    ByVal InProgressCBSBondedRedemption As Boolean, _
    ByVal InProgressCBSDutyPaidRedemption As Boolean, _
    ByVal InProgressCBSDutyPayment As Boolean, _
    ByVal InProgressCBSTransfer As Boolean, _
    ByVal IsNotConfirmedDutyPayment As Boolean, _
    ByVal IsNotToUnit As Boolean)
        Me.Add = Add
        Me.BondedPickListTypeID_NotCBSBondedRedemption = BondedPickListTypeID_NotCBSBondedRedemption
        Me.CompleteBSBottling = CompleteBSBottling
        Me.CompleteBSDutyPaidRedemption = CompleteBSDutyPaidRedemption
        Me.CompleteBSDutyPayment = CompleteBSDutyPayment
        Me.CompleteBSTransfer = CompleteBSTransfer
        Me.CompleteCBSBondedRedemption = CompleteCBSBondedRedemption
        Me.CompleteCBSDutyPaidRedemption = CompleteCBSDutyPaidRedemption
        Me.CompleteCBSDutyPayment = CompleteCBSDutyPayment
        Me.CompleteCBSTransfer = CompleteCBSTransfer
        Me.Edit = Edit
        Me.HasRelatedBondedPickList = HasRelatedBondedPickList
        Me.InProgressBSBottling = InProgressBSBottling
        Me.InProgressBSDutyPaidRedemption = InProgressBSDutyPaidRedemption
        Me.InProgressBSDutyPayment = InProgressBSDutyPayment
        Me.InProgressBSTransfer = InProgressBSTransfer
        Me.InProgressCBSBondedRedemption = InProgressCBSBondedRedemption
        Me.InProgressCBSDutyPaidRedemption = InProgressCBSDutyPaidRedemption
        Me.InProgressCBSDutyPayment = InProgressCBSDutyPayment
        Me.InProgressCBSTransfer = InProgressCBSTransfer
        Me.IsNotConfirmedDutyPayment = IsNotConfirmedDutyPayment
        Me.IsNotToUnit = IsNotToUnit
    End Sub
End Structure

End Namespace
