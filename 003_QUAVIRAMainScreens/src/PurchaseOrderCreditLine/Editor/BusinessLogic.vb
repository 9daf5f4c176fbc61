' Drives the purchase-order credit-line editor dialog. It reacts to keys, field edits and button
' clicks, fills dependent fields from the purchase order and order line records, and decides which
' controls may be used. All shared state lives in the Configuration passed in. Handlers write its
' Fields, mark DataBinder dirty and then call Main_RefreshControlPermissions, while RefreshState
' rebuilds a State from the fields and applies per-control permission overrides. Picking a
' purchase order cascades into SupplierID_TextChanged, and picking an order line fills prices and
' quantity and calls their change handlers. Save and delete go through DataBinder and then
' recalculate the purchase order totals.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports Security = CloudStreet.WinForms.Security
Imports Constants = CloudStreet.WinForms.Constants
Imports Layout = CloudStreet.WinForms.Layout

Namespace PurchaseOrderCreditLine.Editor
  ''' <summary>
  ''' Holds no field values of its own: every handler reaches the screen through _cfg. Most handlers
  ''' share one error pattern. A ScreenDataException is passed to SetAbortAndClose with its error
  ''' type, message and texts, and any other exception is passed whole. The Finally block then calls
  ''' MainForm.ScreenCriticalError whenever IsAbortAndClose is set.
  ''' </summary>
  Public Class BusinessLogic
#Region "Private Parameters"
    ''' <summary>
    ''' Screen configuration supplied by the constructor, giving access to Fields, DataBinder,
    ''' CustomMethods, DialogForm and the spawn parameters; never replaced after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Last State built by GetState; it is Nothing until RefreshState has run at least once.
    ''' </summary>
    Private _currentState As State
