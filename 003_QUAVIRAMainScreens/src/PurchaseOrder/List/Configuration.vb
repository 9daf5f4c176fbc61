' Configuration drives the purchase order list screen by building its Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View, and passing itself to each one. Initialise
' creates these objects, ShowScreen clears cached filter data and the grid, and then Refresh
' decides whether the content panel and grid are shown. Controller must be built after Fields and
' BusinessLogic, because its constructor attaches handlers on one to methods of the other. Errors
' in Initialise and Refresh are recorded with SetAbortAndClose and reported to
' MainForm.ScreenCriticalError.
#Region "Imports"

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports System.Windows.Forms

Imports CloudStreet.WinForms.Constants

#End Region

Namespace PurchaseOrder.List

  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region "Private Declarations"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

    ''' <summary>
    ''' IsFilterButtonClicked starts True, so the first Refresh with valid filters shows the content
    ''' panel without the user pressing Filter.
    ''' </summary>
    Sub New()
      IsInitialised = False
      IsFilterButtonClicked = True
    End Sub

#Region "Public Declarations"

    Public Property IsInitialised As Boolean
    Public Property IsFilterButtonClicked As Boolean
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region "Friend Declarations"

    ''' <summary>
    ''' The panel is typed Object, so ActiveControl and SelectNextControl on it are bound only at
    ''' run time.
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
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' This tells whether the focused control in the content panel is named "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region "Initialise, Show and Refresh"

    ''' <summary>
    ''' IsInitialised is reset here, so the next Refresh resets the super filter values and reloads
    ''' the main filters. Each helper is created only while its field is Nothing. Calling Initialise
    ''' again therefore reuses the objects, and Controller does not attach its handlers a second
    ''' time.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParams As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      SpawnParameters = spawnParams
      IsInitialised = False
      ' This clears any abort flag from an earlier run, so the check in Finally reflects only this
      ' call.
      Me.ClearAbortAndClose()
      ScreenName = "PurchaseOrder.List"
      ScreenTitle = "Purchase Orders"

      Try
        ' Fields is created first because the CustomMethods, DataBinder, BusinessLogic, Controller
        ' and View constructors that follow all receive this Configuration.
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
        ' Controller reads Fields and BusinessLogic in its constructor, so it must come after
        ' both.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If
        If _view Is Nothing Then
          _view = New View(Me)
        End If

        'CustomMethods
        _customMethods.Initialise()

        'Select a Tab on the Tabstrip to activate it
        Fields.Tabs.SelectDefaultTab(True)

        'Initialise the View
        _view.Initialise()

      Catch ex As ScreenDataException
        ' A ScreenDataException carries its own error type and user message. Any other exception
        ' is recorded with error type 19 and the exception object itself.
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        'Close screen if there's an error
        If IsAbortAndClose Then
          ' Finally runs after either catch, so any recorded abort sends the screen to the main
          ' form's critical error handling.
          My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Each listed control applies its own permission type. A new filter control needs a line here
    ''' as well as its handlers in Controller.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
        .ExportReportButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .DeliveryLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .CurrencyIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .PurchaseByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FilterStockTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FilterOrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .IsDeliveryCheckInFilterCheckBox.ControlPermissions.ApplyPermissionType()
        .RelatedPurchaseOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .RelatedPurchaseOrderLineIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .RelatedPurchaseOrderLineIDFilterSelector_Button.ControlPermissions.ApplyPermissionType()
        .RelatedSalesOrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .OrderFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .OrderToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DeliveryFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DeliveryToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Cached filter items and the grid are cleared while global event suppression is on, so the
    ''' clearing does not fire the handlers wired in Controller. IsInitialised becomes True only
    ''' after this first Refresh. Later calls to Refresh therefore skip ResetSuperFilterValues.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()

      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

      FILTER_PANEL_DATA.DeliveryLocationID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.CurrencyID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.PurchaseByUID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.FilterStockTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.FilterOrderStatusID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      ' Events are re-enabled before Refresh, so changes made while refreshing reach their
      ' handlers.
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

      'Refresh all the screen's fields (as well as BusinessLogic)
      Refresh()

      IsInitialised = True
    End Sub

    ''' <summary>
    ''' Errors are handled the same way as in Initialise.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        If Not IsInitialised Then
          BusinessLogic.ResetSuperFilterValues()
        End If
        ' The main filters are reloaded when the screen is not yet initialised, when the
        ' DataBinder is dirty, or when FILTER_PANEL_DATA is not valid for Fields. For example,
        ' with IsInitialised True, IsDirty False and valid panel data the reload is skipped. With
        ' IsInitialised False it always runs.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If
        ' Invalid filters hide the content and reselect the default tab. Otherwise the content
        ' shows only if IsFilterButtonClicked is set.
        If Not _dataBinder.Filters_IsValid() Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        'refresh the Grids on the currently showing Tab
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            ' Grid data is loaded only for the Grid tab and only while the content is showing, so
            ' a hidden panel does not load rows.
            If IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        _businessLogic.RefreshState()

        SelectInitialControl()

        ' The menu counts are refreshed only when the RENNONOR flag asks for it.
        If QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
          My.Forms.MainForm.RefreshMenuItems()
        End If

        'Collapse the filter panel if setting is on
        If IsContentShowing AndAlso CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
          CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        'Close screen if there's an error
        If IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
        End If
      End Try
    End Sub

#End Region

#Region "GetScreenView"

    ''' <summary>
    ''' The View is created in Initialise, so Initialise must run before this call.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

#End Region

#Region "KeyDown"

    ''' <summary>
    ''' Key handling is forwarded unchanged to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region "SelectPrevious/SelectNext Control"

    Public Overrides Sub SelectNext()
      ' The guard covers calls that arrive before Initialise has created Fields.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

#End Region

#Region "Select Initial / First / Next Control"

    ''' <summary>
    ''' An InitialControl, when set, takes priority. Otherwise focus goes to the first filter.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
        Return
      End If
      SelectFirstFilter()
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Tab-stop controls are visited, nested containers are included, and the search wraps. Focus
      ' therefore cycles within the content panel.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    'Move the focus onto the first control in the FilterPanel (after the collapse button)
    Friend Sub SelectFirstFilter()
      ' The search starts at the collapse button and moves forward with wrapping. Focus lands on
      ' the first tab-stop control after that button in the expanded filter panel.
      DirectCast(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

#End Region

#Region "Set Content Panel Visibility"

    ''' <summary>
    ''' If the main form's dock has no content panel, the method returns before anything changes,
    ''' including the collapse button's permission.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
      With Fields
        Dim contentPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
        If contentPanel Is Nothing Then
          Return
        End If

        contentPanel.Visible = isVisible

        If isVisible Then
          ' The collapse button gets Full permission while the content is visible and only Enabled
          ' while it is hidden.
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Full
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End If
      End With
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Controller only attaches handlers from Fields controls to BusinessLogic methods when it is
  ''' constructed. It keeps no reference to the Configuration.
  ''' </summary>
  Public Class Controller

