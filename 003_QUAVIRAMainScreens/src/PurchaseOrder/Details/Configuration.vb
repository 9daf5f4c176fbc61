' Configures and drives the purchase-order details screen. Initialise builds the helper objects,
' each constructed with this configuration so they can reach one another through it, then
' initialises custom methods, selects the default tab and initialises the view. ShowScreen empties
' every cached grid and filter value with events suppressed, then calls Refresh. Refresh rebinds
' controls when needed, runs the refresh work for the selected tab, then updates the subtitle,
' state, focus, tab counts and traffic light. Failures in Initialise or Refresh become an
' abort-and-close that is reported to the main form.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Extenders
Imports CloudStreet.WinForms.Settings
Imports System.Data.SqlDbType
Imports QUAVIRA.Main.Screens.PurchaseOrder.Details.Constants
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Main.Screens.PurchaseOrder.Details.Enumerations


Namespace PurchaseOrder.Details

  ''' <summary>
  ''' Inherits the base screen configuration and overrides its lifecycle hooks; the helper fields
  ''' stay Nothing until Initialise runs, so the Friend accessors below return Nothing before then.
  ''' </summary>
  Public Class Configuration

    Inherits CloudStreet.WinForms.Base.Configuration

#Region "All Configuration"

    'The WINFORM Panel
    Private _view As View
    'The WINFORM methods for binding controls to the SCREEN DATA
    Private _dataBinder As DataBinder
    'The WINFORM methods - contains the configuration specific methods 
    Private _businessLogic As BusinessLogic
    'The WINFORM methods for events.
    Private _controller As Controller
    ''' <summary>
    ''' Created before the data binder and business logic, and its Initialise runs before the
    ''' default tab is chosen and before the view initialises.
    ''' </summary>
    Private _customMethods As CustomMethods

#End Region

