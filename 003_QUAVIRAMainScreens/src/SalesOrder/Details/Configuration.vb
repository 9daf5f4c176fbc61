' Sets up and drives the sales order details screen. Initialise builds one each of Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View, passing each this configuration.
' ShowScreen then clears the cached screen and grid data, calls Refresh, and marks the screen as
' initialised. Refresh rebinds controls only when needed and runs the post-initialise custom
' method on the first pass. It then routes work by the selected tab's name to a grid refresh or a
' report bind before updating the subtitle, state, focus, tab counts and traffic light. Errors in
' Initialise and Refresh become an abort-and-close state, which the Finally blocks report through
' MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants.Screen
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrder.Details

    ''' <summary>
    ''' The screen's configuration object. Every collaborator receives this instance and reaches
    ''' shared state, such as Fields, DataBinder and BusinessLogic, through the Friend properties
    ''' below.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Constructors "

        Public Sub New()

            MyBase.New()

        End Sub

#End Region


#Region " Fields "

        ''' <summary>
        ''' Each collaborator field stays Nothing until Initialise creates it. Later calls to
        ''' Initialise reuse the existing instance instead of replacing it.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region

#Region " Properties "

        ''' <summary>
        ''' False until ShowScreen has finished its first Refresh. Refresh reads it to decide
        ''' whether to rebind controls and whether to run PostInitialise, and Initialise sets it
        ''' back to False.
        ''' </summary>
        Public Property IsInitialised As Boolean = False

        ''' <summary>
        ''' Initialise assigns this from an argument typed as the ISpawnParameters interface, so the
        ''' conversion to SpawnParameters happens at run time.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Holds the result of the last custom method that Refresh ran. If it carries a message,
        ''' Refresh turns it into a ScreenDataException.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region " Internal Properties "

        ''' <summary>
        ''' No type is declared, so this property is Object and callers resolve members such as
        ''' ActiveControl and SelectNextControl at run time. The content panel is looked up by id on
        ''' every access, not cached.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Screen = ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                BusinessLogic = _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                DataBinder = _dataBinder
            End Get
        End Property

        ''' <summary>
        ''' Returns the _fields instance that Initialise creates. It is Nothing before Initialise
        ''' runs, which is why SelectNext and SelectPrevious test it first.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Fields = _fields
            End Get
        End Property

        ''' <summary>
        ''' Worked out on each read: True only when the focused control in the content panel has the
        ''' Name "CancelButton" exactly, using the default binary string comparison.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                IsCancelButtonActive = Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                CustomMethods = _customMethods
            End Get
        End Property

#End Region