#Region "Declarations"

    Public Sub New(config As Configuration)
      'TopPanel Control Events
      With config
        ' The top panel buttons and the grid's button and double-click events go to their own
        ' handlers.
        AddHandler .Fields.AddPurchaseOrderButton.Click, AddressOf .BusinessLogic.ADDPURCHASEORDERBUTTON_Click
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        'Filter Panel Control Events
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        'Main Filter Control Events
        AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
        AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
        ' Pressing Enter in any main filter control runs FilterButton_Click, just as a click on
        ' the Filter button does. Text boxes and date pickers also handle Leave as well as their
        ' change event.
        AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DeliveryLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryLocationIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.DeliveryLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
        AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
        AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.CurrencyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.CurrencyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.PurchaseByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PurchaseByUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.PurchaseByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterStockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterStockTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterStockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterOrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterOrderStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterOrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The check box has no Enter binding, unlike the other filters.
        AddHandler .Fields.IsDeliveryCheckInFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDeliveryCheckInFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.RelatedPurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.RelatedPurchaseOrderNoFilterTextBox_TextChanged
        AddHandler .Fields.RelatedPurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.RelatedPurchaseOrderNoFilterTextBox_Leave
        AddHandler .Fields.RelatedPurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.RelatedPurchaseOrderLineIDFilterSelector.TextChanged, AddressOf .BusinessLogic.RelatedPurchaseOrderLineIDFilterSelector_TextChanged
        AddHandler .Fields.RelatedPurchaseOrderLineIDFilterSelector_Button.Click, AddressOf .BusinessLogic.RelatedPurchaseOrderLineIDFilterSelector_Button_Click
        AddHandler .Fields.RelatedPurchaseOrderLineIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.RelatedSalesOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.RelatedSalesOrderNoFilterTextBox_TextChanged
        AddHandler .Fields.RelatedSalesOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.RelatedSalesOrderNoFilterTextBox_Leave
        AddHandler .Fields.RelatedSalesOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.OrderFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_ValueChanged
        AddHandler .Fields.OrderFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_Leave
        AddHandler .Fields.OrderFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.OrderToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_ValueChanged
        AddHandler .Fields.OrderToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_Leave
        AddHandler .Fields.OrderToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DeliveryFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_ValueChanged
        AddHandler .Fields.DeliveryFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryFromDateFilterDatePicker_Leave
        AddHandler .Fields.DeliveryFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DeliveryToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_ValueChanged
        AddHandler .Fields.DeliveryToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DeliveryToDateFilterDatePicker_Leave
        AddHandler .Fields.DeliveryToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub

#End Region

  End Class

End Namespace
