' Runs the editor screen for one duty-paid sales order line. It reacts to control events, keeps
' the product list and the order-derived values in step with the chosen sales order, works out
' which controls are editable from the line's state, and handles save, cancel and delete. All
' shared data lives in the Configuration given to the constructor: its Fields hold control and
' record values, its DataBinder holds the dirty flag and does the persistence, and its
' CustomMethods receive hooks at fixed points. An edit marks the DataBinder dirty and calls
' Main_RefreshControlPermissions, which asks Main_IsValid whether Save can be allowed. A product
' change also calls RefreshState, which builds a new State through GetState and reapplies the
' state-driven permissions. Most handlers turn any failure into SetAbortAndClose and then, in
' Finally, report a critical screen error when that flag is set.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Controls.Grid
Imports System.ComponentModel

Namespace SalesOrderLine_DutyPaid.Editor

  Public Class BusinessLogic
    'instance
    Private _currentState As State

    ''' <summary>
    ''' Shared screen context set once in the constructor. Every handler reads and writes controls,
    ''' flags and hooks through it, so this class itself keeps only the last computed State and the
    ''' last dirty flag seen by Main_RefreshControlPermissions.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    'exposures
    Friend ReadOnly Property CurrentState() As State
      Get
        ' Holds Nothing until RefreshState has run at least once, because only RefreshState
        ' assigns the backing field.
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Keeps the configuration that every later call depends on. The class cannot work without it,
    ''' because each member dereferences _cfg.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the rotation-number selector as a dialog, seeded with the order's dispatch location,
    ''' the selected product and the related purchase order line. Any result other than Cancel hands
    ''' the selector's returned fields to the PostNav custom method, which does whatever the screen
    ''' needs with them.
    ''' </summary>
    Public Sub MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' The spawn values are read straight from Fields at click time. An empty product selection
        ' therefore reaches the selector as Nothing, and a missing order leaves DispatchLocationID
        ' as Nothing, as set in SalesOrderID_TextChanged.
        Dim screenResult As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.PurchaseOrderLine_RotationNo.Selector.Configuration), _
            New QUAVIRA.Main.Screens.PurchaseOrderLine_RotationNo.Selector.SpawnParameters With {.Main_LocationID = _cfg.Fields.DispatchLocationID, .Main_ProductID = _cfg.Fields.ProductIDComboBox.SelectedValue, .PurchaseOrderLineID = _cfg.Fields.RelatedPurchaseOrderLineID})

        ' Cancelling the selector skips the hook entirely, so nothing on this screen changes and
        ' the dirty flag stays as it was.
        If screenResult.Result <> DialogResult.Cancel Then
          Try
            ' Only the custom method call is inside the Try. An exception there is logged and the
            ' handler returns without going through the abort-and-close path used elsewhere.
            _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_PostNav(sender, e, screenResult.Fields)
            If _cfg.CustomMethodResult.HasMessage Then
              ' A hook may succeed and still carry a message for the user, so the message is shown
              ' whenever HasMessage is set.
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
          Catch cmEx As Exception
            MainForm.LogCustomMethodException(cmEx, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON_Click")
            Return
          End Try
        End If
      End With
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the editor. F7 and F8 move focus with opposite direction flags. F12
    ''' and F11 only highlight Save and Cancel. Alt+S and Alt+C actually run Save and Cancel.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          Select Case e.KeyCode

            ' SelectNextControl is called on the configuration with the active control and False
            ' as the direction flag. F8 on the next line passes True.
            Case Keys.F7 : _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            Case Keys.F8 : _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            Case Keys.F12 : _cfg.Fields.MainSaveButton.Highlight()
            ' In the single-line nested If, both statements after the colon belong to the inner
            ' If. Select and the save call therefore run only when Alt is held and Save is
            ' currently Allow. MainSaveButton_Click then repeats the same permission check itself.
            Case Keys.S : If e.Alt Then If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            Case Keys.F11 : _cfg.Fields.MainCancelButton.Highlight()
            ' Alt+C goes through the same permission test, and CancelButton_Click then closes with
            ' DialogResult Cancel. This class shows no unsaved-changes prompt on that path.
            Case Keys.C : If e.Alt Then If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)

          End Select
        End With
      Catch ex_ds As ScreenDataException
        ' A ScreenDataException carries its own error type, parameter text and user message. Any
        ' other exception is reported below with ErrorTypes.General and the exception itself.
        _cfg.SetAbortAndClose(ex_ds.ErrorType, ex_ds.Message, Nothing, ex_ds.ParameterText, ex_ds.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        ' The Finally checks the abort flag after whichever catch ran, so a critical-error report
        ' follows any failure recorded through SetAbortAndClose.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "KeyDown")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' When the sales order changes, this rebuilds the product list for that order and line, then
    ''' copies order-level values onto the line's fields and display boxes. With no order, the
    ''' product combo is denied and every copied value is cleared.
    ''' </summary>
    Public Sub SalesOrderID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The selection is cleared before the list is rebuilt, so a product chosen under a
          ' previous order never stays selected against the new one.
          .ProductIDComboBox.SelectedValue = Nothing
          If .SalesOrderID IsNot Nothing Then
            ' DependencyPermissionType records whether the combo's prerequisite, a sales order, is
            ' present. Deny in the Else branch locks the combo while no order is set.
            .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            SCREENDATA.ProductIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.Get(.SalesOrderID, .SalesOrderLineID)
            ' A failed cache load becomes a ScreenDataException. The catch below turns it into
            ' abort-and-close, and the denormalised values below are left unchanged.
            If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
            ' Events are suppressed while Initialize repopulates the combo, so filling the list
            ' does not fire change handling such as ProductIDComboBox_SelectedValueChanged.
            WFSV.IsSuppressEvents = True
            .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Product_BySalesOrder.Fields.PRODUCTID, Common.DAL.Silos.Product_BySalesOrder.Fields.PRODUCTFULLNAME)
            WFSV.IsSuppressEvents = False
          Else
            .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
          End If
          'denorm fields
          If .SalesOrderID IsNot Nothing Then .ClientID = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.CLIENTID, True) Else .ClientID = Nothing
          If .SalesOrderID IsNot Nothing Then .ClientTypeID = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.CLIENTTYPEID, True) Else .ClientTypeID = Nothing
          ' DispatchLocationID is what the rotation-number selector later receives as its
          ' location.
          If .SalesOrderID IsNot Nothing Then .DispatchLocationID = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.DISPATCHLOCATIONID, True) Else .DispatchLocationID = Nothing
          ' GetState turns an exact False here into IsNotDispatchTilburyDutyPaid, which denies the
          ' dispatch rotation number box. The False written when no order is set has the same
          ' effect.
          If .SalesOrderID IsNot Nothing Then .IsDispatchTilburyDutyPaid = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.ISDISPATCHTILBURYDUTYPAID, True) Else .IsDispatchTilburyDutyPaid = False
          ' An exact False here becomes IsNotDutyPaidDispatchFromBond, which puts the
          ' rotation-number button into Prompt.
          If .SalesOrderID IsNot Nothing Then .IsDutyPaidDispatchFromBond = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.ISDUTYPAIDDISPATCHFROMBOND, True) Else .IsDutyPaidDispatchFromBond = False
          If .SalesOrderID IsNot Nothing Then .MarginFloorPercent = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of Decimal?)(Common.DAL.Silos.SalesOrder.Fields.MARGINFLOORPERCENT, True) Else .MarginFloorPercent = Nothing
          If .SalesOrderID IsNot Nothing Then .PriceHasVAT = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrder.Fields.PRICEHASVAT, True) Else .PriceHasVAT = False
          'denorm textboxes
          If .SalesOrderID IsNot Nothing Then .DispatchLocationNameTextBox.Value = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrder.Fields.DISPATCHLOCATIONNAME, True) Else .DispatchLocationNameTextBox.Value = Nothing
          If .SalesOrderID IsNot Nothing Then .SaleByUserDisplayNameTextBox.Value = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID), CacheItem).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME, True) Else .SaleByUserDisplayNameTextBox.Value = Nothing
        End With
      Catch ex_ds As ScreenDataException
        _cfg.SetAbortAndClose(ex_ds.ErrorType, ex_ds.Message, Nothing, ex_ds.ParameterText, ex_ds.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "SalesOrderID_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the product list when the line ID changes, because Product_BySalesOrder is keyed by
    ''' both order and line. Unlike the order handler, it does not touch the denormalised order
    ''' values.
    ''' </summary>
    Public Sub SalesOrderLineID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          .ProductIDComboBox.SelectedValue = Nothing
          ' The test is on SalesOrderID, not on the line ID. A new line with no ID under an
          ' existing order still gets a product list.
          If .SalesOrderID IsNot Nothing Then
            .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            SCREENDATA.ProductIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.Get(.SalesOrderID, .SalesOrderLineID)
            If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
            WFSV.IsSuppressEvents = True
            .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Product_BySalesOrder.Fields.PRODUCTID, Common.DAL.Silos.Product_BySalesOrder.Fields.PRODUCTFULLNAME)
            WFSV.IsSuppressEvents = False
          Else
            .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
          End If

        End With
      Catch ex_ds As ScreenDataException
        _cfg.SetAbortAndClose(ex_ds.ErrorType, ex_ds.Message, Nothing, ex_ds.ParameterText, ex_ds.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "SalesOrderLineID_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Any edit to this box marks the record dirty and recomputes the Save, Cancel and Delete
    ''' permissions.
    ''' </summary>
    Public Sub BatchQtyTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The flag must be set before the refresh, because Main_RefreshControlPermissions reads
          ' IsDirty to decide Save and the Cancel caption.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "BatchQtyTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The discount box can only be edited when RefreshState has not denied it: no client price, a
    ''' list price present, and a line that is neither confirmed nor cancelled.
    ''' </summary>
    Public Sub DiscPercentTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "DiscPercentTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' This box is editable only for Tilbury duty-paid dispatch on an open line, according to the
    ''' state rules in RefreshState.
    ''' </summary>
    Public Sub DispatchRotationNoTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "DispatchRotationNoTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Extra quantity is not a required value in Main_IsValid, so this edit affects Save only by
    ''' making the record dirty.
    ''' </summary>
    Public Sub ExtraQtyTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "ExtraQtyTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Item price is required by Main_IsValid. Clearing or filling it here can therefore switch
    ''' Save between Allow and Disabled.
    ''' </summary>
    Public Sub ItemPriceTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "ItemPriceTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Item quantity is also required by Main_IsValid. For example, with an order, product and
    ''' price set, entering a quantity moves Save from Disabled to Allow.
    ''' </summary>
    Public Sub ItemQtyTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "ItemQtyTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Notes are not required. Editing them only makes the record dirty, which is enough to enable
    ''' Save when all the required values are present.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "NotesTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Requested quantity is not checked by Main_IsValid. Its edits only feed the dirty flag.
    ''' </summary>
    Public Sub RequestedQtyTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "RequestedQtyTextBox_TextChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' A product change looks up the product's cost price, marks the record dirty, refreshes the
    ''' button permissions and the state, and finally calls the custom hook, so the hook sees the
    ''' updated values.
    ''' </summary>
    Public Sub ProductIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .ProductIDComboBox.SelectedValue IsNot Nothing Then
            ' ItemCostPrice is read from the Product cache entry for the newly selected ID. A
            ' cleared selection clears it.
            .ItemCostPrice = DirectCast(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product.Get(.ProductIDComboBox.SelectedValue), CacheItem).GetSingleValue(Of Decimal?)(Common.DAL.Silos.Product.Fields.ITEMCOSTPRICE, True)
          Else
            .ItemCostPrice = Nothing
          End If

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.TextChanged)

          ' RefreshState is needed because HasNoProductID controls the rotation-number button.
          ' RefreshState handles its own exceptions, so this handler goes on to the hook even if
          ' RefreshState has already aborted.
          RefreshState()

          _cfg.CustomMethodResult = _cfg.CustomMethods.ProductIDComboBox_SelectedValueChanged(sender, e)
          ' A hook that reports a screen-data failure is rethrown as a ScreenDataException, so it
          ' takes the same abort-and-close path as a failed data load.
          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "ProductIDComboBox_SelectedValueChanged")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Custom validation runs only when the text differs from the text on entering the box or at the
    ''' last ResetPrevText, so leaving the box unchanged runs nothing. ResetPrevText after the call makes
    ''' the current text the new baseline. The other Validated handlers follow the same pattern.
    ''' </summary>
    Public Sub BatchQtyTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          'validated changed event
          If .BatchQtyTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.BatchQtyTextBox_Validated(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

            ' This line is reached only when the hook neither threw nor reported a screen-data
            ' failure. A failed validation therefore leaves the old baseline in place.
            .BatchQtyTextBox.ResetPrevText()
          End If
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "BatchQtyTextBox_Validated")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same changed-text guard as for the batch quantity box, but running the discount box's own
    ''' hook.
    ''' </summary>
    Public Sub DiscPercentTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          'validated changed event
          If .DiscPercentTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.DiscPercentTextBox_Validated(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

            .DiscPercentTextBox.ResetPrevText()
          End If
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "DiscPercentTextBox_Validated")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same changed-text guard, running the extra quantity hook. If the text was not changed since
    ''' the baseline, no hook runs.
    ''' </summary>
    Public Sub ExtraQtyTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          'validated changed event
          If .ExtraQtyTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.ExtraQtyTextBox_Validated(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

            .ExtraQtyTextBox.ResetPrevText()
          End If
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "ExtraQtyTextBox_Validated")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same changed-text guard, running the item price hook, for example after the user tabs out of
    ''' an edited price.
    ''' </summary>
    Public Sub ItemPriceTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          'validated changed event
          If .ItemPriceTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.ItemPriceTextBox_Validated(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

            .ItemPriceTextBox.ResetPrevText()
          End If
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "ItemPriceTextBox_Validated")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same changed-text guard, running the item quantity hook. The baseline is reset only after
    ''' the hook succeeds.
    ''' </summary>
    Public Sub ItemQtyTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          'validated changed event
          If .ItemQtyTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.ItemQtyTextBox_Validated(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

            .ItemQtyTextBox.ResetPrevText()
          End If
        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "ItemQtyTextBox_Validated")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Last IsDirty value seen by Main_RefreshControlPermissions. It starts False, so the first
    ''' refresh after an edit records the change.
    ''' </summary>
    Dim _lastDialogIsDirty As Boolean
    ''' <summary>
    ''' Sets the modal permission of Save, Cancel and Delete from the dirty flag, Main_IsValid and
    ''' whether the line has an ID. It runs after every input edit and after a product change.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields
        Dim isSave As PermissionType
        Dim isCancel As PermissionType
        ' Despite its name, this variable holds the DataBinder's dirty flag, not the result of a
        ' validity check.
        Dim isCentralDataValid As Boolean = _cfg.DataBinder.IsDirty
        Dim isFormValid As Boolean = True

        If Not Main_IsValid() Then
          isFormValid = False
        End If

        ' This branch only notes that the dirty flag has changed. The button permissions below are
        ' set again on every call, whether or not the flag changed.
        If isCentralDataValid <> _lastDialogIsDirty Then
          'state has altered, set permissions
          _lastDialogIsDirty = isCentralDataValid

          If isCentralDataValid Then
            isSave = PermissionType.Deny
            isCancel = PermissionType.Prompt
          Else
            isSave = PermissionType.Allow
            isCancel = PermissionType.Allow
          End If
        End If

        ' Save is fully allowed only when something has changed and every required value is set;
        ' otherwise it stays Disabled. For example, an edited new line with product and price but
        ' no quantity stays Disabled.
        If isCentralDataValid AndAlso isFormValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' A record with no changes gets the button's default caption back. A dirty record shows
        ' "&Cancel", whose Alt+C accelerator KeyDown also handles.
        If Not isCentralDataValid Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If

        ' Cancel is always allowed at the modal level. Any lock on it must come from its other
        ' permission layers.
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow

        ' A saved line, one with an ID, can be deleted outright. A new line without an ID gets
        ' Prompt instead.
        If .SalesOrderLineID IsNot Nothing Then
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Prompt
        End If

      End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing required value: batch size, sales order, item price, item
    ''' quantity and product, in that order. Only when all five are set does it return True. For
    ''' example, an order with a product and a price of 10 but no quantity returns False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If .BatchSize Is Nothing Then
          Return False
        End If

        If .SalesOrderID Is Nothing Then
          Return False
        End If

        If .ItemPriceTextBox.Value Is Nothing Then
          Return False
        End If

        If .ItemQtyTextBox.Value Is Nothing Then
          Return False
        End If

        If .ProductIDComboBox.SelectedValue Is Nothing Then
          Return False
        End If

      End With
      Return True
    End Function

    ''' <summary>
    ''' Builds a State snapshot from the current field values. It is called only from RefreshState,
    ''' which then applies the permission rules that the snapshot drives.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        ' New and edit are exact complements, both decided only by whether the line has an ID.
        Dim isNew As Boolean = .SalesOrderLineID Is Nothing
        Dim isEdit As Boolean = .SalesOrderLineID IsNot Nothing
        Dim hasClientPriceID As Boolean = .ClientPriceID IsNot Nothing
        Dim hasNoItemListPrice As Boolean = .ItemListPriceTextBox.Value Is Nothing
        Dim hasNoProductID As Boolean = .ProductIDComboBox.SelectedValue Is Nothing

        ' The sixth argument is True whenever ExactMatch finds IsConfirmed equal to True, and
        ' otherwise falls back to IsCancelled. For example, IsConfirmed Nothing with IsCancelled
        ' True gives True, and IsConfirmed False with IsCancelled False gives False. The last two
        ' arguments are True only for an exact False flag.
        Return New State(isNew, _
                               isEdit, _
                               hasClientPriceID, _
                               hasNoItemListPrice, _
                               hasNoProductID, _
                               If(Not GeneralHelpers.ExactMatch(.IsConfirmed, True), .IsCancelled, True), _
                               GeneralHelpers.ExactMatch(.IsDispatchTilburyDutyPaid, False), _
                               GeneralHelpers.ExactMatch(.IsDutyPaidDispatchFromBond, False))
      End With
    End Function

    ''' <summary>
    ''' Works in three phases: reset every listed control's permissions, apply the state rules, then
    ''' apply the results to the controls. The reset must come first, or rules from an earlier state
    ''' would persist. For example, once a product is chosen, the rotation button's Prompt from
    ''' HasNoProductID would otherwise stay in place.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          'set applicable state
          _currentState = GetState()

          ' reset control permission types.
          .MainSaveButton.ControlPermissions.ResetState()
          ' Only the controls listed here are reset. StockQtyTextBox is not part of this cycle;
          ' its permissions are reapplied in ApplyTrafficLight.
          .MainDeleteButton.ControlPermissions.ResetState()
          .BatchQtyTextBox.ControlPermissions.ResetState()
          .DiscPercentTextBox.ControlPermissions.ResetState()
          .DispatchRotationNoTextBox.ControlPermissions.ResetState()
          .ExtraQtyTextBox.ControlPermissions.ResetState()
          .ItemPriceTextBox.ControlPermissions.ResetState()
          .ItemQtyTextBox.ControlPermissions.ResetState()
          .NotesTextBox.ControlPermissions.ResetState()
          .RequestedQtyTextBox.ControlPermissions.ResetState()
          .ProductIDComboBox.ControlPermissions.ResetState()
          .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ResetState()

          ' apply state rules.
          If _currentState.IsConfirmedOrCancelled Then
            ' A confirmed or cancelled line locks each editable input, the Save and Delete
            ' buttons, and sets the rotation-number button to Prompt.
            .BatchQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          ' Three separate conditions each deny the discount box: a client price is set, there is
          ' no list price, or the line is closed. Any one of them is enough, and the last write is
          ' always Deny.
          If _currentState.HasClientPriceID Then
            .DiscPercentTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.HasNoItemListPrice Then
            .DiscPercentTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .DiscPercentTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .DispatchRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          ' The dispatch rotation number can only be edited for Tilbury duty-paid dispatch. When
          ' no order is set, the False flag therefore denies the box too.
          If _currentState.IsNotDispatchTilburyDutyPaid Then
            .DispatchRotationNoTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .ExtraQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .ItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .ProductIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .RequestedQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          ' Save and Delete are denied at the state level. MainSaveButton_Click's check on
          ' CurrentPermissionType then stops a save reached through the keyboard path as well.
          If _currentState.IsConfirmedOrCancelled Then
            .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Deny
            .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          End If

          ' The rotation-number button is set to Prompt rather than Deny by any of three
          ' conditions: no product, a closed line, or dispatch that is not from bond.
          If _currentState.HasNoProductID Then
            .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = PermissionType.Prompt
          End If

          If _currentState.IsConfirmedOrCancelled Then
            .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = PermissionType.Prompt
          End If

          If _currentState.IsNotDutyPaidDispatchFromBond Then
            .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.StatePermissionType = PermissionType.Prompt
          End If


          ' Apply runs only after every rule has set its state type, so each control shows the
          ' combined result of all the rules.
          .BatchQtyTextBox.ControlPermissions.ApplyPermissionType()
          .DiscPercentTextBox.ControlPermissions.ApplyPermissionType()
          .DispatchRotationNoTextBox.ControlPermissions.ApplyPermissionType()
          .ExtraQtyTextBox.ControlPermissions.ApplyPermissionType()
          .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
          .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
          .NotesTextBox.ControlPermissions.ApplyPermissionType()
          .RequestedQtyTextBox.ControlPermissions.ApplyPermissionType()
          .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
          .Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()

          ' Save and Delete are applied last, after the input controls.
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With
      Catch sdEx As ScreenDataException
        _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, Nothing, sdEx.ParameterText, sdEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.General, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "RefreshState")
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Runs, in order: the permission check, the DataBinder pre-save, the custom pre-save, the
    ''' save, then either closing or reloading, the custom post-save, and finally a reset if the
    ''' screen is set to reset on save.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim isValid As Boolean = True
      ' Nothing in this method changes this variable, so both success checks below depend on
      ' isValid alone.
      Dim startingIsValidParent As Boolean = True
      Dim isSaved As Boolean = False

      'access ?
      With _cfg.Fields
        ' Leaves quietly unless Save is fully allowed, which also guards the Alt+S path from
        ' KeyDown.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Allow Then Exit Sub

        'pre push
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
          ' A failed custom pre-save shows its message, if it has one, and cancels the save before
          ' anything is written.
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
            Exit Sub
          End If
        Catch cmEx As Exception
          ' An exception in the pre-save hook is logged and the save is abandoned.
          MainForm.LogCustomMethodException(cmEx, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "MainSaveButton_Click")
          Exit Sub
        End Try

        'save data
        isValid = _cfg.DataBinder.Main_Save()
        If isValid Then isSaved = True

        ' After a successful save, the screen either closes with OK, or reloads the same record,
        ' or, when IsResetOnSave is set, waits until after the post-save hook to reset.
        If isValid And startingIsValidParent Then
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            ' The line ID left in Fields after saving is copied into SpawnParameters, so the
            ' refresh reloads the saved record rather than a blank one.
            _cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
            _cfg.Refresh()
          End If
        End If

        'save post
        Try
          ' The post-save hook runs even when the save failed, and receives isValid so it can tell
          ' which case it is in.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isValid)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        Catch cmEx As Exception
          MainForm.LogCustomMethodException(cmEx, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "MainSaveButton_Click")
          ' An exception in the post-save hook is logged and ends the method, so the reset-on-save
          ' refresh below is skipped.
          Exit Sub
        End Try

        If isValid And startingIsValidParent Then
          ' The reset comes after the post-save hook, so the hook still sees the values that were
          ' just saved.
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

      End With
    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel at once. Nothing here checks for unsaved changes.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
      End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation, deletes through the DataBinder and, only on success, closes with OK
    ''' and recalculates the totals through PostDelete.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
          Dim isSuccess As Boolean = False
          isSuccess = _cfg.DataBinder.Delete()
          If isSuccess Then
            ' DialogResult is set before PostDelete runs. The totals recalculation and any error
            ' messages it shows therefore happen while the dialog is already marked to close.
            _cfg.DialogForm.DialogResult = DialogResult.OK
          End If
          If isSuccess Then
            _cfg.BusinessLogic.PostDelete()
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Colours the stock quantity box from its traffic-light ID. It first resets the foreground and
    ''' sets the background from index 12, then overrides both when an ID is present.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
      With _cfg.Fields
        .StockQtyTextBox.ForeColor = Nothing
        .StockQtyTextBox.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

        ' With no traffic-light ID, the colours just reset above stay in place.
        If .StockQtyTrafficLightID IsNot Nothing Then
          .StockQtyTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(CInt(.StockQtyTrafficLightID))
          .StockQtyTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(CInt(.StockQtyTrafficLightID))
        End If

        ' Permissions are reapplied after both colours are assigned, the only permission refresh
        ' this box gets in this class.
        .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Recalculates the line totals and then the order totals for the order that held the deleted
    ''' line. Returns True only when both procedures succeed.
    ''' </summary>
    Friend Function PostDelete() As Boolean
      '------------------------------------------------------------
      ' method intended to reload parents and siblings.
      '------------------------------------------------------------
      With _cfg.Fields
        Dim procR As ProcResult
        Dim startingIsValid As Boolean = True

        ' The order ID is still in Fields after the delete, because the delete itself does not
        ' clear it.
        procR = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
        If Not procR.Success Then
          startingIsValid = False
          ' Only failures that are not validation failures are logged. Every failure shows its
          ' user message, with no parameters filled in.
          If procR.IsNotValidation Then MainForm.LogScreenProcResultError(procR, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "PostDelete")
          MessageBoxHelper.ShowOK(procR.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' This runs even when the line-level procedure failed, so the order totals are always
        ' attempted.
        procR = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        If Not procR.Success Then
          startingIsValid = False
          If procR.IsNotValidation Then MainForm.LogScreenProcResultError(procR, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\BusinessLogic.vb", "PostDelete")
          MessageBoxHelper.ShowOK(procR.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' False if either procedure failed, even when the other one succeeded.
        Return startingIsValid

      End With
    End Function

  End Class

End Namespace