#Region "Code that will be generated "

    ''' <summary>
    ''' Cleared by Initialise and set by ShowScreen only after controls are refreshed and given
    ''' initial values; while it is False, Refresh always takes the full rebind branch.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' True only while Refresh rebinds the delivery tab's filters, and reset as soon as that rebind
    ''' returns.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' Set after the delivery tab's first refresh; Initialise clears it, so the tab's filters are
    ''' rebound on the next visit even when their cached data is still valid.
    ''' </summary>
    Public Property PurchaseOrderLine_DeliveryTab_IsInitialised As Boolean = False

    ''' <summary>
    ''' Filled from Initialise's argument by a cast that sits before the Try, so an argument of
    ''' another ISpawnParameters type throws to the caller instead of aborting the screen.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

#End Region

    ''' <summary>
    ''' Looks up the content panel by its id on each access; it has no declared type, so callers use
    ''' it late bound or cast it to Object, as the focus helpers below do.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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
    ''' Compares the focused control's name only, so any control named CancelButton counts as the
    ''' cancel button.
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

    ''' <summary>
    ''' Helpers are created only when still Nothing, so calling Initialise again reuses the existing
    ''' objects and only repeats the flag resets and initialise steps.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      IsInitialised = False
      PurchaseOrderLine_DeliveryTab_IsInitialised = False

      ' Clears any earlier abort so the Finally check below reflects only failures from this run.
      ClearAbortAndClose()

#Region "Code that will be generated"

      ScreenName = "PurchaseOrder.Details"
      ScreenTitle = "Purchase Details"

      Try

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

        Fields.Tabs.SelectDefaultTab()


        ' Initialise View
        _view.Initialise()

      Catch ex As ScreenDataException

        ' Screen-data errors carry their own error type, message, parameter text and user message,
        ' which are passed through unchanged.
        SetAbortAndClose(ex.ErrorType,
                         ex.Message,
                         Nothing,
                         ex.ParameterText,
                         ex.UserErrorMessage)

      Catch ex As Exception

        ' Any other exception is reported under the generic error type with the exception itself
        ' attached.
        SetAbortAndClose(ApplicationErrorType.ERR019, Nothing, ex)

      Finally

        If IsAbortAndClose Then ' if AbortAndClose then NOTHING MORE can happen in this definition !!!!
          QUAVIRA.Main.MainForm.ScreenCriticalError(Me)
        End If

      End Try

#End Region

    End Sub

    ''' <summary>
    ''' Applies each control's own permission type in turn; nothing here enumerates the fields, so a
    ''' control added to the screen gets its permissions applied only if a line is added for it.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields

        'We do the general things.
        .AdminNoteTextBox.ControlPermissions.ApplyPermissionType()
        .AdminNoteTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ConfirmedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .ConfirmedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CreditExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .CreditExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
        .CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DeliveryExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .DeliveryExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DeliveryLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .DeliveryLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DutyOnlyPurchaseOrderNoTextBox.ControlPermissions.ApplyPermissionType()
        .DutyOnlyPurchaseOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ExchangeRateTextBox.ControlPermissions.ApplyPermissionType()
        .ExchangeRateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .GoodsExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .GoodsExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LastDeliveryDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .LastDeliveryDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OrderDateTimeTextBox.ControlPermissions.ApplyPermissionType()
        .OrderDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .OrderStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PurchaseByUserInitialsTextBox.ControlPermissions.ApplyPermissionType()
        .PurchaseByUserInitialsTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RedsExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .RedsExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RelatedBondedPickListRefTextBox.ControlPermissions.ApplyPermissionType()
        .RelatedBondedPickListRefTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RelatedSalesOrderNoTextBox.ControlPermissions.ApplyPermissionType()
        .RelatedSalesOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ScheduledDeliveryDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .StockTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SupplierNameTextBox.ControlPermissions.ApplyPermissionType()
        .SupplierNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SupplierNoteTextBox.ControlPermissions.ApplyPermissionType()
        .SupplierNoteTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalCaseEquivalentsTextBox.ControlPermissions.ApplyPermissionType()
        .TotalCaseEquivalentsTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalCasesTextBox.ControlPermissions.ApplyPermissionType()
        .TotalCasesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalIncCreditExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalIncCreditExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalVolumeTextBox.ControlPermissions.ApplyPermissionType()
        .TotalVolumeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalWeightTextBox.ControlPermissions.ApplyPermissionType()
        .TotalWeightTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AddPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
        .CancelPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
        .PendingPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
        .EditPurchaseOrder_ProcessButton.ControlPermissions.ApplyPermissionType()
        .EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.ApplyPermissionType()
        .Main_EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
        .Main_EditPurchaseOrderButton.ControlPermissions.ApplyPermissionType()
        .Main_EditBondedPickListButton.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderLine_AddPurchaseOrderLineButton.ControlPermissions.ApplyPermissionType()
        .DeliveryOrderLine_AddDeliveryOrderLineButton.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderCreditLine_AddPurchaseOrderCreditLineButton.ControlPermissions.ApplyPermissionType()

        ' Tab-level and save-button permissions are applied after the individual controls and
        ' buttons.
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        'Default Permission for Grid
        .PurchaseOrderLineTab.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
        .DeliveryOrderLineTab.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderLine_DeliveryTab.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
        .SupplierInvoiceReconciliationTab.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderReportTab.ControlPermissions.ApplyPermissionType()
        .PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      End With
    End Sub


    ''' <summary>
    ''' Events are suppressed while caches are dropped and grids cleared, so clearing the filter
    ''' combo and grids does not fire handlers; suppression is lifted before Refresh so its binding
    ''' runs with events enabled.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      Fields.Tabs.SuspendDrawing()
      WFSV.IsSuppressEvents = True

      ' Each cache item is set to Nothing and its grid cleared, so nothing from a previously shown
      ' order remains when Refresh reloads.
      SCREENDATA.CacheItem = Nothing
      TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM = Nothing
      Fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.SelectedValue = Nothing

      PurchaseOrderLineGrid_DATA.CacheItem = Nothing
      Fields.PurchaseOrderLineGrid.Clear()
      DeliveryOrderLineGrid_DATA.CacheItem = Nothing
      Fields.DeliveryOrderLineGrid.Clear()
      PurchaseOrderLine_DeliveryGrid_DATA.CacheItem = Nothing
      Fields.PurchaseOrderLine_DeliveryGrid.Clear()
      PurchaseOrderCreditLineGrid_DATA.CacheItem = Nothing
      Fields.PurchaseOrderCreditLineGrid.Clear()
      SupplierInvoiceReconciliationGrid_DATA.CacheItem = Nothing
      Fields.SupplierInvoiceReconciliationGrid.Clear()

      WFSV.IsSuppressEvents = False

      Refresh()

      ' Runs after Refresh has bound the controls, and IsInitialised is set last, so after
      ' Initialise the first Refresh takes the full rebind branch.
      DataBinder.SetControlInitialValues()

      IsInitialised = True

    End Sub

    ''' <summary>
    ''' Reloads only the selected tab's content; drawing of the tabs is suspended at the start and
    ''' resumed at the end of the Try.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

#Region "Code that will be generated "

        ' Controls are rebound on the first refresh after Initialise, when the binder reports
        ' changes, or when the screen data is not valid; otherwise the bound values are kept.
        If (Not IsInitialised) OrElse
                 _dataBinder.IsDirty OrElse
                 Not SCREENDATA.IsValid() Then

          _dataBinder.RefreshControls()

        End If

        IsContentShowing = True

        ' The caption is reset first and switched to Re-open only for a pending order, so it never
        ' keeps the previous order's text.
        Fields.PendingPurchaseOrderButton.Caption = "Pending"

        If Fields.IsPending Then
          Fields.PendingPurchaseOrderButton.Caption = "&Re-open"
        End If

        ' Matches on the selected tab's name; a tab not listed here gets no tab-specific work.
        Select Case Fields.Tabs.SelectedTab

          ' Main and PurchaseOrderLine are the only tabs whose control permissions are recomputed
          ' here, with the change marked as program-driven.
          Case "Main"
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Program)

          Case "PurchaseOrderLine"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_PurchaseOrderLineTab(Nothing, Nothing)
            End If
            _businessLogic.PurchaseOrderLine_RefreshControlPermissions(UserInteractionType.Program)

          Case "DeliveryOrderLine"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_DeliveryOrderLineTab(Nothing, Nothing)
            End If

          Case "PurchaseOrderLine_Delivery"
            ' Example: on the first visit after Initialise the flag is False, so filters are
            ' rebound even if valid; on later visits they are rebound only when the filter data is
            ' invalid.
            IsScreenTabFilterRefreshInProgress = True
            If (Not PurchaseOrderLine_DeliveryTab_IsInitialised) OrElse (Not TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.IsValid(Fields)) Then
              _dataBinder.RefreshTabFilters_PurchaseOrderLine_DeliveryTab()
            End If
            IsScreenTabFilterRefreshInProgress = False
            If IsContentShowing Then
              _businessLogic.RefreshGrids_PurchaseOrderLine_DeliveryTab(Nothing, Nothing)
            End If
            ' Marked after the grids load, so later visits skip the filter rebind while the filter
            ' data stays valid.
            PurchaseOrderLine_DeliveryTab_IsInitialised = True

          Case "PurchaseOrderCreditLine"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_PurchaseOrderCreditLineTab(Nothing, Nothing)
            End If

          Case "SupplierInvoiceReconciliation"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_SupplierInvoiceReconciliationTab(Nothing, Nothing)
            End If

          Case "PurchaseOrderReport"
            If IsContentShowing Then
              ' The report is bound before its panel is displayed.
              _dataBinder.PurchaseOrderReportTab_BindReport()
              _view.DisplayPurchaseOrderReportReportPanel()
            End If

        End Select

#End Region

        'This is done AFTER the field values are set SO the correct screen subtitle will be shown.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        ' Runs after the tab-specific work for every tab, including tabs with no case above.
        _businessLogic.RefreshState()

        SelectInitialControl()

        _businessLogic.ApplyTabCount()
        _businessLogic.ApplyTrafficLight()

        ' The main form's menu items are refreshed only when that flag is set.
        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException

        SetAbortAndClose(ex.ErrorType,
                         ex.Message,
                         Nothing,
                         ex.ParameterText,
                         ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ApplicationErrorType.ERR019, Nothing, ex)

      Finally

        ' On abort the dirty flag is cleared and Main permissions recomputed before the error is
        ' reported to the main form.
        If IsAbortAndClose Then
          DataBinder.IsDirty = False
          BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Program)
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Delegates layout construction to the view, which exists only after Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

      Return _view.CreateScreen()

    End Function

    ''' <summary>
    ''' Key handling is delegated entirely to the business logic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Moves to the next tab, doing nothing while the fields or tabs have not been created.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If Fields IsNot Nothing Then
        If Fields.Tabs IsNot Nothing Then
          Fields.Tabs.SelectNext()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Mirrors SelectNext, moving to the previous tab with the same Nothing guards.
    ''' </summary>
    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing Then
        If Fields.Tabs IsNot Nothing Then
          Fields.Tabs.SelectPrevious()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Uses InitialControl when one is set, giving it focus and selection; otherwise focus goes to
    ''' the panel's first tab-stop control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl Is Nothing Then
        SelectFirstControl()
      Else
        InitialControl.Focus()
        InitialControl.[Select]()
      End If
    End Sub


    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Late-bound call to the content panel's SelectNextControl; only tab-stop controls, nested
      ' ones included, are considered and the search wraps past the last control.
      CType(Screen, Object).SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starting the search from the panel itself lands on its first tab-stop control; a non-masked
    ''' text box landed on then has its selection reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      CType(Screen, Object).SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class

End Namespace
