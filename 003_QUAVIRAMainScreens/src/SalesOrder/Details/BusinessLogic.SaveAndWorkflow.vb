' Drives the save, cancel and workflow actions of the sales order details screen, with every step
' working through the shared `_cfg` object (its fields, data binder, custom methods and
' `Refresh`). Each save handler checks the button's permission, runs the data binder's pre-save
' and save, then calls a post-save routine that recalculates totals through data-layer procedures,
' and finally refreshes the screen. The cancel, confirm and reopen workflows each run one
' state-changing procedure, then recalculate line and order totals, then refresh. Every failed
' procedure shows its user message, and failures that are not validation errors are also logged.
' Two display helpers colour the balance and status boxes by traffic light ID and put record
' counts in the tab captions.
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Helpers


Namespace SalesOrder.Details

  Partial Public Class BusinessLogic

#Region "Save Event Handlers"

    ''' <summary>
    ''' Returns silently when the permission isn't Allowed or when pre-save fails. Order totals are
    ''' recalculated only after a successful save. If the save fails, nothing is refreshed, so the
    ''' user's edits stay on screen.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim ok As Boolean = True
      Dim reShowInvalidFieldsOnly As Boolean = True
      Dim doPostSave As Boolean = False

      With _cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Allowed Then Return

        If Not _cfg.DataBinder.Main_PreSave() Then Return

        ok = _cfg.DataBinder.Main_Save()

        If ok Then doPostSave = True

        If doPostSave Then _cfg.BusinessLogic.Main_PostSave()

        If ok And reShowInvalidFieldsOnly Then _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' The grid save's result decides how the screen is redrawn: True gives a full refresh, False
    ''' reloads only the grid and reports its errors. Totals are recalculated when the grid reports
    ''' partial success.
    ''' </summary>
    Public Sub SalesOrderLineSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim ok As Boolean = True
      Dim reShowInvalidFieldsOnly As Boolean = True
      Dim doPostSave As Boolean = False

      With _cfg.Fields

        If .SalesOrderLineSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Allowed Then Return

        If ok Then

          If reShowInvalidFieldsOnly Then
            ' reShowInvalidFieldsOnly starts True, so the grid save runs every time and its result
            ' replaces the flag.
            reShowInvalidFieldsOnly = _cfg.DataBinder.SalesOrderLineGrid_Save
          End If

          ' Partial success still triggers recalculation, so the totals include the rows that did
          ' save even when others failed.
          If .SalesOrderLineGrid.IsPartialSuccess Then doPostSave = True
          If .SalesOrderLineGrid.HasError Then
            ' For example, an ErrorCount of 2 gives "2 record(s) could not be saved. ...", which
            ' is stored on the grid and shown below.
            .SalesOrderLineGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .SalesOrderLineGrid.ErrorCount)
          Else
            .SalesOrderLineGrid.SaveErrorMessage = Nothing
          End If

        End If

        If doPostSave Then _cfg.BusinessLogic.SalesOrderLine_PostSave()

        ' ok is never set to False in this method, so only the grid save result picks the branch.
        ' A failed save reloads the grid and then shows the stored message if errors remain.
        If ok And reShowInvalidFieldsOnly Then
          _cfg.Refresh()
        Else
          If ok Then
            _cfg.DataBinder.Refresh_SalesOrderLineGrid()
            If .SalesOrderLineGrid.HasError Then MessageBoxHelper.ShowOK(.SalesOrderLineGrid.SaveErrorMessage)
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' This button needs the Editable permission type, while the other save buttons compare against
    ''' Allowed. There are two pre-save stages, the data binder and then the custom method hook, and
    ''' either one can stop the save. The post-save reuses Main_PostSave to recalculate order
    ''' totals.
    ''' </summary>
    Public Sub DeliveryDetailsSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim ok As Boolean = True
      Dim reShowInvalidFieldsOnly As Boolean = True
      Dim doPostSave As Boolean = False

      With _cfg.Fields

        If .DeliveryDetailsSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Editable Then Return

        If Not _cfg.DataBinder.DeliveryDetails_PreSave() Then Return

        Try
          ' The result is kept on _cfg.CustomMethodResult. On failure, a message is shown only
          ' when HasMessage is set; otherwise the save stops without one.
          _cfg.CustomMethodResult = _cfg.CustomMethods.DeliveryDetails_PreSave(sender, e)
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Return
          End If
        Catch ex As Exception
          ' An exception from the custom method is logged and ends the save without a message box.
          MainForm.LogCustomMethodException(ex)
          Return
        End Try

        ok = _cfg.DataBinder.DeliveryDetails_Save()

        If ok Then doPostSave = True

        If doPostSave Then _cfg.BusinessLogic.Main_PostSave()

        If ok And reShowInvalidFieldsOnly Then _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' A new order that has no SalesOrderID gets its dirty flag cleared and its permissions reset
    ''' for the Cancel interaction, and then the screen is closed. An existing order is reloaded
    ''' instead.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      With _cfg.Fields

        If Not .SalesOrderID.HasValue Then
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Cancel, Nothing)
          CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)
        Else
          _cfg.Refresh()
        End If

      End With

    End Sub

#End Region

#Region "Save Post Processors"

    ''' <summary>
    ''' If validation fails on leaving the grid, a current row that is new is deleted. An invalid
    ''' existing row is left in place.
    ''' </summary>
    Friend Sub SalesOrderLineGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

      With _cfg.Fields

        If Not SalesOrderLineGrid_IsValid() Then
          If .SalesOrderLineGrid.CurrentRow(False) IsNot Nothing Then
            If .SalesOrderLineGrid.CurrentRow(False).IsNewRow Then
              ' Remove any new rows that are in an unsaveable state
              .SalesOrderLineGrid.DeleteCurrentRow()
            End If
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Each box is first reset (no fore colour, background from traffic light 12) and then
    ''' overridden when its traffic light ID has a value. ApplyPermissionType is called after the
    ''' colours are set.
    ''' </summary>
    Friend Sub ApplyTrafficLight()

      With _cfg.Fields

        .ClientBalanceTextBox.ForeColor = Nothing
        .ClientBalanceTextBox.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

        If .ClientBalanceTrafficLightID.HasValue Then
          .ClientBalanceTextBox.ForeColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.ClientBalanceTrafficLightID.Value)
          .ClientBalanceTextBox.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.ClientBalanceTrafficLightID.Value)
        End If
        .ClientBalanceTextBox.ControlPermissions.ApplyPermissionType()

        .OrderStatusNameTextBox.ForeColor = Nothing
        .OrderStatusNameTextBox.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

        If .TrafficLightID.HasValue Then
          .OrderStatusNameTextBox.ForeColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
          .OrderStatusNameTextBox.ReadOnlyBackColor = QUAVIRA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
        End If
        .OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Saved orders show counts read from cached screen data. For example, a line count of 5 gives
    ''' "Sales Lines (F3) (5)". A Nothing count joins as an empty string, giving "Sales Lines (F3)
    ''' ()". New orders get captions with no counts.
    ''' </summary>
    Friend Sub ApplyTabCount()

      With _cfg.Fields

        If .SalesOrderID.HasValue Then

          .Tabs.SetCaption("SalesOrderLine", "Sales Lines (F3) (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALESORDERLINECOUNT) & ")")
          .Tabs.SetCaption("SalesOrderCreditLine", "Credit Items (F4) (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALESORDERCREDITLINECOUNT) & ")")
          .Tabs.SetCaption("ClientReceiptReconciliation", "Receipts (F7) (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.CLIENTRECEIPTRECONCILIATIONCOUNT) & ")")
          .Tabs.SetCaption("SalesOrderLine_Dispatch", "Dispatches (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.SALESORDERLINENONZEROCOUNT) & ")")

        Else

          .Tabs.SetCaption("SalesOrderLine", "Sales Lines (F3)")
          .Tabs.SetCaption("SalesOrderCreditLine", "Credit Items (F4)")
          .Tabs.SetCaption("ClientReceiptReconciliation", "Receipts (F7)")
          .Tabs.SetCaption("SalesOrderLine_Dispatch", "Dispatches")

        End If

      End With

    End Sub

#End Region

#Region "Workflow Methods - Cancel"

    ''' <summary>
    ''' Asks for confirmation and then cancels the order. If the cancel procedure fails, the screen
    ''' is refreshed and False is returned before any totals are recalculated. The two
    ''' recalculations that follow each run even if the other fails, and any failure makes the
    ''' result False.
    ''' </summary>
    Friend Function CancelSalesOrder() As Boolean

      With _cfg.Fields

        ' A Nothing IsPositiveTotalReceiptAmt counts as False and gives the plain question. Either
        ' branch gives a non-empty string, so the Yes/No prompt is always shown.
        Dim msg As String = String.Format("{0}", If(.IsPositiveTotalReceiptAmt.GetValueOrDefault, String.Format("There are Receipt(s) for this Sale, cancelling will refund/de-allocate all Receipts and set the Receipts total to zero for this Sale.{0}{1}Are you sure you want to continue?", vbNewLine, vbNewLine), "Are you sure you want to cancel this Sale record?"))
        ' Answering No returns False before any data changes.
        If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then Return False

        Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult

        Dim Ok As Boolean = True

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Cancel.Execute(.SalesOrderID)
        If Not procResult.Success Then
          Ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
          _cfg.Refresh()
          Return False
        End If

        ' Here the order totals are recalculated before the line totals, which is the reverse of
        ' the order used by confirm and reopen.
        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          Ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          Ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        _cfg.Refresh()

        Return Ok

      End With

    End Function

#End Region

#Region "Workflow Methods - Confirm"

    ''' <summary>
    ''' Confirms without asking the user first. A failed confirm refreshes the screen and returns
    ''' False at once. Otherwise line totals and then order totals are recalculated, each reported
    ''' on its own, and the screen is refreshed.
    ''' </summary>
    Friend Function ConfirmSalesOrder() As Boolean

      With _cfg.Fields

        Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult

        Dim ok As Boolean = True

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Confirm.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
          _cfg.Refresh()
          Return False
        End If

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        _cfg.Refresh()

        Return ok

      End With

    End Function

    ''' <summary>
    ''' Recalculates only the order totals and does not refresh the screen; both save handlers
    ''' refresh afterwards. Returns False with a message when SalesOrderID has no value.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean

      With _cfg.Fields

        If Not .SalesOrderID.HasValue Then
          MessageBoxHelper.ShowOK("Post Save Field SalesOrderID is NULL")
          Return False
        End If

        Dim ok As Boolean = True
        Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        Return ok

      End With

    End Function

#End Region

#Region "Workflow Methods - ReOpen"

    ''' <summary>
    ''' Same flow as ConfirmSalesOrder, with the reopen procedure as the step that can stop the
    ''' workflow early.
    ''' </summary>
    Friend Function ReOpenSalesOrder() As Boolean

      With _cfg.Fields

        Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult

        Dim ok As Boolean = True

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ReOpen.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
          _cfg.Refresh()
          Return False
        End If

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        _cfg.Refresh()

        Return ok

      End With

    End Function

#End Region

#Region "Workflow Methods - Calculate Amounts Post Line Save"

    ''' <summary>
    ''' Recalculates line totals and then order totals, reporting each failure on its own and
    ''' returning False if either fails. Unlike Main_PostSave, it does not check SalesOrderID. The
    ''' screen is refreshed by the caller.
    ''' </summary>
    Friend Function SalesOrderLine_PostSave() As Boolean

      With _cfg.Fields

        Dim ok As Boolean = True
        Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        If Not procResult.Success Then
          ok = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
        End If

        Return ok

      End With

    End Function

#End Region

  End Class

End Namespace