#End Region
    ''' <summary>
    ''' Exposes the State computed by the latest RefreshState call, so readers see a snapshot rather
    ''' than a fresh evaluation of the fields.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

    ''' <summary>
    ''' Only stores the configuration; no controls are touched here, so the fields must be set up by
    ''' the caller before any handler runs.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub
    ''' <summary>
    ''' Keyboard shortcuts for the editor. F7 passes False and F8 passes True to SelectNextControl,
    ''' starting from the screen's active control. F12 and F11 only highlight the Save and Cancel
    ''' buttons. Alt+S and Alt+C run the matching click handler directly, but only when that
    ''' button's current permission is Enabled. The branches are tested in order, so the first
    ''' matching key wins.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              ' Called with Nothing arguments; MainSaveButton_Click repeats its own Enabled check
              ' before saving.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Opens the purchase order line selector dialog, scoped to the current purchase order and
    ''' supplier, with no line preselected. If the user doesn't cancel, the returned line ID and its
    ''' display text are copied into the fields.
    ''' </summary>
    Public Sub PurchaseOrderLineIDSelectorButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim result As Layout.Screens.ScreenResult
        result = MainForm.OpenDialog(GetType(Screens.PurchaseOrderLine.Selector.Configuration), New Screens.PurchaseOrderLine.Selector.SpawnParameters With {
          .Main_PurchaseOrderID = _cfg.Fields.PurchaseOrderID,
          .Main_SupplierID = _cfg.Fields.SupplierID,
          .PurchaseOrderLineID = Nothing
        })
        ' Any result other than Cancel is taken as a choice, so the returned Fields are cast to
        ' the selector's Fields type.
        If result.Result <> DialogResult.Cancel Then
          Dim oldID As Integer? = .PurchaseOrderLineID
          ' Both assignments run with IsSuppressEvents set, and the dependent refresh is then made
          ' by an explicit call below, at most once.
          WFSV.IsSuppressEvents = True
          .PurchaseOrderLineID = CType(result.Fields, Screens.PurchaseOrderLine.Selector.Fields).PurchaseOrderLineID
          .PurchaseOrderLineIDSelector.Value = CType(result.Fields, Screens.PurchaseOrderLine.Selector.Fields).PurchaseOrderLineNoText
          WFSV.IsSuppressEvents = False
          ' Nullable <> gives Nothing when either side is Nothing, so the two extra tests catch
          ' changes to or from empty. Example: oldID Nothing and new ID 5 makes the first test
          ' Nothing but the second True, so the line details reload. For 5 → 5 all three tests
          ' fail and nothing reloads.
          If oldID <> .PurchaseOrderLineID OrElse (oldID Is Nothing AndAlso .PurchaseOrderLineID IsNot Nothing) OrElse (oldID IsNot Nothing AndAlso .PurchaseOrderLineID Is Nothing) Then
            _cfg.BusinessLogic.PurchaseOrderLineIDSelector_TextChanged(sender, e)
          End If
        End If
      End With
    End Sub
    ''' <summary>
    ''' Runs when the purchase order changes. It clears any chosen order line and sets the line
    ''' picker button's dependency permission. It then copies confirmation state, stock type,
    ''' supplier, currency, order date and supplier name from the purchase order record, or blanks
    ''' them when no order is set.
    ''' </summary>
    Public Sub PurchaseOrderID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The line selection is cleared only after initialisation, so values loaded while the
          ' screen is being built are kept.
          If _cfg.IsInitialised Then
            .PurchaseOrderLineID = Nothing
            .PurchaseOrderLineIDSelector.Value = Nothing
          End If

          ' The picker button is Enabled only when both an order and a supplier are known;
          ' otherwise it is only Visible.
          If .PurchaseOrderID IsNot Nothing And .SupplierID IsNot Nothing Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Else
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible
          End If

          If .PurchaseOrderID IsNot Nothing Then
            ' Each field makes its own PurchaseOrder.Get call on the same ID, and the read value
            ' is assigned as is.
            .IsConfirmed = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Common.DAL.Silos.PurchaseOrder.Fields.ISCONFIRMED)
          Else
            .IsConfirmed = False
          End If
          If .PurchaseOrderID IsNot Nothing Then
            .StockTypeID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Common.DAL.Silos.PurchaseOrder.Fields.STOCKTYPEID)
          Else
            .StockTypeID = Nothing
          End If
          If .PurchaseOrderID IsNot Nothing Then
            .SupplierID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERID)
          Else
            .SupplierID = Nothing
          End If
          ' Must follow the SupplierID assignment above: the call recomputes the picker button
          ' permission from the supplier just read, and clears the line selection again once
          ' initialised.
          SupplierID_TextChanged(sender, e)
          If .PurchaseOrderID IsNot Nothing Then
            .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrder.Fields.CURRENCYCODE)
          Else
            .CurrencyCodeTextBox.Value = Nothing
          End If
          If .PurchaseOrderID IsNot Nothing Then
            .OrderDateTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Date?)(Common.DAL.Silos.PurchaseOrder.Fields.ORDERDATETIME)
          Else
            .OrderDateTextBox.Value = Nothing
          End If
          If .PurchaseOrderID IsNot Nothing Then
            .SupplierNameTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERNAME)
          Else
            .SupplierNameTextBox.Value = Nothing
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Any change of credit type blanks the item price, quantity, line price and chosen order line,
    ''' and refreshes the selector's display value. Because each Is Nothing test is paired with an
    ''' IsNot Nothing one, these clears happen for every selected value. The order line summary is
    ''' blanked only when a type is selected. Then the screen is marked dirty and both permissions
    ''' and state are refreshed.
    ''' </summary>
    Public Sub CreditTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .CreditTypeIDComboBox.SelectedValue Is Nothing Then .CreditItemPriceTextBox.Value = Nothing
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then .CreditItemPriceTextBox.Value = Nothing
          If .CreditTypeIDComboBox.SelectedValue Is Nothing Then .CreditItemQtyTextBox.Value = Nothing
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then .CreditItemQtyTextBox.Value = Nothing
          If .CreditTypeIDComboBox.SelectedValue Is Nothing Then .CreditLinePriceTextBox.Value = Nothing
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then .CreditLinePriceTextBox.Value = Nothing
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then .OrderLineSummaryTextBox.Value = Nothing
          If .CreditTypeIDComboBox.SelectedValue Is Nothing Then .PurchaseOrderLineID = Nothing
          If .CreditTypeIDComboBox.SelectedValue Is Nothing Then _cfg.DataBinder.PurchaseOrderLineIDSelector_SetDisplayValue()
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then .PurchaseOrderLineID = Nothing
          If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then _cfg.DataBinder.PurchaseOrderLineIDSelector_SetDisplayValue()
          _cfg.DataBinder.IsDirty = True
          ' RefreshState must follow because GetState reads the credit type, which decides whether
          ' the line picker stays usable.
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ModalityChange)
          RefreshState()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Any notes edit marks the record dirty so Save can become enabled.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ModalityChange)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Clears the order line choice once the screen is initialised, because a line chosen for
    ''' another supplier no longer fits. It then enables the picker button only when both order and
    ''' supplier IDs are set.
    ''' </summary>
    Public Sub SupplierID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.IsInitialised Then
            .PurchaseOrderLineID = Nothing
            .PurchaseOrderLineIDSelector.Value = Nothing
          End If

          If .PurchaseOrderID IsNot Nothing And .SupplierID IsNot Nothing Then
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
          Else
            .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Fills the credit values from the chosen purchase order line: product, item price, item
    ''' quantity, line price and summary. With no line chosen, all of them are blanked. Each price
    ''' or quantity assignment is followed by a direct call to that box's change handler.
    ''' </summary>
    Public Sub PurchaseOrderLineIDSelector_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' These five clears repeat what the Else branches below do when no line is chosen, so
          ' the result for an empty ID is the same either way.
          If .PurchaseOrderLineID Is Nothing Then .ProductID = Nothing
          If .PurchaseOrderLineID Is Nothing Then .CreditItemPriceTextBox.Value = Nothing
          If .PurchaseOrderLineID Is Nothing Then .CreditItemQtyTextBox.Value = Nothing
          If .PurchaseOrderLineID Is Nothing Then .CreditLinePriceTextBox.Value = Nothing
          If .PurchaseOrderLineID Is Nothing Then .OrderLineSummaryTextBox.Value = Nothing
          ' As in PurchaseOrderID_TextChanged, every value is read through a separate
          ' PurchaseOrderLine.Get call on the current line ID.
          If .PurchaseOrderLineID IsNot Nothing Then .ProductID = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Integer?)(Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTID) Else .ProductID = Nothing
          If .PurchaseOrderLineID IsNot Nothing Then .CreditItemPriceTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Common.DAL.Silos.PurchaseOrderLine.Fields.ITEMPRICE) Else .CreditItemPriceTextBox.Value = Nothing
          ' Called directly so the dirty flag and Save permission follow the programmatic value
          ' change.
          CreditItemPriceTextBox_TextChanged(sender, e)
          If .PurchaseOrderLineID IsNot Nothing Then .CreditItemQtyTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Common.DAL.Silos.PurchaseOrderLine.Fields.ITEMQTY) Else .CreditItemQtyTextBox.Value = Nothing
          CreditItemQtyTextBox_TextChanged(sender, e)
          If .PurchaseOrderLineID IsNot Nothing Then .CreditLinePriceTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of Decimal?)(Common.DAL.Silos.PurchaseOrderLine.Fields.LINEPRICE) Else .CreditLinePriceTextBox.Value = Nothing
          CreditLinePriceTextBox_TextChanged(sender, e)
          If .PurchaseOrderLineID IsNot Nothing Then .OrderLineSummaryTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrderLine.Fields.ORDERLINESUMMARY) Else .OrderLineSummaryTextBox.Value = Nothing
          ' Marked dirty even when the line was cleared, since the credit values may have changed.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ModalityChange)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Marks the record dirty and re-evaluates the Save, Cancel and Delete buttons after the item
    ''' price text changes.
    ''' </summary>
    Public Sub CreditItemPriceTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ModalityChange)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh step for the item quantity, so Save reflects whether all required
    ''' values are present.
    ''' </summary>
    Public Sub CreditItemQtyTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ModalityChange)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh step for the credit line price.
    ''' </summary>
    Public Sub CreditLinePriceTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.ModalityChange)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' After the item price loses focus, the line price is recalculated through the
    ''' CalcCreditLinePrice custom method, but only if the text changed since the last successful
    ''' check.
    ''' </summary>
    Public Sub CreditItemPriceTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .CreditItemPriceTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.CalcCreditLinePrice(sender, e)
            ' A result that carries a ScreenDataException is turned into a real exception, which
            ' sends it to the abort handling below.
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            ' Recording the current text as the previous one stops a later Validated event from
            ' recalculating when nothing new was typed. It is skipped if the throw above fires, so
            ' the next validation tries again.
            .CreditItemPriceTextBox.ResetPrevText()
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Uses the same CalcCreditLinePrice custom method as the price box, so changing either price
    ''' or quantity recalculates the line price.
    ''' </summary>
    Public Sub CreditItemQtyTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .CreditItemQtyTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.CalcCreditLinePrice(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            .CreditItemQtyTextBox.ResetPrevText()
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' A changed line price goes to its own CreditLinePriceTextBox_Validated custom method rather
    ''' than the price calculation, with the same exception, message and ResetPrevText handling.
    ''' </summary>
    Public Sub CreditLinePriceTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .CreditLinePriceTextBox.HasTextChanged Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.CreditLinePriceTextBox_Validated(sender, e)
            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            .CreditLinePriceTextBox.ResetPrevText()
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Sets the modal permissions of the three main buttons from the dirty flag and Main_IsValid.
    ''' Save is Enabled only when dirty and valid. Cancel is always Enabled, shows "&amp;Cancel"
    ''' once dirty and reverts to its default caption when clean. Delete is Enabled only for a
    ''' record that already has a PurchaseOrderCreditLineID.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      ' VB Static local: keeps its value between calls on the same instance, so only a change in
      ' the dirty flag is acted on below.
      Static lastIsDirty As Boolean
      Dim dirtyPermissionTypeSave, isValidPermissionTypeSave As Security.PermissionType
      With _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True

        If Not Main_IsValid() Then isValid = False

        If isDirty <> lastIsDirty Then
          lastIsDirty = isDirty
          If isDirty Then
            dirtyPermissionTypeSave = Security.PermissionType.Visible
            isValidPermissionTypeSave = Security.PermissionType.Disabled
          Else
            dirtyPermissionTypeSave = Security.PermissionType.Enabled
            isValidPermissionTypeSave = Security.PermissionType.Enabled
          End If
        End If

        ' Example: a clean record that is valid still gets Save Disabled, because there is nothing
        ' to save.
        If Not isDirty OrElse Not isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        End If

        'MainCancelButton
        If Not isDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

        'MainDeleteButton
        If .PurchaseOrderCreditLineID IsNot Nothing Then
          .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If

      End With
    End Sub
    ''' <summary>
    ''' A record is complete only when purchase order, credit type, item price, item quantity and
    ''' line price are all set. The first missing value returns False. Notes and the order line are
    ''' not required here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        '## PurchaseOrderID
        If .PurchaseOrderID Is Nothing Then Return False
        '## CreditTypeIDComboBox
        If .CreditTypeIDComboBox.SelectedValue Is Nothing Then Return False
        '## CreditItemPriceTextBox
        If .CreditItemPriceTextBox.Value Is Nothing Then Return False
        '## CreditItemQtyTextBox
        If .CreditItemQtyTextBox.Value Is Nothing Then Return False
        '## CreditLinePriceTextBox
        If .CreditLinePriceTextBox.Value Is Nothing Then Return False
      End With
      Return True
    End Function
    ''' <summary>
    ''' Builds the State from current fields. isNew means no credit line ID yet. The two V1 flags
    ''' test whether the credit type matches 4 by ExactMatch: a type of 4 gives V1 False and NotV1
    ''' True, any other type gives the reverse, and no type gives both True. The two supplier-note
    ''' flags are both True exactly when a credit line ID exists.
    ''' </summary>
    Protected Function GetState() As State
      Dim isNew As Boolean
      Dim isSupplierNoteV1 As Boolean
      Dim isNotSupplierNoteV1 As Boolean
      Dim isSupplierNote As Boolean
      Dim isNotSupplierNote As Boolean
      Dim isNotPendingAndIsNotConfirmed As Boolean?
      With _cfg.Fields
        isNew = (.PurchaseOrderCreditLineID Is Nothing)
        isSupplierNoteV1 = (Not GeneralHelpers.ExactMatch(.CreditTypeIDComboBox.SelectedValue, 4) OrElse .CreditTypeIDComboBox.SelectedValue Is Nothing)
        isNotSupplierNoteV1 = (GeneralHelpers.ExactMatch(.CreditTypeIDComboBox.SelectedValue, 4) OrElse .CreditTypeIDComboBox.SelectedValue Is Nothing)
        isSupplierNote = (.PurchaseOrderCreditLineID IsNot Nothing)
        isNotSupplierNote = (.PurchaseOrderCreditLineID IsNot Nothing)
        ' Only an IsConfirmed that ExactMatch finds equal to False gives a True flag, and only if
        ' IsPending is not set. Example: IsConfirmed False and not pending gives True; IsConfirmed
        ' True gives False whatever IsPending holds. Both branches assign, so .Value below always
        ' has a value.
        If Not GeneralHelpers.ExactMatch(.IsConfirmed, False) Then
          isNotPendingAndIsNotConfirmed = False
        Else
          isNotPendingAndIsNotConfirmed = Not .IsPending
        End If
      End With
      Return New State(isNew, isSupplierNoteV1, isNotSupplierNoteV1, isSupplierNote, isNotSupplierNote, isNotPendingAndIsNotConfirmed.Value)
    End Function
    ''' <summary>
    ''' Rebuilds _currentState and re-derives the state-based permission of each editable control.
    ''' All state permissions are reset first, so a lock from an earlier state doesn't linger.
    ''' Several rules may set the same control to Visible, and any one of them is enough. Nothing
    ''' shows on screen until ApplyPermissionType runs at the end.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          ' Must run before the rules below, which read only _currentState, not the fields.
          _currentState = GetState()
          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .CreditTypeIDComboBox.ControlPermissions.ResetState()
          .NotesTextBox.ControlPermissions.ResetState()
          .PurchaseOrderLineIDSelector.ControlPermissions.ResetState()
          .PurchaseOrderLineIDSelector_Button.ControlPermissions.ResetState()
          .CreditItemPriceTextBox.ControlPermissions.ResetState()
          .CreditItemQtyTextBox.ControlPermissions.ResetState()
          .CreditLinePriceTextBox.ControlPermissions.ResetState()
          'PO is CONFIRMED - no changes allowed - if IsNotPendingAndIsNotConfirmed = False then ReadOnly
          If _currentState.IsNotPendingAndIsNotConfirmed = True Then .CreditItemPriceTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'Is Goods Returned to Supplier TRUE - no changes allowed - if CreditTypeID_IsStockRelated = True then Visible
          If _currentState.CreditTypeID_IsStockRelated = True Then .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'PO is CONFIRMED - no changes allowed - if IsNotPendingAndIsNotConfirmed = False then ReadOnly
          If _currentState.IsNotPendingAndIsNotConfirmed = True Then .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'PO is CONFIRMED - no changes allowed - if IsNotPendingAndIsNotConfirmed = False then ReadOnly
          If _currentState.IsNotPendingAndIsNotConfirmed = True Then .CreditLinePriceTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'Credit Type Readonly when modifying existing CreditLine - if HasPurchaseOrderCreditLineID = False then Enabled
          If _currentState.HasPurchaseOrderCreditLineID = True Then .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'PO is CONFIRMED - no changes allowed - if IsNotPendingAndIsNotConfirmed = False then ReadOnly
          If _currentState.IsNotPendingAndIsNotConfirmed = True Then .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'PO is CONFIRMED - no changes allowed - if IsNotPendingAndIsNotConfirmed = False then ReadOnly
          If _currentState.IsNotPendingAndIsNotConfirmed = True Then .NotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'Is Supplier Note - will not relate to PO line - if CreditTypeID_NotStockRelated = True then Visible
          If _currentState.CreditTypeID_NotStockRelated = True Then .PurchaseOrderLineIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'Is Supplier Note - will not relate to PO line - if CreditTypeID_NotStockRelated = True then Visible
          If _currentState.CreditTypeID_NotStockRelated = True Then .PurchaseOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'PO is CONFIRMED - no changes allowed - if IsNotPendingAndIsNotConfirmed = False then ReadOnly
          If _currentState.IsNotPendingAndIsNotConfirmed = True Then .PurchaseOrderLineIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          'PO is CONFIRMED - no changes allowed - if IsNotPendingAndIsNotConfirmed = False then ReadOnly
          If _currentState.IsNotPendingAndIsNotConfirmed = True Then .PurchaseOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Visible
          ' Applied after all overrides so each control's final permission reflects every rule at
          ' once. The Cancel button is left out of both the reset and the apply.
          .CreditTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .NotesTextBox.ControlPermissions.ApplyPermissionType()
          .PurchaseOrderLineIDSelector.ControlPermissions.ApplyPermissionType()
          .PurchaseOrderLineIDSelector_Button.ControlPermissions.ApplyPermissionType()
          .CreditItemPriceTextBox.ControlPermissions.ApplyPermissionType()
          .CreditItemQtyTextBox.ControlPermissions.ApplyPermissionType()
          .CreditLinePriceTextBox.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub
    ''' <summary>
    ''' Saves through DataBinder. It exits at once unless Save is currently Enabled, or if
    ''' Main_PreSave returns False, which counts as a cancel. On success it then closes the dialog
    ''' or reloads the screen, depending on the save options, and recalculates the purchase order
    ''' totals.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim result As Boolean = True
      Dim validateResult As Boolean = True
      Dim resultRefresh As Boolean = False
      With _cfg.Fields
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub ' Cancelled
        result = _cfg.DataBinder.Main_Save()
        If result Then resultRefresh = True
        ' The nested single-line If binds Else to the inner IsCloseOnSave test. So on success,
        ' close-on-save sets DialogResult OK. Otherwise, unless reset-on-save is set, the spawn
        ' parameters get the saved credit line ID and the screen is rebuilt with that record
        ' loaded.
        If result And validateResult Then If _cfg.IsCloseOnSave Then _cfg.DialogForm.DialogResult = DialogResult.OK Else If Not _cfg.IsResetOnSave Then _cfg.IsInitialised = False : _cfg.SpawnParameters.PurchaseOrderCreditLineID = .PurchaseOrderCreditLineID : _cfg.Refresh()
        ' Totals are recalculated after any reload above, using whatever PurchaseOrderID the
        ' fields then hold.
        If resultRefresh Then _cfg.BusinessLogic.Main_PostSave()
        ' Reset-on-save rebuilds the screen from its existing spawn parameters instead of the
        ' saved ID.
        If result And validateResult AndAlso _cfg.IsResetOnSave Then _cfg.IsInitialised = False : _cfg.Refresh()
      End With
    End Sub
    ''' <summary>
    ''' Closes the dialog with Cancel at once, without any dirty check or confirmation.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
      End With
    End Sub
    ''' <summary>
    ''' Deletes only after a Yes answer. A successful delete sets DialogResult OK and then
    ''' recalculates the purchase order totals; a failed one leaves the dialog open.
    ''' </summary>
    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
          Dim result As Boolean = False
          result = _cfg.DataBinder.Delete()
          If result Then _cfg.DialogForm.DialogResult = DialogResult.OK
          If result Then _cfg.BusinessLogic.PostDelete()
        End If
      End With
    End Sub
#Region "Action Logic"
    ''' <summary>
    ''' Recalculates the purchase order totals after a save by executing PurchaseOrder_CalcTotals
    ''' with the order ID and Nothing. Returns True on success. On failure it logs the result unless
    ''' it is a validation failure, always shows the user message, and returns False. With no order
    ''' ID it only shows a message and returns False.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
      With _cfg.Fields
        Dim procResults As Common.DAL.Framework.ProcResult
        If Not .PurchaseOrderID Is Nothing Then
          Dim success As Boolean = True
          procResults = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID, Nothing)
          If Not procResults.Success Then
            success = False
            If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
            MessageBoxHelper.ShowOK(procResults.UserErrorMessage())
          End If
          Return success
        Else
          MessageBoxHelper.ShowOK("Post Save Field PurchaseOrderID is NULL")
          Return False
        End If
      End With
    End Function
    ''' <summary>
    ''' Same totals recalculation as Main_PostSave, run after a delete, with its own message when no
    ''' purchase order ID is set.
    ''' </summary>
    Friend Function PostDelete() As Boolean
      With _cfg.Fields
        Dim procResults As Common.DAL.Framework.ProcResult
        If Not .PurchaseOrderID Is Nothing Then
          Dim success As Boolean = True
          procResults = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(.PurchaseOrderID, Nothing)
          If Not procResults.Success Then
            success = False
            If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
            MessageBoxHelper.ShowOK(procResults.UserErrorMessage())
          End If
          Return success
        Else
          MessageBoxHelper.ShowOK("Post Delete Field PurchaseOrderID is NULL")
          Return False
        End If
      End With
    End Function
#End Region
  End Class

End Namespace
