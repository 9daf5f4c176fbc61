' Drives the purchase-order delivery check-in list screen: it handles shortcut keys, tab switches,
' filter-panel controls, grid buttons and double-clicks, and recomputes which controls are visible
' or editable. Every handler works through the shared Configuration held in _cfg, whose Fields
' expose the controls and whose Refresh, DataBinder and permission objects do the loading and
' display. Filter edits clear Grid_DATA.CacheItem, reset IsFilterButtonClicked, hide the content
' panel and call RefreshState; the Filter button checks the dates, sets IsFilterButtonClicked and
' calls Refresh. Typing a PO No acts as a super filter: the supplier and date filters are saved in
' the lock fields, blanked and locked until the PO No is cleared, when they are restored.
Imports CloudStreet.WinForms

Namespace PurchaseOrder_DeliveryCheckIn.List
Public Class BusinessLogic

#Region " Variables "

  ''' <summary>
  ''' The screen's Configuration, set once in the constructor; every handler reads controls, data
  ''' binder and screen flags from it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Last State built by GetState during RefreshState; CurrentState exposes it read-only to the
  ''' rest of the assembly.
  ''' </summary>
  Private _currentState As State
  Friend ReadOnly Property CurrentState As State
    Get
      Return Me._currentState
    End Get
  End Property

  ''' <summary>
  ''' True while a PO No is entered and the supplier and date filters are saved and locked; it makes
  ''' the save happen only on the first change from empty to a value.
  ''' </summary>
  Private _isPurchaseOrderNoSuperFilterActive As Boolean

  ''' <summary>
  ''' Supplier ID and delivery dates as they were just before a PO No was entered; written back when
  ''' the PO No is cleared and emptied by ResetSuperFilterValues.
  ''' </summary>
  Private _SupplierIDLockValue As Integer?
  
  Private _DeliveryFromDateLockValue As Date?
  
  Private _DeliveryToDateLockValue As Date?
  

#End Region

#Region " Constructors "

  Public Sub New(config As Configuration)
    Me._cfg = config
  End Sub  

#End Region

#Region "Business Events"

  ''' <summary>
  ''' Any tab switch reloads the whole screen through the configuration; nothing tab-specific
  ''' happens here.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As EventArgs)
    
    
    Me._cfg.Refresh()
  End Sub

  ''' ----------------------------------------------------------------------------------------------------
  ''' <summary>
  ''' ADDPURCHASEORDER_DELIVERYCHECKINMULTIBUTTON Business Event
  ''' </summary>
  ''' ----------------------------------------------------------------------------------------------------
  Public Sub ADDPURCHASEORDER_DELIVERYCHECKINMULTIBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
    With Me._cfg.Fields
      ' Opens the multi check-in editor as a dialog, seeded with the current supplier, location,
      ' PO No and date-range filters.
      Dim screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Main.Screens.PurchaseOrder_DeliveryCheckInMulti.Editor.Configuration), New Main.Screens.PurchaseOrder_DeliveryCheckInMulti.Editor.SpawnParameters() With {
        .DeliveryFromDate = DirectCast(Me._cfg.Fields.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value,
        .DeliveryLocationID = Me._cfg.Fields.DeliveryLocationIDFilterComboBox.SelectedValue,
        .DeliveryToDate = DirectCast(Me._cfg.Fields.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value,
        .PurchaseOrderNo = Me._cfg.Fields.PurchaseOrderNoFilterTextBox.Value,
        .SupplierID = Me._cfg.Fields.SupplierID})
      ' Reloads when the dialog was not cancelled, and also when it was cancelled but reports
      ' row-version validation; e.g. Cancel with HasRowVersionValidation True still refreshes.
      If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then Me._cfg.Refresh()
      ' A cancel sends focus back to the first filter; a cancel with row-version validation does
      ' both the refresh and this.
      If screenResult.Result = DialogResult.Cancel Then Me._cfg.SelectFirstFilter()
    End With
  End Sub

#End Region


#Region "Public Event Procedures"

  ''' <summary>
  ''' Screen-level shortcuts. F11 and Alt+C return at once and do nothing here; F4 highlights the
  ''' expand or collapse button; Alt+F and Alt+L select the Filter or Clear button and run its
  ''' handler, but only when that button currently has Edit permission. Failures go to
  ''' SetAbortAndClose, and the Finally block raises a critical screen error if an abort was
  ''' flagged.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With Me._cfg
        If e.KeyCode = Keys.F11 Then Exit Sub

        If e.Alt And e.KeyCode = Keys.C Then Exit Sub

        If e.KeyCode = Keys.F4 Then
          ' A filter-panel column width of 0 is treated as collapsed, so expand is highlighted;
          ' any other width highlights collapse.
          If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            Me._cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            Me._cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
          Exit Sub
        End If

        If e.Alt And e.KeyCode = Keys.F Then
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
            .Fields.FilterPanelFilterButton.Select()
            ' Called with Nothing arguments, which is fine because neither filter handler reads
            ' sender or e.
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

        If e.Alt And e.KeyCode = Keys.L Then
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
            .Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

      End With
    Catch ex As Common.Structures.ScreenDataException
      ' A ScreenDataException supplies its own error type, parameter text and user message; any
      ' other exception is passed whole as ErrorTypes.Exception.
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      'Post processing here...
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
    End Try
  End Sub

#End Region

#Region " Control Event Procedures "

#Region " TabControl "

  ''' <summary>
  ''' Loads the grid tab lazily: the grid is initialised on first use, and the reload is skipped
  ''' when the screen is initialised, the grid has no pending changes and Grid_DATA still reports
  ''' valid data.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
    If Not Me._cfg.Fields.Grid.IsInitialised Then
      Me._cfg.Fields.Grid.Initialise()
    End If

    If Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then Exit Sub

    Me._cfg.DataBinder.Refresh_Grid()

    ' Set only after a reload; the early exit above leaves the grid's dependency permission as it
    ' was.
    Me._cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit

  End Sub

#End Region

#Region " Grids "

#Region " Grid "

  ''' <summary>
  ''' Dispatches grid button clicks by button name; a name that matches no case does nothing. Each
  ''' branch exits first when the row has no ID in the column it needs, so empty rows open nothing.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

    With Me._cfg.Fields
      Select Case buttonName
        Case "GRID_VIEWPURCHASEORDER_DELIVERYBUTTON"
          If row.Value(.Grid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub

          ' Opens another instance of this same list screen through OpenScreen rather than
          ' OpenDialog, carrying the current filters plus the row's purchase order ID and
          ' IsDeliveryCheckInReportTab set to True.
          CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {
            .DeliveryCheckInReport_PurchaseOrderID = row.Value(Fields.Grid_Columns.PurchaseOrderID),
            .DeliveryFromDate = DirectCast(Me._cfg.Fields.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value,
            .DeliveryLocationID = Me._cfg.Fields.DeliveryLocationIDFilterComboBox.SelectedValue,
            .DeliveryToDate = DirectCast(Me._cfg.Fields.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value,
            .IsDeliveryCheckInReportTab = True,
            .PurchaseOrderNo = Me._cfg.Fields.PurchaseOrderNoFilterTextBox.Value,
            .SupplierID = Me._cfg.Fields.SupplierID}, False)
        Case "GRID_EDITPURCHASEORDER_DELIVERYCHECKINBUTTON"
          If row.Value(.Grid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub

          Dim screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Main.Screens.PurchaseOrder_DeliveryCheckIn.Editor.Configuration), New Main.Screens.PurchaseOrder_DeliveryCheckIn.Editor.SpawnParameters() With {
          .PurchaseOrderID = row.Value(Fields.Grid_Columns.PurchaseOrderID)})

          ' Same refresh rule as the add button: reload unless cancelled, or when row-version
          ' validation is reported.
          If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then Me._cfg.Refresh()
        Case "GRID_EDITPURCHASEORDERLINE_DELIVERYCHECKINBUTTON"
          If row.Value(.Grid_Columns.Child.PurchaseOrderLineID) Is Nothing Then Exit Sub

          Dim screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Main.Screens.PurchaseOrderLine_DeliveryCheckIn.Editor.Configuration), New Main.Screens.PurchaseOrderLine_DeliveryCheckIn.Editor.SpawnParameters() With {
            .PurchaseOrderLineID = row.Value(Fields.Grid_Columns.Child.PurchaseOrderLineID)})
          ' The line editor's result is not checked: the list reloads after every close, including
          ' a cancel.
          Me._cfg.Refresh()

      End Select
    End With
  End Sub

  ''' <summary>
  ''' A parent-row double-click acts as the edit button. AndAlso binds tighter than OrElse, so the
  ''' test is Edit, or View with the button neither a data action nor modal; e.g. View with IsModal
  ''' False opens the editor, View with IsModal True does not.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    With Me._cfg.Fields
      If .Grid_Columns.EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit OrElse
          .Grid_Columns.EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.View AndAlso _
          Not .Grid_Columns.EditPurchaseOrder_DeliveryCheckInButton.IsDataAction AndAlso _
          Not .Grid_Columns.EditPurchaseOrder_DeliveryCheckInButton.ControlPermissions.IsModal Then
          Me.Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDER_DELIVERYCHECKINBUTTON", row)
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same rule for child rows, checked against the line edit button and opening the purchase order
  ''' line editor.
  ''' </summary>
  Friend Sub Grid_ChildRowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
    With Me._cfg.Fields
      If .Grid_Columns.Child.EditPurchaseOrderLine_DeliveryCheckInButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit OrElse
          .Grid_Columns.Child.EditPurchaseOrderLine_DeliveryCheckInButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.View AndAlso _
          Not .Grid_Columns.Child.EditPurchaseOrderLine_DeliveryCheckInButton.IsDataAction AndAlso _
          Not .Grid_Columns.Child.EditPurchaseOrderLine_DeliveryCheckInButton.ControlPermissions.IsModal Then
          Me.Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERLINE_DELIVERYCHECKINBUTTON", row)
      End If
    End With
  End Sub