#Region " Initialise "

        ''' <summary>
        ''' Runs before the screen is shown and may run again for the same instance. Only
        ''' collaborators that are still Nothing get created, so state held by existing ones carries
        ''' over.
        ''' </summary>
        Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            IsInitialised = False

            ' Clears any abort flag left over from an earlier run. Without this, the Finally block
            ' could report a critical error for a failure that did not happen in this run.
            ClearAbortAndClose()

            ScreenName = "SalesOrder.Details"
            ScreenTitle = "Sales Order Details"

            Try

                ' Fields is created first so the collaborators below and the calls after them can
                ' reach the screen's controls through the Fields property.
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

                ' Order matters here: custom methods are initialised, then the default tab is
                ' selected, then the view is initialised, so the view starts with the default tab
                ' already chosen.
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException already carries its error type, message, parameter text
                ' and user message, and these are passed straight through to the abort state.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                ' Any other exception is recorded as error type 19 with the exception object
                ' itself attached and no message text.
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                ' Whichever catch ran, the error reaches MainForm here, once, after the abort
                ' state has been set.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If
            End Try

        End Sub

#End Region

#Region " Initial Permissions "

        ''' <summary>
        ''' Applies each control's stored permission type. Inputs, their _Label captions, selector
        ''' buttons, action buttons, tabs and save buttons each get their own call, so a control
        ''' added to the screen has no permission applied until it is listed here. Fields must
        ''' exist, so this depends on Initialise having run.
        ''' </summary>
        Overrides Sub ApplyInitialPermissions()

            With Fields

                .BondedPickListRefTextBox.ControlPermissions.ApplyPermissionType()
                .BondedPickListRefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientBalanceTextBox.ControlPermissions.ApplyPermissionType()
                .ClientBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientPORefTextBox.ControlPermissions.ApplyPermissionType()
                .ClientPORefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CreditExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .CreditExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CreditIncVATTextBox.ControlPermissions.ApplyPermissionType()
                .CreditVATTextBox.ControlPermissions.ApplyPermissionType()
                .DefaultDiscPercentTextBox.ControlPermissions.ApplyPermissionType()
                .DefaultDiscPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryExcVatTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryExcVatTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryIncVATTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryIncVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryVATTextBox.ControlPermissions.ApplyPermissionType()
                .GoodsExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .GoodsExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .GoodsIncVATTextBox.ControlPermissions.ApplyPermissionType()
                .GoodsVATTextBox.ControlPermissions.ApplyPermissionType()
                .GoodsVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InvoiceDateTextBox.ControlPermissions.ApplyPermissionType()
                .InvoiceDateTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InvoiceDueDateDatePicker.ControlPermissions.ApplyPermissionType()
                .InvoiceDueDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .MagicNoTextBox.ControlPermissions.ApplyPermissionType()
                .MagicNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NetTotalExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .NetTotalExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NetTotalIncVATTextBox.ControlPermissions.ApplyPermissionType()
                .NetTotalVATTextBox.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .OrderStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PaymentMethodNameTextBox.ControlPermissions.ApplyPermissionType()
                .PaymentMethodNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SaleByUserInitialsTextBox.ControlPermissions.ApplyPermissionType()
                .SaleByUserInitialsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SaleLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .SaleLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SellingClientIDSelector.ControlPermissions.ApplyPermissionType()
                .SellingClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .SellingClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .StockTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalBatchQtyTextBox.ControlPermissions.ApplyPermissionType()
                .TotalBatchQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalCaseEquivalentsTextBox.ControlPermissions.ApplyPermissionType()
                .TotalCaseEquivalentsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalDiscAmtTextBox.ControlPermissions.ApplyPermissionType()
                .TotalDiscAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalDiscPercentTextBox.ControlPermissions.ApplyPermissionType()
                .TotalDiscPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalExcVATTextBox.ControlPermissions.ApplyPermissionType()
                .TotalExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalIncVATTextBox.ControlPermissions.ApplyPermissionType()
                .TotalIncVATTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .TotalItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalReceiptAmtTextBox.ControlPermissions.ApplyPermissionType()
                .TotalReceiptAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalVATTextBox.ControlPermissions.ApplyPermissionType()
                .TotalVolumeTextBox.ControlPermissions.ApplyPermissionType()
                .TotalVolumeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TotalWeightTextBox.ControlPermissions.ApplyPermissionType()
                .TotalWeightTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WooCommerceNoTextBox.ControlPermissions.ApplyPermissionType()
                .WooCommerceNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .DispatchLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .DispatchLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .InvoiceAddressIDComboBox.ControlPermissions.ApplyPermissionType()
                .InvoiceAddressIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .OrderContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .WooCommerceErrorMessageTextBox.ControlPermissions.ApplyPermissionType()
                .WooCommerceErrorMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AccountManagerUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
                .AccountManagerUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CalcDeliveryCostTextBox.ControlPermissions.ApplyPermissionType()
                .CalcDeliveryCostTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryFirstNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryFirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryLastNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryLastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryMethodIDComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryMethodIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .GiftMsgTextBox.ControlPermissions.ApplyPermissionType()
                .GiftMsgTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LastDispatchDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .LastDispatchDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OverrideDeliveryCostTextBox.ControlPermissions.ApplyPermissionType()
                .OverrideDeliveryCostTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PersonalMsgTextBox.ControlPermissions.ApplyPermissionType()
                .PersonalMsgTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PickListMsgTextBox.ControlPermissions.ApplyPermissionType()
                .PickListMsgTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PreferredDeliveryDayTextBox.ControlPermissions.ApplyPermissionType()
                .PreferredDeliveryDayTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ScheduledDispatchDateDatePicker.ControlPermissions.ApplyPermissionType()
                .ScheduledDispatchDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryAddressIDComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryAddressIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .DeliveryContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CustomerPurchaseRefTextBox.ControlPermissions.ApplyPermissionType()
                .CustomerPurchaseRefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryAddressTextTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryAddressTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryContactNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryContactNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryContactPhoneTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryContactPhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryInstructionsTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryInstructionsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryMethodTextTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryMethodTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DeliveryPointNameTextBox.ControlPermissions.ApplyPermissionType()
                .DeliveryPointNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AddedTextTextBox.ControlPermissions.ApplyPermissionType()
                .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CancelledTextTextBox.ControlPermissions.ApplyPermissionType()
                .CancelledTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ConfirmedTextTextBox.ControlPermissions.ApplyPermissionType()
                .ConfirmedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LastUpdatedTextTextBox.ControlPermissions.ApplyPermissionType()
                .LastUpdatedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .CancelSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .ConfirmSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .EditSalesOrder_ProcessButton.ControlPermissions.ApplyPermissionType()
                .AddBondedPickListButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewClientInvoiceSummaryButton.ControlPermissions.ApplyPermissionType()
                .Main_EditSellingClientButton.ControlPermissions.ApplyPermissionType()
                .Main_EditClientButton.ControlPermissions.ApplyPermissionType()
                .Main_EditContactButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
                .Main_EditClientReceipt_BalanceButton.ControlPermissions.ApplyPermissionType()
                .Main_EditBondedPickListButton.ControlPermissions.ApplyPermissionType()
                .Main_AddAddressButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderCreditLine_AddSalesOrderCreditLineButton.ControlPermissions.ApplyPermissionType()
                .DeliveryDetails_AddContactButton.ControlPermissions.ApplyPermissionType()
                .DeliveryDetails_EditAddressButton.ControlPermissions.ApplyPermissionType()
                .DeliveryDetails_EditContactButton.ControlPermissions.ApplyPermissionType()
                .DeliveryDetails_AddAddressButton.ControlPermissions.ApplyPermissionType()
                .ClientReceiptReconciliation_AddClientReceiptButton.ControlPermissions.ApplyPermissionType()
                .ClientReceiptReconciliation_AddClientPaymentButton.ControlPermissions.ApplyPermissionType()
                ' Tabs and tab save buttons are handled after the individual controls inside them.
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .WooCommerceErrorTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
                .DeliveryDetailsTab.ControlPermissions.ApplyPermissionType()
                .DeliveryDetailsSaveButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_VCISTab.ControlPermissions.ApplyPermissionType()
                .ClientReceiptReconciliationTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_DispatchTab.ControlPermissions.ApplyPermissionType()
                .SalesOrder_DispatchReportTab.ControlPermissions.ApplyPermissionType()
                .SalesOrder_PickListReportTab.ControlPermissions.ApplyPermissionType()
                .SalesOrder_VCISOrderReportTab.ControlPermissions.ApplyPermissionType()
                .SalesOrder_TastingNotesGiftReportTab.ControlPermissions.ApplyPermissionType()
                .SalesOrder_TastingNotesReportTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderReportTab.ControlPermissions.ApplyPermissionType()
                .SalesOrder_BrokingReportTab.ControlPermissions.ApplyPermissionType()
                .HistoryTab.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

#End Region

#Region " ShowScreen "

        ''' <summary>
        ''' Resets the screen to an empty state before loading. With IsInitialised False at this
        ''' point, the Refresh call below rebinds every control and runs PostInitialise.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            ' Drawing is suspended so the grid clears below do not repaint one at a time. Refresh
            ' suspends and resumes drawing again itself.
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed while the caches and grids are cleared, so change handlers do
            ' not react to those clears. The flag is switched back on before Refresh so that
            ' binding can raise events normally.
            WFSV.IsSuppressEvents = True

            ' Each cache item is set to Nothing so that Refresh and the data binder fetch fresh
            ' data instead of showing the previous record. This covers the screen, each combo box
            ' cache, and the cache for each grid with its rows.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OrderContactIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DeliveryMethodIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DeliveryContactIDComboBox_CACHEITEM = Nothing
            SalesOrderLineGrid_DATA.CacheItem = Nothing
            SalesOrderLineGrid_DATA.ProductID_CACHEITEM = Nothing
            Fields.SalesOrderLineGrid.Clear()
            SalesOrderCreditLineGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderCreditLineGrid.Clear()
            SalesOrderLine_VCISGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLine_VCISGrid.Clear()
            ClientReceiptReconciliationGrid_DATA.CacheItem = Nothing
            Fields.ClientReceiptReconciliationGrid.Clear()
            SalesOrderLine_DispatchGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLine_DispatchGrid.Clear()

            WFSV.IsSuppressEvents = False

            ' Refresh has to come before SetControlInitialValues, so the initial values are
            ' recorded from freshly bound controls.
            Refresh()
            DataBinder.SetControlInitialValues()

            ' Set only after the first Refresh completes, so later Refresh calls skip
            ' PostInitialise and rebind only when the condition below calls for it.
            IsInitialised = True

        End Sub

