' Coordinates the Product Details screen: it builds the screen's helper objects (fields, custom
' methods, data binder, business logic, controller and view), passing each this configuration, and
' exposes them to one another through Friend properties. Initialise must run first, because it
' creates those helpers. ShowScreen then clears cached lookup items and grids, runs Refresh and
' records initial control values before marking the screen initialised. Refresh reloads controls
' when needed, applies the selected tab's permissions and grid loads, and updates the subtitle,
' state, focus and tab counts. Any exception in Initialise or Refresh becomes an abort-and-close
' state, which is reported through MainForm.ScreenCriticalError.
Imports QUAVIRA.Common.Constants

Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.Common
Imports QUAVIRA.Common.Helpers.Properties
Imports QUAVIRA.Common.Helpers.Invoices
Imports QUAVIRA.Common.Helpers.Products
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Product
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings

#Region " Configuration "


Namespace Product.Details

  ''' <summary>
  ''' The framework drives this screen configuration through its overridden Initialise,
  ''' ApplyInitialPermissions, ShowScreen, Refresh, GetScreenView, KeyDown and selection methods;
  ''' each helper it creates receives this instance in its constructor.
  ''' </summary>
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

#Region " Fields "

    ''' <summary>
    ''' These helpers are created in Initialise and kept for later calls. They stay Nothing until
    ''' Initialise runs, so GetScreenView, KeyDown and Refresh rely on Initialise having been called
    ''' first.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#End Region

#Region " Spawning / Initialisation "

#Region " Public Properties "

    ''' <summary>
    ''' Stays False through the first Refresh that ShowScreen triggers, which makes that Refresh
    ''' reload the controls and honour the ProductNotes spawn option. ShowScreen sets it True
    ''' afterwards, and Initialise resets it to False.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    ''' <summary>
    ''' Set by Initialise from the framework's parameters; Refresh reads its IsProductNotesTab flag
    ''' only while the screen is not yet initialised.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

#End Region

#Region " Friend Properties "

    Friend Property CustomMethodResult As ICustomMethodResult


    ''' <summary>
    ''' Looks up the content panel inside the screen window by its CONTENT_PANEL id; focus handling
    ''' and IsCancelButtonActive work through this panel.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing)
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
    ''' True only when the focused control in the content panel is named exactly "CancelButton"; the
    ''' match is on the Name property, so renaming that button changes the result.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      ' Parameters are stored and the abort state cleared before the Try, so an abort left over
      ' from an earlier run does not trigger the critical-error report below.
      Me.SpawnParameters = spawnParameters
      IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "Product.Details"
      ScreenTitle = "Product Details"
      Try
        ' Each helper is created only while still Nothing, so a second Initialise call reuses the
        ' same instances and only reruns the setup steps that follow.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
        ' Setup runs once all helpers exist: custom methods are initialised, then the default tab
        ' is selected before the view is initialised.
        _customMethods.Initialise()
        Fields.Tabs.SelectDefaultTab()
        _view.Initialise()
      Catch ex As ScreenDataException
        ' A ScreenDataException supplies its own error type, parameter text and user message,
        ' which are passed through with the third argument omitted. The general handler below
        ' passes the exception itself under ErrorType.Exception.
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType.Exception,
                         Nothing, ex, Nothing, Nothing)
      Finally
        ' Runs whether or not an exception was caught, so any abort state set during
        ' initialisation is reported to the main form.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Applies the configured permission type to each input control and its paired _Label, then to
    ''' the action buttons, tabs and save buttons, which have no label partner. A control added to
    ''' the screen gets no permission handling unless it is listed here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .BondedPriceTextBox.ControlPermissions.ApplyPermissionType()
        .BondedPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientPriceCountTextBox.ControlPermissions.ApplyPermissionType()
        .ClientPriceCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ColourIDComboBox.ControlPermissions.ApplyPermissionType()
        .ColourIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .DutyItemPriceTextBox.ControlPermissions.ApplyPermissionType()
        .DutyItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ExciseCodeTextBox.ControlPermissions.ApplyPermissionType()
        .ExciseCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .ItemCostPriceTextBox.ControlPermissions.ApplyPermissionType()
        .ItemCostPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ItemDeliveryCostTextBox.ControlPermissions.ApplyPermissionType()
        .ItemDeliveryCostTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProducerIDComboBox.ControlPermissions.ApplyPermissionType()
        .ProducerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductCodeTextBox.ControlPermissions.ApplyPermissionType()
        .ProductCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductNameTextBox.ControlPermissions.ApplyPermissionType()
        .ProductNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductNoTextTextBox.ControlPermissions.ApplyPermissionType()
        .ProductNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductStrengthTextBox.ControlPermissions.ApplyPermissionType()
        .ProductStrengthTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .ProductTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductVolumeTextBox.ControlPermissions.ApplyPermissionType()
        .ProductVolumeTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductWeightTextBox.ControlPermissions.ApplyPermissionType()
        .ProductWeightTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RegionIDComboBox.ControlPermissions.ApplyPermissionType()
        .RegionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .RetailPriceTextBox.ControlPermissions.ApplyPermissionType()
        .RetailPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RRPTextBox.ControlPermissions.ApplyPermissionType()
        .RRPTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SupplierItemPriceTextTextBox.ControlPermissions.ApplyPermissionType()
        .SupplierItemPriceTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TradePriceTextBox.ControlPermissions.ApplyPermissionType()
        .TradePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .VATTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .VATTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .VintageTextBox.ControlPermissions.ApplyPermissionType()
        .VintageTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
        .ProductCategoryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductSubCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
        .ProductSubCategoryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .IsAgencyCheckBox.ControlPermissions.ApplyPermissionType()
        .IsAgencyCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsBiodynamicCheckBox.ControlPermissions.ApplyPermissionType()
        .IsBiodynamicCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsFineWineCheckBox.ControlPermissions.ApplyPermissionType()
        .IsFineWineCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsOrganicCheckBox.ControlPermissions.ApplyPermissionType()
        .IsOrganicCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsPendingCheckBox.ControlPermissions.ApplyPermissionType()
        .IsPendingCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsSparklingCheckBox.ControlPermissions.ApplyPermissionType()
        .IsSparklingCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsVeganCheckBox.ControlPermissions.ApplyPermissionType()
        .IsVeganCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsVegetarianCheckBox.ControlPermissions.ApplyPermissionType()
        .IsVegetarianCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsVindiesCheckBox.ControlPermissions.ApplyPermissionType()
        .IsVindiesCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsWebAlwaysCheckBox.ControlPermissions.ApplyPermissionType()
        .IsWebAlwaysCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsWebBondedCheckBox.ControlPermissions.ApplyPermissionType()
        .IsWebBondedCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsWebDutyPaidCheckBox.ControlPermissions.ApplyPermissionType()
        .IsWebDutyPaidCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsWebIfStockCheckBox.ControlPermissions.ApplyPermissionType()
        .IsWebIfStockCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .LongTastingNoteTextBox.ControlPermissions.ApplyPermissionType()
        .LongTastingNoteTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProducerShortNotesTextBox.ControlPermissions.ApplyPermissionType()
        .ProducerShortNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ShortTastingNoteTextBox.ControlPermissions.ApplyPermissionType()
        .ShortTastingNoteTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Age120DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age120DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Age30DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age30DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Age365DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age365DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Age60DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age60DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .Age90DaysTextBox.ControlPermissions.ApplyPermissionType()
        .Age90DaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AgeOlderDaysTextBox.ControlPermissions.ApplyPermissionType()
        .AgeOlderDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AllowSplitCaseTransferCheckBox.ControlPermissions.ApplyPermissionType()
        .AllowSplitCaseTransferCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .BarCodeCaseNoTextBox.ControlPermissions.ApplyPermissionType()
        .BarCodeCaseNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .BarCodeNoTextBox.ControlPermissions.ApplyPermissionType()
        .BarCodeNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CanBeBottledCheckBox.ControlPermissions.ApplyPermissionType()
        .CanBeBottledCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .DeliveryLeadTimeDaysTextBox.ControlPermissions.ApplyPermissionType()
        .DeliveryLeadTimeDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LastUpdatedTextTextBox.ControlPermissions.ApplyPermissionType()
        .LastUpdatedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductURLTextBox.ControlPermissions.ApplyPermissionType()
        .ProductURLTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DeleteButton.ControlPermissions.ApplyPermissionType()
        .AddProductButton.ControlPermissions.ApplyPermissionType()
        .AddCopyProductButton.ControlPermissions.ApplyPermissionType()
        .CalcAvgCostButton.ControlPermissions.ApplyPermissionType()
        .Main_ViewProductPriceRetailButton.ControlPermissions.ApplyPermissionType()
        .Main_ViewProductPriceTradeButton.ControlPermissions.ApplyPermissionType()
        .Main_ViewProductPriceBondedButton.ControlPermissions.ApplyPermissionType()
        .Main_ViewSupplierPriceButton.ControlPermissions.ApplyPermissionType()
        .Main_EditProductPrice_RetailButton.ControlPermissions.ApplyPermissionType()
        .Main_EditProductPrice_TradeButton.ControlPermissions.ApplyPermissionType()
        .Main_EditProductPrice_BondedButton.ControlPermissions.ApplyPermissionType()
        .Main_EditSupplierPriceButton.ControlPermissions.ApplyPermissionType()
        .Main_ViewClientPriceButton.ControlPermissions.ApplyPermissionType()
        .ProductNotes_EditProducerButton.ControlPermissions.ApplyPermissionType()
        .AdditionalDetails_OpenButton.ControlPermissions.ApplyPermissionType()
        ' Each tab's permission is applied just before its own save button; the two stock tabs at
        ' the end have no save button in this list.
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .ProductNotesTab.ControlPermissions.ApplyPermissionType()
        .ProductNotesSaveButton.ControlPermissions.ApplyPermissionType()
        .AdditionalDetailsTab.ControlPermissions.ApplyPermissionType()
        .AdditionalDetailsSaveButton.ControlPermissions.ApplyPermissionType()
        .Movement_LocationStockTab.ControlPermissions.ApplyPermissionType()
        .ProductItemCostTab.ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()

      ' Drawing is suspended and events are suppressed while every cached combo item and grid is
      ' cleared, so these resets do not fire change handlers. Events are re-enabled before Refresh
      ' reloads the data.
      Fields.Tabs.SuspendDrawing()
      IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing

      SCREENDATA.ColourIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ProducerIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ProductTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.RegionIDComboBox_CACHEITEM = Nothing
      SCREENDATA.VATTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ProductCategoryIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM = Nothing
      ' For each grid, the row cache item and any column lookup cache are cleared before the grid
      ' itself is emptied.
      ProductTagItemGrid_DATA.CacheItem = Nothing
      ProductTagItemGrid_DATA.ProductTagID_CACHEITEM = Nothing
      Fields.ProductTagItemGrid.Clear()
      ProductVarietyGrid_DATA.CacheItem = Nothing
      ProductVarietyGrid_DATA.VarietyID_CACHEITEM = Nothing
      Fields.ProductVarietyGrid.Clear()
      Movement_LocationStockGrid_DATA.CacheItem = Nothing
      Fields.Movement_LocationStockGrid.Clear()
      ProductItemCostGrid_DATA.CacheItem = Nothing
      Fields.ProductItemCostGrid.Clear()
      IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, which forces a full control reload.
      ' SetControlInitialValues comes after Refresh, so it sees the freshly loaded values.
      Refresh()
      DataBinder.SetControlInitialValues()

      ' Even though the Refresh() method may have already been called, we
      ' need the IsInitialised value to be set to True at this stage to
      ' ensure further calls to the Refresh() method (if any) perform a full
      ' refresh.

      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()

      Try
        Fields.Tabs.SuspendDrawing()
        ' Controls are reloaded unless all three conditions hold: the screen is initialised, the
        ' binder is not dirty, and SCREENDATA is valid. For example, IsInitialised True, IsDirty
        ' False and IsValid True skip the reload, while IsDirty True, IsValid False, or a call
        ' before ShowScreen finishes each trigger RefreshControls.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
        ' Set before the tab switch, whose grid refreshes check it.
        IsContentShowing = True
        ' The ProductNotes tab is forced only on the first, uninitialised refresh, and only when
        ' the spawn parameters ask for it; later refreshes leave the user's chosen tab alone.
        If Not IsInitialised AndAlso SpawnParameters.IsProductNotesTab Then
          Fields.Tabs.SelectTab("ProductNotes")
        End If
        ' Dispatches on the selected tab's name string. Main and AdditionalDetails only refresh
        ' permissions, ProductNotes reloads its grids and then its permissions, and the two stock
        ' tabs only reload grids. A tab name not listed here gets neither.
        Select Case Fields.Tabs.SelectedTab
          Case "Main"
            _businessLogic.Main_RefreshControlPermissions()
          Case "ProductNotes"
            If IsContentShowing Then _businessLogic.RefreshGrids_ProductNotesTab()
            _businessLogic.ProductNotes_RefreshControlPermissions()
          Case "AdditionalDetails"
            _businessLogic.AdditionalDetails_RefreshControlPermissions()
          Case "Movement_LocationStock"
            If IsContentShowing Then _businessLogic.RefreshGrids_Movement_LocationStockTab()
          Case "ProductItemCost"
            If IsContentShowing Then _businessLogic.RefreshGrids_ProductItemCostTab()
        End Select
        ' After the tab work, the header subtitle, screen state, focus, tab counts and,
        ' optionally, the main menu items are refreshed in that order, and drawing resumes last.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
        _businessLogic.RefreshState()
        SelectInitialControl()
        _businessLogic.ApplyTabCount()

        ' RENNONOR.IsRefreshMenuCount decides whether the main form's menu items are refreshed on
        ' every Refresh.
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Fields.Tabs.ResumeDrawing()
      Catch ex As ScreenDataException
        ' Same error mapping as Initialise: screen data errors keep their own details, and any
        ' other exception is wrapped as ErrorType.Exception.
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType.Exception,
                         Nothing, ex, Nothing, Nothing)
      Finally
        ' On abort, the dirty flag is cleared and the Main tab permissions are reapplied before
        ' the main form is told of the critical error.
        If IsAbortAndClose Then
          DataBinder.IsDirty = False
          BusinessLogic.Main_RefreshControlPermissions()
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      ' Returns the layout panel built by the view, so it depends on Initialise having created
      ' _view.
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      ' Key handling is delegated entirely to the business logic.
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' The Nothing checks mean tab navigation does nothing when it is called before Initialise
      ' has created Fields.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      ' Mirrors SelectNext with the same guards, moving to the previous tab.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Uses the base class's InitialControl when one is set, giving it focus and then selection;
    ''' otherwise focus goes to a tab stop in the content panel through SelectFirstControl.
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
    ''' Moves focus from currentControl to the next or previous tab stop inside the content panel,
    ''' descending into nested containers and wrapping at either end.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward,
                             tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the panel itself, the search moves forward through its tab stops, nested
      ' ones included, and wraps if needed.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' When the control that receives focus is a NonMaskedTextBox, its text selection is reset
      ' after focusing.
      If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class


End Namespace

#End Region