#End Region

#End Region

#Region " HeaderPanel "

  ''' <summary>
  ''' Validates the date range before loading. The comparison is on nullable dates, so when either
  ''' is empty it yields Nothing, which If treats as false; only both set with From a day or more
  ''' after To adds the error.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With Me._cfg.Fields

      Dim errorList = New List(Of String)

      Dim filterDeliveryDateFrom As Date? = DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value
      Dim filterDeliveryDateTo As Date? = DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value
      If filterDeliveryDateFrom > filterDeliveryDateTo Then
        errorList.Add("'Delivery Date From' cannot be after 'Delivery Date To'")
      End If
      
      If errorList.Count > 0 Then
        
        ' All messages appear in one box, one per line, and nothing is reloaded.
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)

        Exit Sub
      End If
      
      
      ' The cache is dropped and IsFilterButtonClicked set before Refresh, so the refresh sees
      ' both.
      Grid_DATA.CacheItem = Nothing
      
      Me._cfg.IsFilterButtonClicked = True
      
      Me._cfg.Refresh()

    End With
  End Sub

  ''' <summary>
  ''' Puts every filter back to its default and reloads with IsFilterButtonClicked False.
  ''' </summary>
  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With Me._cfg.Fields
      Grid_DATA.CacheItem = Nothing

      ' A new SpawnParameters discards the values the screen was opened with, such as a report
      ' purchase order ID passed from a grid View click.
      Me._cfg.SpawnParameters = New SpawnParameters()

      ' Super-filter state is reset before the PO No box is emptied, so if that change runs the PO
      ' No handler, its restore writes back emptied lock values and the supplier and date controls
      ' end up blank and unlocked.
      Me.ResetSuperFilterValues()

      ' The location filter returns to the fixed value 3 rather than to empty.
      .DeliveryLocationIDFilterComboBox.SelectedValue = 3
      
      ' The supplier ID and the selector's display text are held separately, so both are cleared.
      .SupplierID = Nothing
      .SupplierIDFilterSelector.Value = Nothing
      
      .PurchaseOrderNoFilterTextBox.Value = Nothing
      
      
      DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
      DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
      
      .DeliveryCheckInReport_PurchaseOrderIDFilter = Nothing
      

      Me._cfg.IsFilterButtonClicked = False
      Me._cfg.Refresh()

    End With
  End Sub

  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Collapses the filter panel, then moves focus to the first control inside the content panel
    ' so it does not stay on a hidden filter.
    Call CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)
    Me._cfg.SelectNextControl(DirectCast(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Expands the filter panel and puts focus on the first filter.
    Call CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)
    Me._cfg.SelectFirstFilter()
  End Sub

#End Region

#Region " HeaderPanel - Filter Panel "

#Region " SupplierIDFilterSelector "

  ''' <summary>
  ''' Opens the supplier selector with no preselection; any result other than Cancel stores the
  ''' chosen ID in Fields.SupplierID and shows its name in the selector. A cancel leaves the current
  ''' supplier unchanged.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
    
    With Me._cfg.Fields

      Dim screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Main.Screens.Supplier.Selector.Configuration), New Main.Screens.Supplier.Selector.SpawnParameters() With
      {
        .SupplierID = Nothing
      })
      If screenResult.Result <> DialogResult.Cancel Then
        Me._cfg.Fields.SupplierID = DirectCast(screenResult.Fields, Main.Screens.Supplier.Selector.Fields).SupplierID
        Me._cfg.Fields.SupplierIDFilterSelector.Value = DirectCast(screenResult.Fields, Main.Screens.Supplier.Selector.Fields).SupplierName
      End If
      
    End With
  End Sub

#End Region

#Region " DeliveryLocationIDFilterComboBox "

  ''' <summary>
  ''' Shared pattern for filter controls: the Filter button's modal permission follows
  ''' DataBinder.Filters_IsValid (Edit when valid, Hidden otherwise), cached grid data is dropped,
  ''' and once the screen is initialised the content panel is hidden and IsFilterButtonClicked reset
  ''' until Filter is pressed again. Changes made before initialisation leave the panel alone.
  ''' </summary>
  Public Sub DeliveryLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      

      With Me._cfg.Fields

        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
        
        Me.RefreshState()
        

      End With
    Catch ex As Common.Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      'Post processing here...
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
    End Try
  End Sub

#End Region
  
#Region " SupplierIDFilterSelector "

  ''' <summary>
  ''' Same handling as the location combo, triggered by the supplier selector's text.
  ''' </summary>
  Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      

      With Me._cfg.Fields

        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
        
        Me.RefreshState()
        

      End With
    Catch ex As Common.Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      'Post processing here...
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
    End Try
  End Sub