#End Region

#Region " Refresh "

        ''' <summary>
        ''' Called both by ShowScreen and on its own. Besides binding data, it re-applies tab
        ''' content, state, focus and header indicators each time.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                ' Controls are rebound when the screen is not yet initialised, when the binder is
                ' dirty, or when SCREENDATA is not valid. For example, with IsInitialised True,
                ' IsDirty False and valid data, rebinding is skipped. If IsDirty becomes True, the
                ' inner And is False, so its negation triggers RefreshControls.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                ' Set before the tab dispatch below. Every grid and report branch there checks it
                ' before refreshing or binding.
                IsContentShowing = True

                ' The caption is reset to "Confirm" on every refresh, so an order that is no
                ' longer confirmed does not keep the "&Re-Open" caption from an earlier refresh.
                Fields.ConfirmSalesOrderButton.Caption = "Confirm"
                If Fields.IsConfirmed Then
                    Fields.ConfirmSalesOrderButton.Caption = "&Re-Open"
                End If

                ' Runs only on the first refresh after Initialise. A result that carries a message
                ' aborts the screen through the ScreenDataException catch below, skipping the rest
                ' of the refresh.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()

                    If CustomMethodResult.HasMessage Then
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If

                ' Dispatches on the selected tab's name. These strings must match the tab names
                ' exactly. A tab with no matching Case, like "WooCommerceError" and "History",
                ' gets no tab-specific work and goes straight to the common steps after End
                ' Select.
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)

                    Case "WooCommerceError"
                        'Nothing to Do

                    Case "SalesOrderLine"
                        ' Grid tabs reload their grid data. Main, SalesOrderLine and
                        ' DeliveryDetails also recalculate control permissions, using the Refresh
                        ' interaction type.
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_SalesOrderLineTab(Nothing, Nothing)
                        End If
                        _businessLogic.SalesOrderLine_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)

                    Case "SalesOrderCreditLine"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_SalesOrderCreditLineTab(Nothing, Nothing)
                        End If

                    Case "DeliveryDetails"
                        _businessLogic.DeliveryDetails_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)

                    Case "SalesOrderLine_VCIS"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_SalesOrderLine_VCISTab(Nothing, Nothing)
                        End If

                    Case "ClientReceiptReconciliation"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_ClientReceiptReconciliationTab(Nothing, Nothing)
                        End If

                    Case "SalesOrderLine_Dispatch"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_SalesOrderLine_DispatchTab(Nothing, Nothing)
                        End If

                    ' Each report tab first binds its report data through the data binder, then
                    ' has the view display the matching report panel. The bind has to come first
                    ' so the panel shows the current order.
                    Case "SalesOrder_DispatchReport"
                        If IsContentShowing Then
                            _dataBinder.SalesOrder_DispatchReportTab_BindReport()
                            _view.DisplaySalesOrder_DispatchReportReportPanel()
                        End If

                    Case "SalesOrder_PickListReport"
                        If IsContentShowing Then
                            _dataBinder.SalesOrder_PickListReportTab_BindReport()
                            _view.DisplaySalesOrder_PickListReportReportPanel()
                        End If

                    Case "SalesOrder_VCISOrderReport"
                        If IsContentShowing Then
                            _dataBinder.SalesOrder_VCISOrderReportTab_BindReport()
                            _view.DisplaySalesOrder_VCISOrderReportReportPanel()
                        End If

                    Case "SalesOrder_TastingNotesGiftReport"
                        If IsContentShowing Then
                            _dataBinder.SalesOrder_TastingNotesGiftReportTab_BindReport()
                            _view.DisplaySalesOrder_TastingNotesGiftReportReportPanel()
                        End If

                    Case "SalesOrder_TastingNotesReport"
                        If IsContentShowing Then
                            _dataBinder.SalesOrder_TastingNotesReportTab_BindReport()
                            _view.DisplaySalesOrder_TastingNotesReportReportPanel()
                        End If

                    Case "SalesOrderReport"
                        If IsContentShowing Then
                            _dataBinder.SalesOrderReportTab_BindReport()
                            _view.DisplaySalesOrderReportReportPanel()
                        End If

                    Case "SalesOrder_BrokingReport"
                        If IsContentShowing Then
                            _dataBinder.SalesOrder_BrokingReportTab_BindReport()
                            _view.DisplaySalesOrder_BrokingReportReportPanel()
                        End If

                    Case "History"


                End Select

                ' These common steps run whatever tab is selected: subtitle from the data binder,
                ' screen state, initial focus, tab counts and traffic light. The menu items are
                ' refreshed only when RENNONOR.IsRefreshMenuCount is set.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()
                SelectInitialControl()

                _businessLogic.ApplyTabCount()
                _businessLogic.ApplyTrafficLight()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                ' When aborting, the dirty flag is cleared and the Main permissions are
                ' recalculated before the critical error is reported, so the screen left behind is
                ' not marked as holding unsaved changes.
                If IsAbortAndClose Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Refresh)
                    MainForm.ScreenCriticalError(Me, Nothing)
                End If

            End Try

        End Sub

#End Region

#Region " GetScreenView "

        ''' <summary>
        ''' Builds the screen layout through the View that Initialise created, so this depends on
        ''' Initialise having run.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            GetScreenView = _view.CreateScreen()
        End Function

#End Region

#Region " Key Down "

        ''' <summary>
        ''' Every key press is handed to BusinessLogic, which decides what the key does on this
        ''' screen.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

#End Region

#Region " ModalActions "

        ''' <summary>
        ''' SelectNext and SelectPrevious move between tabs. Both do nothing while Fields or its
        ''' Tabs is still Nothing, such as before Initialise.
        ''' </summary>
        Public Overrides Sub SelectNext()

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

#Region "Select Control methods"

        ''' <summary>
        ''' Focus goes to the control named by InitialControl when one is set, calling Focus and
        ''' then Select. Otherwise focus goes to the first tab-stop control in the content panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        ''' <summary>
        ''' Moves focus through the content panel's nested tab-stop controls, forward or backward
        ''' from currentControl. Wrapping sends focus from the last control back to the first, and
        ''' the reverse.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting the search from the panel itself picks its first tab-stop descendant in tab
            ' order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' When focus lands on a NonMaskedTextBox, its selection is reset, so typing does not
            ' overwrite text that is already selected.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
