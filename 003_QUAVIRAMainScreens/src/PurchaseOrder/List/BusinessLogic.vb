Option Explicit On

Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrder.List
  ''' <summary>
  ''' Screen logic for the purchase order list: filter-panel handlers, grid row buttons, the Excel
  ''' export, and the purchase-order-number super filter that blanks and locks every other filter
  ''' while a number is entered. All values are read from and written to the Fields of the
  ''' Configuration passed to the constructor.
  ''' </summary>
  Public Class BusinessLogic

#Region "Declarations"

#Region "Variable"

    ''' <summary>
    ''' Set once by the constructor. Every member dereferences it without a check, so it must not be
    ''' Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only RefreshState assigns this. It is recomputed from the grid cache on each call.
    ''' </summary>
    Private _currentState As [State]
    ''' <summary>
    ''' True from the first non-empty purchase order number until the number is emptied again or
    ''' ResetSuperFilterValues runs. It stops the snapshot below from being taken a second time
    ''' while the number is still being typed.
    ''' </summary>
    Private _isPurchaseOrderNoSuperFilterActive As Boolean

    ''' <remarks>
    ''' Typed values needed to perform SuperFilterLock
    ''' </remarks>
    Private _DeliveryLocationIDLockValue As Integer?
    ''' <summary>
    ''' Together with the field above, these hold each other filter's value at the moment the super
    ''' filter locks. They are written back into the controls when the purchase order number is
    ''' emptied.
    ''' </summary>
    Private _SupplierIDLockValue As Integer?
    Private _CurrencyIDLockValue As Integer?
    Private _PurchaseByUIDLockValue As Integer?
    Private _FilterStockTypeIDLockValue As Integer?
    Private _FilterOrderStatusIDLockValue As Integer?
    ''' <summary>
    ''' Not nullable, so a reset stores False and a restore unchecks the box.
    ''' </summary>
    Private _IsDeliveryCheckInLockValue As Boolean
    Private _RelatedPurchaseOrderNoLockValue As Integer?
    Private _RelatedPurchaseOrderLineIDLockValue As Integer?
    Private _RelatedSalesOrderNoLockValue As Integer?
    Private _OrderFromDateLockValue As Date?
    Private _OrderToDateLockValue As Date?
    Private _DeliveryFromDateLockValue As Date?
    Private _DeliveryToDateLockValue As Date?

#End Region