#End Region
  
#Region " PurchaseOrderNoFilterTextBox "

  ''' <summary>
  ''' Runs the shared filter-change handling and also switches the PO No super filter on or off.
  ''' </summary>
  Public Sub PurchaseOrderNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      

      With Me._cfg.Fields

        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If
          

        ' Empty PO No: the super filter goes off, the saved supplier and dates are written back
        ' and the four controls return to Edit. This branch also runs when nothing was saved, in
        ' which case it writes back whatever the lock fields hold, Nothing after a reset.
        If .PurchaseOrderNoFilterTextBox.Value Is Nothing Then
          
          Me._isPurchaseOrderNoSuperFilterActive = False

        
            .SupplierID = Me._SupplierIDLockValue 
        
            DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Me._DeliveryFromDateLockValue 
        
            DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Me._DeliveryToDateLockValue 
        

          
            .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            
            .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
          
            .DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
            
            .DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
          
          
        Else
          ' Only the first change from empty to a value saves the filters; later keystrokes find
          ' the flag set and skip this, so typing 1 then 12 keeps the values saved at 1 rather
          ' than the blanks set then.
          If Not Me._isPurchaseOrderNoSuperFilterActive Then
            Me._isPurchaseOrderNoSuperFilterActive = True

            
            Me._SupplierIDLockValue = .SupplierID
            
            Me._DeliveryFromDateLockValue = DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value
            
            Me._DeliveryToDateLockValue = DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value
          

            
              ' Blanks the other filters so only the PO No stays set, then locks them: selector
              ' and dates to View, the selector button Hidden.
              .SupplierID = Nothing
          
              DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
          
              DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
          

            
              .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
          
              .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Hidden
          
              .DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
          
              .DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.View
          


             
          End If
        End If

        ' Re-syncs the supplier display text with Fields.SupplierID, which either branch above may
        ' have changed.
        Me._cfg.DataBinder.SupplierIDFilterSelector_SetDisplayValue()
        
        
        Grid_DATA.CacheItem = Nothing

        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
        
        Me.RefreshState()
        

      End With
    Catch ex As Common.Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      'Post processing here...
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
    End Try
  End Sub

#End Region
  
#Region " DeliveryFromDateFilterDatePicker "

  ''' <summary>
  ''' Same handling as the location combo, triggered by the From date.
  ''' </summary>
  Public Sub DeliveryFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      

      With Me._cfg.Fields

        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
        
        Me.RefreshState()
        

      End With
    Catch ex As Common.Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      'Post processing here...
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
    End Try
  End Sub

#End Region
  
#Region " DeliveryToDateFilterDatePicker "

  ''' <summary>
  ''' Same handling as the location combo, triggered by the To date.
  ''' </summary>
  Public Sub DeliveryToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      

      With Me._cfg.Fields

        If Me._cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        If Me._cfg.IsInitialised Then
          Me._cfg.IsFilterButtonClicked = False
          Me._cfg.SetContentPanelVisibility(False)
        End If
        
        Me.RefreshState()
        

      End With
    Catch ex As Common.Structures.ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      'Post processing here...
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
    End Try
  End Sub

#End Region
  
#Region " FilterValidate "

  ''' <summary>
  ''' On leaving the PO No box, a value below MinValue or above MaxValue is reported and cleared.
  ''' The checks run in order; once the first clears the value, the second sees Nothing and is
  ''' skipped.
  ''' </summary>
  Public Sub PurchaseOrderNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With Me._cfg.Fields

      If Not .PurchaseOrderNoFilterTextBox.Value Is Nothing AndAlso
             .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
        
          ' The format uses digit placeholders only, so the limit prints as a whole number without
          ' separators.
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'PO No' cannot be less than {0:#################}", .PurchaseOrderNoFilterTextBox.MinValue), False)
        
        .PurchaseOrderNoFilterTextBox.Value = Nothing

        
      End If
    

      If Not .PurchaseOrderNoFilterTextBox.Value Is Nothing AndAlso
             .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
        
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'PO No' cannot be greater than {0:#################}", .PurchaseOrderNoFilterTextBox.MaxValue), False)
        
        .PurchaseOrderNoFilterTextBox.Value = Nothing

        
      End If
    
    End With
  End Sub

  
  ''' <summary>
  ''' Same bounds check for the From date against the picker's own MinValue and MaxValue, showing
  ''' the limit as dd/MM/yyyy; the From-before-To rule is checked only by the Filter button.
  ''' </summary>
  Public Sub DeliveryFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With Me._cfg.Fields

      If DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value IsNot Nothing AndAlso
             DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value < DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then
        
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Delivery Date From' cannot be before {0:dd/MM/yyyy}", DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MinValue), False)
        
        DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing

        
      End If
    
      If DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value IsNot Nothing AndAlso
             DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value > DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then
        
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Delivery Date From' cannot be after {0:dd/MM/yyyy}", DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue), False)
        
        DirectCast(.DeliveryFromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing

        
      End If
    
    End With
  End Sub
  
  ''' <summary>
  ''' Same bounds check for the To date.
  ''' </summary>
  Public Sub DeliveryToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
    With Me._cfg.Fields

      If DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value IsNot Nothing AndAlso
             DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value < DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MinValue Then
        
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Delivery Date To' cannot be before {0:dd/MM/yyyy}", DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MinValue), False)
        
        DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing

        
      End If
    
      If DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value IsNot Nothing AndAlso
             DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value > DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue Then
        
          CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Delivery Date To' cannot be after {0:dd/MM/yyyy}", DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).MaxValue), False)
        
        DirectCast(.DeliveryToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing

        
      End If
    
    End With
  End Sub

  
#End Region

#End Region

#End Region

#Region " Functions "

#Region " SuperFilter "

  ''' <summary>
  ''' Switches the PO No super filter off: forgets the saved supplier and dates and sets the
  ''' super-filter lock of all four affected controls back to Edit. The control values themselves
  ''' are not touched.
  ''' </summary>
  Friend Sub ResetSuperFilterValues()
    With Me._cfg.Fields

      Me._isPurchaseOrderNoSuperFilterActive = False

      Me._SupplierIDLockValue = Nothing
      
      Me._DeliveryFromDateLockValue = Nothing 
      
      Me._DeliveryToDateLockValue = Nothing 
      

      .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
      
      .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
      
      .DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
      
      .DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Edit
      
    End With
  End Sub


#End Region

#Region " State "

  ''' <summary>
  ''' Snapshot for RefreshState: whether Grid_DATA has no cached item, and whether the selected tab
  ''' is anything other than DeliveryCheckInReport.
  ''' </summary>
  Protected Function GetState() As State

    With Me._cfg.Fields
      Return New State(
      Grid_DATA.CacheItem Is Nothing, _
      Not .Tabs.SelectedTab = "DeliveryCheckInReport")
    End With

  End Function

  ''' <summary>
  ''' Recomputes control permissions from a fresh State, skipped while a screen tab or filter
  ''' refresh is in progress. Each pass first calls ResetState on the tabs and the add button, then
  ''' sets the state rules as StatePermissionType, then calls ApplyPermissionType, so each pass
  ''' starts from the reset rather than from the previous pass's rules.
  ''' </summary>
  Public Sub RefreshState()
    Try

      If Me._cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

      With Me._cfg.Fields
        
        ' Reset the state
        Me._currentState = Me.GetState()
        
        
        ' Initialse the security permissions control
        .GridTab.ControlPermissions.ResetState()
        .DeliveryCheckInReportTab.ControlPermissions.ResetState()
        
        ' The selected report tab is reset a second time here; the apply phase below repeats the
        ' same pattern.
        If .Tabs.SelectedTab = .DeliveryCheckInReportTab.Name Then
          .DeliveryCheckInReportTab.ControlPermissions.ResetState()

          
        End If
        

        .AddPurchaseOrder_DeliveryCheckInMultiButton.ControlPermissions.ResetState()
        
        
        ' No Details Operations
        If Me._currentState.IsNotReportActive Then
          

          ' With the report not active, the report tab is hidden and, if it was the selected tab,
          ' the default tab is selected instead.
          .DeliveryCheckInReportTab.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          If .Tabs.SelectedTab = .DeliveryCheckInReportTab.Name Then .Tabs.SelectDefaultTab(False)

        End If

        ' No Grid data operations
        If Me._currentState.HasInvalidGrid Then
          
          ' The multi check-in add button is hidden whenever the state reports an invalid grid.
          .AddPurchaseOrder_DeliveryCheckInMultiButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
          
        End If
        
        ' Apply the security permission(s) for the various controls
        .AddPurchaseOrder_DeliveryCheckInMultiButton.ControlPermissions.ApplyPermissionType()
        
        
        ' Permissions are applied only after every state rule above has been set.
        .GridTab.ControlPermissions.ApplyPermissionType()
        
        
        .DeliveryCheckInReportTab.ControlPermissions.ApplyPermissionType()
        
        
        If .Tabs.SelectedTab = .DeliveryCheckInReportTab.Name Then
          

          'Apply any permissions changes for the selected tab
          .DeliveryCheckInReportTab.ControlPermissions.ApplyPermissionType()

          

        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      ' Errors here go through the same abort-and-close path as the other handlers.
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      'Post processing here...
      If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
    End Try
  End Sub

#End Region

#End Region

End Class
End Namespace