#Region "Property"

    ''' <summary>
    ''' Holds whatever the last RefreshState computed. Before the first call it is the default of
    ''' State.
    ''' </summary>
    Friend ReadOnly Property CurrentState As [State]
      Get
        Return _currentState
      End Get
    End Property

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Stores the configuration every handler works through. Nothing is read from it here.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Opens the purchase order editor as a dialog, with the current user as buyer and the supplier
    ''' ID currently in the filter (Nothing when none is chosen). The details screen opens only when
    ''' the dialog is not cancelled and returns a PurchaseOrderID.
    ''' </summary>
    Public Sub ADDPURCHASEORDERBUTTON_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim s As ScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrder.Editor.Configuration), _
          New QUAVIRA.Main.Screens.PurchaseOrder.Editor.SpawnParameters() With { _
          .PurchaseByUID = WFSV.CurrentUser.UserID _
          , .SupplierID = _cfg.Fields.SupplierID _
          })
        ' The cast runs before the result is checked, so the dialog must return editor Fields even
        ' when cancelled.
        Dim editorFields As QUAVIRA.Main.Screens.PurchaseOrder.Editor.Fields = CType(s.Fields, QUAVIRA.Main.Screens.PurchaseOrder.Editor.Fields)

        If s.Result <> DialogResult.Cancel AndAlso Not editorFields.PurchaseOrderID Is Nothing Then
          MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.PurchaseOrder.Details.Configuration), _
          New QUAVIRA.Main.Screens.PurchaseOrder.Details.SpawnParameters() With {.PurchaseOrderID = editorFields.PurchaseOrderID})
        End If
      End With
    End Sub


    ''' <summary>
    ''' Exports using the values in the filter controls at click time. Supplier and related line are
    ''' passed by their ID fields, not by the selector text.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Try
          ' The arguments are positional and must stay in the order the report constructor takes
          ' them. IsChecked must hold a value, because .Value on an empty Boolean? throws, and
          ' that lands in the general handler below.
          Dim rh As New ReportHelper( _
            New QUAVIRA.Common.Reports.PurchaseOrder.Excel.Report( _
            .PurchaseOrderNoFilterTextBox.Value, _
          .DeliveryLocationIDFilterComboBox.SelectedValue, _
          .SupplierID, _
          .CurrencyIDFilterComboBox.SelectedValue, _
          .PurchaseByUIDFilterComboBox.SelectedValue, _
          .FilterStockTypeIDFilterComboBox.SelectedValue, _
          .FilterOrderStatusIDFilterComboBox.SelectedValue, _
          .IsDeliveryCheckInFilterCheckBox.IsChecked.Value, _
          .RelatedPurchaseOrderNoFilterTextBox.Value, _
          .RelatedPurchaseOrderLineID, _
          .RelatedSalesOrderNoFilterTextBox.Value, _
          .OrderFromDateFilterDatePicker.Value, _
          .OrderToDateFilterDatePicker.Value, _
          .DeliveryFromDateFilterDatePicker.Value, _
          .DeliveryToDateFilterDatePicker.Value _
          ) _
          )
          ' OpenAsExcel reports failure through its return value and ErrorMessage rather than by
          ' throwing.
          If Not rh.OpenAsExcel() Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(rh.ErrorMessage)
          End If
        Catch rex As CacheItemException
          ' A cache item error is logged and its user message is shown.
          MainForm.LogCustomMethodException( _
            rex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrder\PurchaseOrder.List\BusinessLogic.vb", _
            "ExportReportButton_Click")
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(rex.UserErrorMessage)
          Return
        Catch ex As Exception
          ' Any other error is logged and its message is shown to the user.
          MainForm.LogCustomMethodException( _
            ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrder\PurchaseOrder.List\BusinessLogic.vb", _
            "ExportReportButton_Click")
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
          Return
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the filter panel. F11, Alt+C, F4, Alt+F and Alt+L all return early. A
    ''' Return inside the Try still runs the Finally but leaves the Sub, so those keys never reach
    ''' CustomMethods.KeyDown. Every other key falls through to it.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        Try
          With _cfg
            ' F11 and Alt+C do nothing here. The early Return also keeps them from
            ' CustomMethods.KeyDown.
            If e.KeyCode = Keys.F11 Then
              Return
            End If
            ' '=' binds tighter than And, so this reads as Alt held and the key is C.
            If e.Alt And e.KeyCode = Keys.C Then
              Return
            End If

            If e.KeyCode = Keys.F4 Then
              ' A width of 0 means the filter panel is collapsed. F4 therefore highlights
              ' whichever of expand or collapse applies; it does not press it.
              If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                _cfg.Fields.FilterPanelExpandButton.Highlight()
              Else
                _cfg.Fields.FilterPanelCollapseButton.Highlight()
              End If
              Return
            End If
            If e.Alt And e.KeyCode = Keys.F Then
              ' Acts only when the button's current permission is Enabled, the same as a mouse
              ' click. Selecting the button first moves focus off the current filter, so that
              ' filter's Leave range check can run before filtering.
              If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                .Fields.FilterPanelFilterButton.Select()
                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
              End If
              Return
            End If
            If e.Alt And e.KeyCode = Keys.L Then
              ' Same guard and focus move as Alt+F, for the Clear button on Alt+L.
              If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                .Fields.FilterPanelClearButton.Select()
                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
              End If
              Return
            End If

          End With
        Catch sde As ScreenDataException
          ' A ScreenDataException carries its own error type and messages. Any other exception is
          ' reported with the fixed type 19 and the exception itself.
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        ' The Finally runs on every path, including the early Returns, and passes the screen to
        ' ScreenCriticalError whenever the abort flag is set.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
      Try
        ' Reached even after an abort was flagged above. Failures here are logged but do not abort
        ' the screen.
        _cfg.CustomMethods.KeyDown(e)
      Catch ex As Exception
        MainForm.LogCustomMethodException( _
          ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrder\PurchaseOrder.List\BusinessLogic.vb", _
          "KeyDown")
      End Try
    End Sub

    ''' <summary>
    ''' Initialises the grid the first time the tab is shown. The data is then reloaded unless all
    ''' three hold: the screen is initialised, the grid is not dirty, and Grid_DATA is valid. For
    ''' example, an initialised, clean grid with valid data is left as is; if any one of the three
    ''' fails, the grid reloads.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If

      If Not ( _
       _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty _
        ) OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        ' Raised to Enabled only when a reload happens. This method never lowers it.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If
    End Sub

    ''' <summary>
    ''' Handles the per-row buttons by name. Names not listed are ignored, and a row without a
    ''' PurchaseOrderID is skipped.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields

        Select Case buttonName
          ' The guard checks PurchaseOrderID, but the analysis screen is opened by
          ' PurchaseOrderNo.
          Case "GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON"
            If row.Value(Fields.Grid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.PurchaseOrderLine_Analysis.List.Configuration), _
            New QUAVIRA.Main.Screens.PurchaseOrderLine_Analysis.List.SpawnParameters() With {.PurchaseOrderNo = CType(row.Value(Fields.Grid_Columns.PurchaseOrderNo), Integer?)})
          Case "GRID_EDITPURCHASEORDERBUTTON"
            If row.Value(Fields.Grid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.PurchaseOrder.Details.Configuration), _
              New QUAVIRA.Main.Screens.PurchaseOrder.Details.SpawnParameters() With {.PurchaseOrderID = CType(row.Value(Fields.Grid_Columns.PurchaseOrderID), Integer?)})
        End Select
      End With

    End Sub

    ''' <summary>
    ''' Double-click opens the editor only when the edit button would be usable. That means Enabled,
    ''' or ReadOnly when the button is neither a data action nor modal. Any other permission makes
    ''' the double-click do nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

      With _cfg.Fields

        If Fields.Grid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
          OrElse (Fields.Grid_Columns.EditPurchaseOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
          AndAlso Not Fields.Grid_Columns.EditPurchaseOrderButton.IsDataAction _
          AndAlso Not Fields.Grid_Columns.EditPurchaseOrderButton.ControlPermissions.IsModal _
                ) Then
          Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERBUTTON", row)
        End If

      End With

    End Sub

    ''' <summary>
    ''' Applies the filters. Both date ranges are checked first. All errors are shown together, and
    ''' nothing is applied if any check fails.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim validErrors As New List(Of String)

        ' Comparing two Date? values gives Nothing when either is empty, and If treats Nothing as
        ' False, so an open-ended range passes. For example, From set with To empty gives no
        ' error. Equal dates also pass.
        If .OrderFromDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.Value = True Then
          validErrors.Add("'Order Date From' cannot be after 'Order Date To'")
        End If
        If .DeliveryFromDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.Value = True Then
          validErrors.Add("'Delivery Date From' cannot be after 'Delivery Date To'")
        End If


        ' Errors are shown one per line. The steps below must stay in order: the cache must be
        ' empty for Refresh to reload, and the flag must be set before Refresh so DataBinder sees
        ' it.
        If validErrors.Count > 0 Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, validErrors.ToArray))
          Return
        End If

        ' Before changing filters, clear the Grid cache so it reloads the data
        Grid_DATA.CacheItem = Nothing

        ' Set marker field to know ApplyFilter in DataBinder
        _cfg.IsFilterButtonClicked = True

        ' Refresh entire Screen
        _cfg.Refresh()

      End With
    End Sub


    ''' <summary>
    ''' Resets every filter to its default, drops the grid cache, and refreshes the screen with
    ''' IsFilterButtonClicked False.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields

        ' Before changing filters, clear the Grid cache so it reloads the data
        Grid_DATA.CacheItem = Nothing

        ' Clear all Filter values
        _cfg.SpawnParameters = New SpawnParameters
        ' This runs before the purchase order number is emptied. If emptying the number raises its
        ' TextChanged handler, the restore branch then writes back Nothing, not the values saved
        ' at lock time, and the assignments below set the defaults.
        ResetSuperFilterValues()

        .PurchaseOrderNoFilterTextBox.Value = Nothing

        .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
        ' The ID is what filters and exports. The selector only shows text, so both are cleared.
        .SupplierID = Nothing
        .SupplierIDFilterSelector.Value = Nothing
        .CurrencyIDFilterComboBox.SelectedValue = Nothing
        .PurchaseByUIDFilterComboBox.SelectedValue = Nothing
        .FilterStockTypeIDFilterComboBox.SelectedValue = Nothing
        ' Cleared to -1 rather than Nothing, unlike the other combo boxes.
        .FilterOrderStatusIDFilterComboBox.SelectedValue = -1
        .IsDeliveryCheckInFilterCheckBox.IsChecked = False
        .RelatedPurchaseOrderNoFilterTextBox.Value = Nothing
        .RelatedPurchaseOrderLineID = Nothing
        .RelatedPurchaseOrderLineIDFilterSelector.Value = Nothing
        .RelatedSalesOrderNoFilterTextBox.Value = Nothing
        ' The default order range is the seven days up to the system date. For example, a system
        ' date of the 15th gives the 8th to the 15th. When SysDate is Nothing, both pickers are
        ' left empty.
        .OrderFromDateFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-7)
        .OrderToDateFilterDatePicker.Value = RENNONOR.SysDate

        .DeliveryFromDateFilterDatePicker.Value = Nothing
        .DeliveryToDateFilterDatePicker.Value = Nothing
        ' Set marker field to know ApplyFilter in DataBinder
        _cfg.IsFilterButtonClicked = False

        ' Refresh entire Screen
        _cfg.Refresh()

      End With
    End Sub


    ''' <summary>
    ''' Collapses the filter panel, then moves focus into the content panel starting from its first
    ''' child. The content panel must exist, be a TableLayoutPanel and hold at least one control;
    ''' otherwise the cast or Controls(0) throws.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(DirectCast(CType(_cfg.ScreenWindow _
         , BaseScreenWindow).ScreenPanel.FindPanelById( _
         CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), _
         True)
    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Opens the supplier selector with no preselection. On a non-cancel result, the ID drives the
    ''' filter and the name fills the selector text.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim s As ScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Supplier.Selector.Configuration), _
          New QUAVIRA.Main.Screens.Supplier.Selector.SpawnParameters() With { _
          .SupplierID = Nothing _
          })

        If s.Result <> DialogResult.Cancel Then
          .SupplierID = CType(s.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierID

          .SupplierIDFilterSelector.Value = CType(s.Fields, QUAVIRA.Main.Screens.Supplier.Selector.Fields).SupplierName

        End If
      End With

    End Sub

    ''' <summary>
    ''' Opens the purchase order line selector with no preselection. On a non-cancel result, the ID
    ''' drives the filter and the line number text is shown.
    ''' </summary>
    Public Sub RelatedPurchaseOrderLineIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim s As ScreenResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrderLine.Selector.Configuration), _
          New QUAVIRA.Main.Screens.PurchaseOrderLine.Selector.SpawnParameters() With { _
          .PurchaseOrderLineID = Nothing _
          })

        If s.Result <> DialogResult.Cancel Then
          .RelatedPurchaseOrderLineID = CType(s.Fields, QUAVIRA.Main.Screens.PurchaseOrderLine.Selector.Fields).PurchaseOrderLineID

          .RelatedPurchaseOrderLineIDFilterSelector.Value = CType(s.Fields, QUAVIRA.Main.Screens.PurchaseOrderLine.Selector.Fields).PurchaseOrderLineNoText

        End If
      End With

    End Sub

    ''' <summary>
    ''' Super filter for the purchase order number. While a number is entered, every other filter is
    ''' saved, blanked and locked, so the search is by number alone. Emptying the number writes the
    ''' saved values back and unlocks the filters.
    ''' </summary>
    Public Sub PurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try
        Try
          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Filters_IsValid above is read before this branch changes the other filters. The
            ' restore runs on every empty value, not only after a lock, and writes back whatever
            ' the lock fields hold at that moment. After ResetSuperFilterValues, that is Nothing,
            ' or False for the check box.
            If .PurchaseOrderNoFilterTextBox.Value Is Nothing Then
              _isPurchaseOrderNoSuperFilterActive = False

              ' Any of the textboxes changing back to null should set the editable state of the other fields back to whatever they were before any SuperFilter Lock
              .DeliveryLocationIDFilterComboBox.SelectedValue = _DeliveryLocationIDLockValue
              ' Supplier and related line are restored by ID only. Their display text is rebuilt
              ' by the SetDisplayValue calls after this If.
              .SupplierID = _SupplierIDLockValue
              .CurrencyIDFilterComboBox.SelectedValue = _CurrencyIDLockValue
              .PurchaseByUIDFilterComboBox.SelectedValue = _PurchaseByUIDLockValue
              .FilterStockTypeIDFilterComboBox.SelectedValue = _FilterStockTypeIDLockValue
              .FilterOrderStatusIDFilterComboBox.SelectedValue = _FilterOrderStatusIDLockValue
              .IsDeliveryCheckInFilterCheckBox.IsChecked = _IsDeliveryCheckInLockValue
              .RelatedPurchaseOrderNoFilterTextBox.Value = _RelatedPurchaseOrderNoLockValue
              .RelatedPurchaseOrderLineID = _RelatedPurchaseOrderLineIDLockValue
              .RelatedSalesOrderNoFilterTextBox.Value = _RelatedSalesOrderNoLockValue
              .OrderFromDateFilterDatePicker.Value = _OrderFromDateLockValue
              .OrderToDateFilterDatePicker.Value = _OrderToDateLockValue
              .DeliveryFromDateFilterDatePicker.Value = _DeliveryFromDateLockValue
              .DeliveryToDateFilterDatePicker.Value = _DeliveryToDateLockValue

              ' Only the SuperFilterLock level is changed. The other permission levels on these
              ' controls are left as they are.
              .DeliveryLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .CurrencyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .PurchaseByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .FilterStockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .IsDeliveryCheckInFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .RelatedPurchaseOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .RelatedPurchaseOrderLineIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .RelatedPurchaseOrderLineIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .RelatedSalesOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
              .DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
            Else
              ' The flag makes the snapshot happen once per lock. For example, typing 1 then 2
              ' raises two changes. On the second, the other filters are already blank, and saving
              ' again would overwrite the snapshot with those blanks.
              If Not _isPurchaseOrderNoSuperFilterActive Then

                ' If the 'Purchase Order Number' has changed to a value then reset the editable state of the other fields so they cannot be edited
                _isPurchaseOrderNoSuperFilterActive = True
                _DeliveryLocationIDLockValue = .DeliveryLocationIDFilterComboBox.SelectedValue
                _SupplierIDLockValue = .SupplierID
                _CurrencyIDLockValue = .CurrencyIDFilterComboBox.SelectedValue
                _PurchaseByUIDLockValue = .PurchaseByUIDFilterComboBox.SelectedValue
                _FilterStockTypeIDLockValue = .FilterStockTypeIDFilterComboBox.SelectedValue
                _FilterOrderStatusIDLockValue = .FilterOrderStatusIDFilterComboBox.SelectedValue
                ' CType to Boolean requires IsChecked to hold a value.
                _IsDeliveryCheckInLockValue = CType(.IsDeliveryCheckInFilterCheckBox.IsChecked, Boolean)
                _RelatedPurchaseOrderNoLockValue = .RelatedPurchaseOrderNoFilterTextBox.Value
                _RelatedPurchaseOrderLineIDLockValue = .RelatedPurchaseOrderLineID
                _RelatedSalesOrderNoLockValue = .RelatedSalesOrderNoFilterTextBox.Value
                _OrderFromDateLockValue = .OrderFromDateFilterDatePicker.Value
                _OrderToDateLockValue = .OrderToDateFilterDatePicker.Value
                _DeliveryFromDateLockValue = .DeliveryFromDateFilterDatePicker.Value
                _DeliveryToDateLockValue = .DeliveryToDateFilterDatePicker.Value

                ' In each of the filters set the filter values to the default values
                .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .CurrencyIDFilterComboBox.SelectedValue = Nothing
                .PurchaseByUIDFilterComboBox.SelectedValue = Nothing
                .FilterStockTypeIDFilterComboBox.SelectedValue = Nothing
                .FilterOrderStatusIDFilterComboBox.SelectedValue = Nothing
                .IsDeliveryCheckInFilterCheckBox.IsChecked = False
                .RelatedPurchaseOrderNoFilterTextBox.Value = Nothing
                .RelatedPurchaseOrderLineID = Nothing
                .RelatedSalesOrderNoFilterTextBox.Value = Nothing
                .OrderFromDateFilterDatePicker.Value = Nothing
                .OrderToDateFilterDatePicker.Value = Nothing
                .DeliveryFromDateFilterDatePicker.Value = Nothing
                .DeliveryToDateFilterDatePicker.Value = Nothing

                ' Set the editable state of the other filter fields to not editable
                .DeliveryLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                ' The selector buttons are Disabled rather than ReadOnly, so their dialogs cannot
                ' change a locked supplier or line.
                .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disabled
                .CurrencyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .PurchaseByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .FilterStockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .IsDeliveryCheckInFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .RelatedPurchaseOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .RelatedPurchaseOrderLineIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .RelatedPurchaseOrderLineIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disabled
                .RelatedSalesOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                .DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
              End If
            End If

            ' Rebuilds the selector text from SupplierID and RelatedPurchaseOrderLineID, which the
            ' branches above set without touching the text. Runs on every change, locked or not.
            _cfg.DataBinder.SupplierIDFilterSelector_SetDisplayValue()
            _cfg.DataBinder.RelatedPurchaseOrderLineIDFilterSelector_SetDisplayValue()


            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' The filter-change sequence shared by every filter except the purchase order number. It sets
    ''' whether Filter can be pressed, drops the grid cache, and once initialised clears
    ''' IsFilterButtonClicked and hides the content panel. It then calls RefreshState, so the export
    ''' button follows the now-empty cache. During initialisation, the flag and panel are left
    ''' alone.
    ''' </summary>
    Public Sub DeliveryLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        ' Checked on every exit, even when this handler set nothing, so an abort flagged elsewhere
        ' also closes the screen here.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, run when the supplier selector
    ''' text changes.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the currency filter.
    ''' </summary>
    Public Sub CurrencyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the buyer filter.
    ''' </summary>
    Public Sub PurchaseByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the stock type filter.
    ''' </summary>
    Public Sub FilterStockTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the order status filter.
    ''' </summary>
    Public Sub FilterOrderStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, run when the delivery check-in
    ''' box toggles.
    ''' </summary>
    Public Sub IsDeliveryCheckInFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the related purchase order
    ''' number.
    ''' </summary>
    Public Sub RelatedPurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, run when the related line
    ''' selector text changes.
    ''' </summary>
    Public Sub RelatedPurchaseOrderLineIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the related sales order
    ''' number.
    ''' </summary>
    Public Sub RelatedSalesOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the order-from date.
    ''' </summary>
    Public Sub OrderFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the order-to date.
    ''' </summary>
    Public Sub OrderToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the delivery-from date.
    ''' </summary>
    Public Sub DeliveryFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub


    ''' <summary>
    ''' Same filter-change sequence as the delivery location handler, for the delivery-to date.
    ''' </summary>
    Public Sub DeliveryToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try
        Try

          With _cfg.Fields
            ' The filter button will be disabled if no filter option is selected or valid
            If _cfg.DataBinder.Filters_IsValid = True Then
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
              .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Before changing filters, clear the Grid cache so it reloads the data
            Grid_DATA.CacheItem = Nothing

            ' If Screen is not initialising then collapse FilterPanel
            If _cfg.IsInitialised Then
              ' Set marker field to know the FilterButton wasn't pressed in DataBinder
              ' If the Filter button was pressed then leave the IsFilterButtonClicked value unchanged;
              ' otherwise it is set back to false if data has already been viewed (ie.IsInitialised) but data
              ' is being still being refreshed due to a SuperFilter value change
              _cfg.IsFilterButtonClicked = False

              ' Collapse the FilterPanel if its expanded
              _cfg.SetContentPanelVisibility(False)
            End If

            ' Update the dependent permissions
            RefreshState()

          End With
        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)
        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Range check on leaving the box. A number below MinValue or above MaxValue is reported and
    ''' the box is emptied. The minimum test runs first, and emptying the value makes the maximum
    ''' test skip. The # picture prints the bound as a whole number with no separators; for example,
    ''' 99999 prints as 99999.
    ''' </summary>
    Public Sub PurchaseOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso _
        .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Purchase No' cannot be less than {0:#################}", _
                      .PurchaseOrderNoFilterTextBox.MinValue))
          .PurchaseOrderNoFilterTextBox.Value = Nothing
        End If

        If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso _
        .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Purchase No' cannot be greater than {0:#################}", _
                      .PurchaseOrderNoFilterTextBox.MaxValue))
          .PurchaseOrderNoFilterTextBox.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same range check as the purchase order number, for the related purchase order number.
    ''' </summary>
    Public Sub RelatedPurchaseOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .RelatedPurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso _
        .RelatedPurchaseOrderNoFilterTextBox.Value < .RelatedPurchaseOrderNoFilterTextBox.MinValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Delivery for PO No' cannot be less than {0:#################}", _
                      .RelatedPurchaseOrderNoFilterTextBox.MinValue))
          .RelatedPurchaseOrderNoFilterTextBox.Value = Nothing
        End If

        If .RelatedPurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso _
        .RelatedPurchaseOrderNoFilterTextBox.Value > .RelatedPurchaseOrderNoFilterTextBox.MaxValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Delivery for PO No' cannot be greater than {0:#################}", _
                      .RelatedPurchaseOrderNoFilterTextBox.MaxValue))
          .RelatedPurchaseOrderNoFilterTextBox.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same range check as the purchase order number, for the related sales order number.
    ''' </summary>
    Public Sub RelatedSalesOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .RelatedSalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso _
        .RelatedSalesOrderNoFilterTextBox.Value < .RelatedSalesOrderNoFilterTextBox.MinValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Related SO No' cannot be less than {0:#################}", _
                      .RelatedSalesOrderNoFilterTextBox.MinValue))
          .RelatedSalesOrderNoFilterTextBox.Value = Nothing
        End If

        If .RelatedSalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso _
        .RelatedSalesOrderNoFilterTextBox.Value > .RelatedSalesOrderNoFilterTextBox.MaxValue Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Related SO No' cannot be greater than {0:#################}", _
                      .RelatedSalesOrderNoFilterTextBox.MaxValue))
          .RelatedSalesOrderNoFilterTextBox.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Range check on leaving the picker. Out-of-range dates are reported and cleared, and an empty
    ''' picker is left alone. In dd/MM/yyyy the day comes first, and the / is replaced by the
    ''' current culture's date separator.
    ''' </summary>
    Public Sub OrderFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .OrderFromDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.OrderFromDateFilterDatePicker.Value) < .OrderFromDateFilterDatePicker.MinValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Order Date From' cannot be before {0:dd/MM/yyyy}", _
                      .OrderFromDateFilterDatePicker.MinValue))
          .OrderFromDateFilterDatePicker.Value = Nothing
        End If

        If .OrderFromDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.OrderFromDateFilterDatePicker.Value) > .OrderFromDateFilterDatePicker.MaxValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Order Date From' cannot be after {0:dd/MM/yyyy}", _
                      .OrderFromDateFilterDatePicker.MaxValue))
          .OrderFromDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same date range check as the order-from date, for the order-to date.
    ''' </summary>
    Public Sub OrderToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .OrderToDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.OrderToDateFilterDatePicker.Value) < .OrderToDateFilterDatePicker.MinValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Order Date To' cannot be before {0:dd/MM/yyyy}", _
                      .OrderToDateFilterDatePicker.MinValue))
          .OrderToDateFilterDatePicker.Value = Nothing
        End If

        If .OrderToDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.OrderToDateFilterDatePicker.Value) > .OrderToDateFilterDatePicker.MaxValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Order Date To' cannot be after {0:dd/MM/yyyy}", _
                      .OrderToDateFilterDatePicker.MaxValue))
          .OrderToDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same date range check as the order-from date, for the delivery-from date.
    ''' </summary>
    Public Sub DeliveryFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.DeliveryFromDateFilterDatePicker.Value) < .DeliveryFromDateFilterDatePicker.MinValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Delivery Date From' cannot be before {0:dd/MM/yyyy}", _
                      .DeliveryFromDateFilterDatePicker.MinValue))
          .DeliveryFromDateFilterDatePicker.Value = Nothing
        End If

        If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.DeliveryFromDateFilterDatePicker.Value) > .DeliveryFromDateFilterDatePicker.MaxValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Delivery Date From' cannot be after {0:dd/MM/yyyy}", _
                      .DeliveryFromDateFilterDatePicker.MaxValue))
          .DeliveryFromDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub
    ''' <summary>
    ''' Same date range check as the order-from date, for the delivery-to date.
    ''' </summary>
    Public Sub DeliveryToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .DeliveryToDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.DeliveryToDateFilterDatePicker.Value) < .DeliveryToDateFilterDatePicker.MinValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Delivery Date To' cannot be before {0:dd/MM/yyyy}", _
                      .DeliveryToDateFilterDatePicker.MinValue))
          .DeliveryToDateFilterDatePicker.Value = Nothing
        End If

        If .DeliveryToDateFilterDatePicker.Value IsNot Nothing _
           AndAlso CDate(.DeliveryToDateFilterDatePicker.Value) > .DeliveryToDateFilterDatePicker.MaxValue _
           Then
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK( _
              String.Format("'Delivery Date To' cannot be after {0:dd/MM/yyyy}", _
                      .DeliveryToDateFilterDatePicker.MaxValue))
          .DeliveryToDateFilterDatePicker.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Forgets the super filter snapshot and unlocks every filter. Control values are not touched;
    ''' callers set them afterwards.
    ''' </summary>
    Friend Sub ResetSuperFilterValues()

      With _cfg.Fields
        _isPurchaseOrderNoSuperFilterActive = False
        _DeliveryLocationIDLockValue = Nothing
        _SupplierIDLockValue = Nothing
        _CurrencyIDLockValue = Nothing
        _PurchaseByUIDLockValue = Nothing
        _FilterStockTypeIDLockValue = Nothing
        _FilterOrderStatusIDLockValue = Nothing
        ' Assigning Nothing to a Boolean stores False.
        _IsDeliveryCheckInLockValue = Nothing
        _RelatedPurchaseOrderNoLockValue = Nothing
        _RelatedPurchaseOrderLineIDLockValue = Nothing
        _RelatedSalesOrderNoLockValue = Nothing
        _OrderFromDateLockValue = Nothing
        _OrderToDateLockValue = Nothing
        _DeliveryFromDateLockValue = Nothing
        _DeliveryToDateLockValue = Nothing

        .DeliveryLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .CurrencyIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .PurchaseByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .FilterStockTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .FilterOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .IsDeliveryCheckInFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .RelatedPurchaseOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .RelatedPurchaseOrderLineIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .RelatedPurchaseOrderLineIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .RelatedSalesOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled
        .DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enabled

      End With
    End Sub


    ''' <summary>
    ''' The grid counts as having no data when there is no cache item or its Data is empty per
    ''' IsEmpty. Every filter handler clears the cache, so the grid reads as empty until it reloads.
    ''' RefreshState reads this flag back through HasNoGridData.
    ''' </summary>
    Protected Function GetState() As [State]
      With _cfg.Fields
        Return New [State]( _
           Grid_DATA.CacheItem Is Nothing _
           OrElse QUAVIRA.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data) _
           )
      End With

    End Function

    ' Refresh the state of any dependent objects on the Screen
    Public Sub RefreshState()

      Try
        Try
          With _cfg.Fields

            ' GetState reads the cache as it stands now, so call this after the cache has been
            ' cleared or loaded.
            _currentState = GetState()

            ' Grid permissions
            .GridTab.ControlPermissions.ResetState()

            ' Reset comes first, so a Disabled set on an earlier call does not outlast the empty
            ' grid.
            .ExportReportButton.ControlPermissions.ResetState()

            ' Export is disabled whenever the grid has no data, including right after any filter
            ' change.
            If _currentState.HasNoGridData Then
              .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            End If

            ' Apply last, after the state-level permission has been decided.
            .ExportReportButton.ControlPermissions.ApplyPermissionType()

            ' GridTab gets no state-level setting. The reset and apply only re-evaluate its
            ' permissions.
            .GridTab.ControlPermissions.ApplyPermissionType()

          End With

        Catch sde As ScreenDataException
          _cfg.SetAbortAndClose(sde.ErrorType, sde.Message, Nothing, sde.ParameterText, sde.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(19, Nothing, ex)

        End Try
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

  End Class
End Namespace
