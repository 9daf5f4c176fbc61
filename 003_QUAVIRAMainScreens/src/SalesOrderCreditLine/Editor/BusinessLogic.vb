' Drives an editor dialog for a single sales order credit line: keyboard shortcuts, button clicks,
' field change and validation handlers, and the rules that decide which controls can be edited.
' Every handler works through the shared Configuration object: it reads and writes its Fields,
' marks its DataBinder dirty, and routes failures to SetAbortAndClose and then
' MainForm.ScreenCriticalError. Choosing a sales order fills in the client and stock type, and
' those two gate the order line selector. Choosing an order line copies its prices and quantity
' into the credit fields. After a field change, Main_RefreshControlPermissions sets the Save,
' Cancel and Delete buttons, and RefreshState rebuilds a State snapshot that locks fields to
' read-only.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common.Structures

Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.CommonHelpers

Namespace SalesOrderCreditLine.Editor

''' <summary>
''' Holds no screen data of its own apart from the last State snapshot. Everything else lives on the
''' Configuration passed in, so the instance acts on whatever dialog that configuration describes.
''' </summary>
Public Class BusinessLogic

#Region "Generated Code"

  ''' <summary>
  ''' Shared screen context: fields, data binder, dialog form, spawn parameters, the IsInitialised
  ''' and IsAbortAndClose flags, and the CustomMethods hook object. Being ReadOnly, it is set once
  ''' in the constructor and never replaced.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Last snapshot built by GetState. Only RefreshState assigns it, and CurrentState exposes it
  ''' within the assembly.
  ''' </summary>
  Private _currentState As State

#Region "Constructor"

  ''' <summary>
  ''' Only stores the reference and loads nothing, so CurrentState has no snapshot until
  ''' RefreshState has run at least once.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    Me._cfg = config
  End Sub

#End Region 'Constructor

#Region "Screen Level"

  ''' <summary>
  ''' KeyDown
  ''' </summary>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Public Sub KeyDown(ByVal e As KeyEventArgs)

    ' Failures from any shortcut end up here. A ScreenDataException passes its own error type,
    ' message, parameter text and user message to SetAbortAndClose. Any other exception is passed
    ' whole, together with the fixed type 19.
    Try
      With Me._cfg
        ' F7 and F8 move focus away from the active control in opposite directions; the two calls
        ' differ only in the Boolean passed to SelectNextControl.
        If e.KeyCode = Keys.F7 Then
          Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
          ' F12 and F11 only highlight the Save or Cancel button; neither key triggers the
          ' button's action.
          Me._cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' The ElseIf above reads as Alt pressed And (key = S), because = binds tighter than And.
          ' The save only goes ahead while the Save button has Write permission: the button gets
          ' focus first, then the click handler is called with no sender or arguments.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          Me._cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' Alt+C closes the dialog only while Cancel is writable, which matches the &Cancel
          ' mnemonic that Main_RefreshControlPermissions sets while the form is dirty.
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch ex As ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Tests the shared flag on the configuration rather than a local outcome, so the
      ' critical-error screen is raised whenever IsAbortAndClose is set at the moment this handler
      ' ends.
      If Me._cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "KeyDown")
      End If
    End Try

  End Sub

#End Region 'Screen Level

#Region "Controls"

  ''' <summary>
  ''' Main_SalesOrderLineIDSelector_Button_Click
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Public Sub SalesOrderLineIDSelectorButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    ' Opens the sales order line selector as a modal dialog, filtered by the client and stock type
    ' already on this screen. ClientID_TextChanged and StockTypeID_TextChanged make this button
    ' writable only when both of those are set.
    With Me._cfg.Fields
      Dim selectorResult As ScreenResult
      Dim spawnParameters As SalesOrderLine.Selector.SpawnParameters

      spawnParameters = New SalesOrderLine.Selector.SpawnParameters()

      spawnParameters.Main_ClientID = Me._cfg.Fields.ClientID
      spawnParameters.Main_StockTypeID = Me._cfg.Fields.StockTypeID

      spawnParameters.SalesOrderLineID = Nothing
      selectorResult = MainForm.OpenDialog(GetType(SalesOrderLine.Selector.Configuration), spawnParameters)

      ' Any result other than Cancel counts as a pick, so the chosen values are read back from the
      ' selector's Fields.
      If Not selectorResult.Result = Windows.Forms.DialogResult.Cancel Then
        Dim curVal As Integer?

        ' The old ID is kept so the code can tell afterwards whether the dependent loading has to
        ' run.
        curVal = .SalesOrderLineID
        ' Events are suppressed while the ID and its display text are assigned, so those
        ' assignments raise no handlers of their own. The dependent handler is instead called
        ' explicitly below, and only when the ID actually changed.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        ' The selector's Fields object is cast so that both the chosen ID and its display text,
        ' SalesOrderLineNoText, can be read.
        .SalesOrderLineID = CType(selectorResult.Fields, SalesOrderLine.Selector.Fields).SalesOrderLineID
        .SalesOrderLineIDSelector.Value = CType(selectorResult.Fields, SalesOrderLine.Selector.Fields).SalesOrderLineNoText
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        ' The lifted <> on Integer? yields Nothing when either side is Nothing, and the If treats
        ' that as False, so the two extra clauses catch a change to or from Nothing. Example: old
        ' Nothing and new 42 gives Nothing OrElse True, so the handler runs. Old 42 and new 42
        ' gives False throughout, and nothing is reloaded.
        If curVal <> .SalesOrderLineID OrElse (curVal Is Nothing AndAlso .SalesOrderLineID IsNot Nothing) OrElse (curVal IsNot Nothing AndAlso .SalesOrderLineID Is Nothing) Then
          ' Ensure secondary control events are raised
          Me._cfg.BusinessLogic.SalesOrderLineIDSelector_TextChanged(sender, e)
        End If

      End If

    End With

  End Sub

  ''' <summary>
  ''' Main_SaveButton_Click
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    ' isSaved is overwritten by Main_Save before it is used. Nothing here sets isSaveAllowed to
    ' False, so the gates below effectively depend on isSaved alone.
    Dim isSaved As Boolean = True
    Dim isSaveAllowed As Boolean = True
    Dim isPostSave As Boolean = False

    With Me._cfg.Fields
      ' Permission is checked again here because both the button and the Alt+S shortcut in KeyDown
      ' reach this method. A button without Write permission exits before any data is touched.
      If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then Exit Sub

      ' Main_PreSave can veto the save. When it returns False, the method stops before anything is
      ' written or any flag changes.
      If Not Me._cfg.DataBinder.Main_PreSave() Then Exit Sub

      ' Only a successful Main_Save enables the post-save totals recalculation further down.
      isSaved = Me._cfg.DataBinder.Main_Save()
      If isSaved Then isPostSave = True

      If isSaved And isSaveAllowed Then
        ' A successful save has three possible outcomes. With IsCloseOnSave, the dialog closes
        ' with OK. Without it and without IsResetOnSave, the screen reloads the saved record. When
        ' IsResetOnSave is set, the refresh happens below, after the post-save step.
        If Me._cfg.IsCloseOnSave Then
          Me._cfg.DialogForm.DialogResult = DialogResult.OK
        ElseIf Not Me._cfg.IsResetOnSave Then
          ' IsInitialised is cleared before Refresh, and the saved record's ID is stored in the
          ' spawn parameters so the reload picks up that record. While IsInitialised is False,
          ' ClientID_TextChanged and StockTypeID_TextChanged leave the order line alone.
          Me._cfg.IsInitialised = False
          Me._cfg.SpawnParameters.SalesOrderCreditLineID = .SalesOrderCreditLineID
          Me._cfg.Refresh()
        End If
      End If

      ' Main_PostSave recalculates totals for the order held in Fields.SalesOrderID at the moment
      ' it runs; in the reload case that is after Refresh. Its Boolean result is not read here, so
      ' a failed recalculation shows a message but leaves the save and the dialog result as they
      ' are.
      If isPostSave Then Me._cfg.BusinessLogic.Main_PostSave()

      ' Reset-on-save refreshes without putting a record ID into the spawn parameters, so the form
      ' is rebuilt from whatever those parameters already hold. This runs after Main_PostSave, so
      ' the totals are calculated for the saved order before the fields are reset.
      If (isSaved And isSaveAllowed) AndAlso Me._cfg.IsResetOnSave Then
        Me._cfg.IsInitialised = False
        Me._cfg.Refresh()
      End If
    End With

  End Sub

  ''' <summary>
  ''' Main_CancelButton_Click
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    With Me._cfg.Fields
      ' In WinForms, assigning DialogResult on a modal form closes it. Unsaved edits are therefore
      ' dropped without any prompt from this method.
      Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With

  End Sub

  ''' <summary>
  ''' Main_DeleteButton_Click
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    With Me._cfg.Fields
      ' Asks for confirmation first; any answer other than Yes leaves the record untouched.
      If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
        Dim isDeleted As Boolean = False

        ' Only a successful delete closes the dialog with OK and then calls PostDelete. PostDelete
        ' reads SalesOrderID from the fields still on screen to recalculate the order totals.
        isDeleted = Me._cfg.DataBinder.Delete()
        If isDeleted Then Me._cfg.DialogForm.DialogResult = DialogResult.OK
        If isDeleted Then Me._cfg.BusinessLogic.PostDelete()
      End If
    End With

  End Sub

#End Region 'Controls

#Region "Field Level"

''' <summary>
''' Main_SalesOrderID_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub SalesOrderID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Copies header values from the chosen sales order into this screen, each through its own
  ' SalesOrder.Get lookup. With no order, every target is reset; PriceHasVAT becomes False because
  ' it is not nullable.
  Try
    With Me._cfg.Fields
      If .SalesOrderID IsNot Nothing Then
        .ClientID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTID, True)
      Else
        .ClientID = Nothing
      End If
      ' ClientID_TextChanged runs before StockTypeID is reloaded, so at this point it still sees
      ' the previous stock type when it gates the selector button. StockTypeID_TextChanged below
      ' repeats the same test with both values current, and both handlers clear the chosen order
      ' line once the screen is initialised.
      ClientID_TextChanged(sender, e)
      If .SalesOrderID IsNot Nothing Then
        .DispatchLocationID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DISPATCHLOCATIONID, True)
      Else
        .DispatchLocationID = Nothing
      End If
      If .SalesOrderID IsNot Nothing Then
        .PriceHasVAT = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.PRICEHASVAT, True)
      Else
        .PriceHasVAT = False
      End If
      If .SalesOrderID IsNot Nothing Then
        .StockTypeID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.STOCKTYPEID, True)
      Else
        .StockTypeID = Nothing
      End If
      StockTypeID_TextChanged(sender, e)
      If .SalesOrderID IsNot Nothing Then
        ' Client name and order date only go to their text boxes' Value and have no Fields
        ' property here.
        .ClientNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.CLIENTNAME, True)
      Else
        .ClientNameTextBox.Value = Nothing
      End If
      If .SalesOrderID IsNot Nothing Then
        .OrderDateTimeTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of DateTime?)(Silos.SalesOrder.Fields.ADDEDDATETIME, True)
      Else
        .OrderDateTimeTextBox.Value = Nothing
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "SalesOrderID_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditTypeIDComboBox_SelectedValueChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Changing the credit type clears the five amount fields, the order line and the rotation number
  ' whatever the new selection is, because each pair of Is Nothing and IsNot Nothing tests covers
  ' both cases. The notes are cleared only when the selection becomes empty. Example: switching
  ' from one type to another keeps both notes but clears the amounts and the line.
  Try
    With Me._cfg.Fields
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .CreditItemPriceTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        .CreditItemPriceTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .CreditItemQtyTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        .CreditItemQtyTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .CreditLinePriceExcVATTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        .CreditLinePriceExcVATTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .CreditLinePriceIncVATTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        .CreditLinePriceIncVATTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .CreditLinePriceVATTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        .CreditLinePriceVATTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .NotesTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .PrivateNotesTextBox.Value = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        ' After SalesOrderLineID is cleared, the data binder is asked to set the selector's
        ' display value so that the selector's text follows the cleared ID.
        .SalesOrderLineID = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        Me._cfg.DataBinder.SalesOrderLineIDSelector_SetDisplayValue()
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        .SalesOrderLineID = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        Me._cfg.DataBinder.SalesOrderLineIDSelector_SetDisplayValue()
      End If
      If .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        .RotationNoUnboundComboBox.SelectedValue = Nothing
      End If
      If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
        .RotationNoUnboundComboBox.SelectedValue = Nothing
      End If
      ' After the clearing, the form is marked dirty and both permission layers are recomputed:
      ' Main_RefreshControlPermissions for the buttons, and RefreshState for the field locks that
      ' depend on the credit type's flags.
      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
      RefreshState()

      ' CustomMethods provides an extension point for this event, and its result is also kept on
      ' the configuration in CustomMethodResult. A result flagged as a screen data exception is
      ' rethrown so that the Catch below aborts and closes the screen. A plain message is only
      ' shown, and the handler then finishes normally.
      Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CreditTypeIDComboBox_SelectedValueChanged(sender, e)
      If Me._cfg.CustomMethodResult.IsScreenDataException Then
        Throw New ScreenDataException(Me._cfg.CustomMethodResult)
      End If
      If Me._cfg.CustomMethodResult.HasMessage Then
        MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
      End If

    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditTypeIDComboBox_SelectedValueChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_NotesTextBox_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' An edit to the notes only marks the form dirty and refreshes the buttons. GetState reads
  ' nothing from the notes, so RefreshState is not needed.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "NotesTextBox_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_PrivateNotesTextBox_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub PrivateNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Works like NotesTextBox_TextChanged: it sets the dirty flag and refreshes the buttons, nothing
  ' more.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "PrivateNotesTextBox_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_ClientID_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub ClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Runs whenever the client changes, including when called from SalesOrderID_TextChanged. Once
  ' the screen is initialised, a new client clears both the chosen order line ID and the selector
  ' text. During loading, while IsInitialised is False, both are kept, so a saved line is not
  ' wiped.
  Try
    With Me._cfg.Fields
      If Me._cfg.IsInitialised Then
        .SalesOrderLineID = Nothing
        .SalesOrderLineIDSelector.Value = Nothing
      End If
      ' The selector button becomes writable only when client and stock type are both set, which
      ' matches the two filters the selector dialog is opened with. Example: ClientID 12 with
      ' StockTypeID Nothing gives Read.
      If .ClientID IsNot Nothing And .StockTypeID IsNot Nothing Then
        .SalesOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write
      Else
        .SalesOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Read
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "ClientID_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_StockTypeID_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub StockTypeID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Mirrors ClientID_TextChanged: it clears the order line after initialisation and applies the
  ' same two-field rule to the selector button, so whichever of the two values changes last
  ' decides the button's state.
  Try
    With Me._cfg.Fields
      If Me._cfg.IsInitialised Then
        .SalesOrderLineID = Nothing
        .SalesOrderLineIDSelector.Value = Nothing
      End If
      If .ClientID IsNot Nothing And .StockTypeID IsNot Nothing Then
        .SalesOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Write
      Else
        .SalesOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Read
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "StockTypeID_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_SalesOrderLineIDSelector_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub SalesOrderLineIDSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Loads credit defaults from the chosen sales order line, reading the line through a separate
  ' SalesOrderLine.Get call in each block. With no line, every target ends up as Nothing, so the
  ' leading clears and the Else branches below reach the same result. The rotation number is
  ' cleared in both cases.
  Try
    With Me._cfg.Fields
      If .SalesOrderLineID Is Nothing Then
        .CreditItemPriceTextBox.Value = Nothing
      End If
      If .SalesOrderLineID Is Nothing Then
        .CreditItemQtyTextBox.Value = Nothing
      End If
      If .SalesOrderLineID Is Nothing Then
        .CreditLinePriceExcVATTextBox.Value = Nothing
      End If
      If .SalesOrderLineID Is Nothing Then
        .CreditLinePriceIncVATTextBox.Value = Nothing
      End If
      If .SalesOrderLineID Is Nothing Then
        .CreditLinePriceVATTextBox.Value = Nothing
      End If
      If .SalesOrderLineID Is Nothing Then
        .NotesTextBox.Value = Nothing
      End If
      If .SalesOrderLineID Is Nothing Then
        .PrivateNotesTextBox.Value = Nothing
      End If
      If .SalesOrderLineID Is Nothing Then
        .RotationNoUnboundComboBox.SelectedValue = Nothing
      End If
      If .SalesOrderLineID IsNot Nothing Then
        .RotationNoUnboundComboBox.SelectedValue = Nothing
      End If
      If .SalesOrderLineID IsNot Nothing Then
        ' ProductID and VATRate are set only on Fields; no control on this screen shows them.
        .ProductID = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.PRODUCTID, True)
      Else
        .ProductID = Nothing
      End If
      If .SalesOrderLineID IsNot Nothing Then
        .VATRate = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.VATRATE, True)
      Else
        .VATRate = Nothing
      End If
      If .SalesOrderLineID IsNot Nothing Then
        .CreditItemPriceTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMPRICE, True)
      Else
        .CreditItemPriceTextBox.Value = Nothing
      End If
      ' Each copied amount is followed by a direct call to its TextChanged handler, which marks
      ' the form dirty and refreshes the buttons. This happens for price, quantity, excluding VAT,
      ' including VAT and VAT, in that order.
      CreditItemPriceTextBox_TextChanged(sender, e)
      If .SalesOrderLineID IsNot Nothing Then
        .CreditItemQtyTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMQTY, True)
      Else
        .CreditItemQtyTextBox.Value = Nothing
      End If
      CreditItemQtyTextBox_TextChanged(sender, e)
      If .SalesOrderLineID IsNot Nothing Then
        .CreditLinePriceExcVATTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LINEPRICEEXCVAT, True)
      Else
        .CreditLinePriceExcVATTextBox.Value = Nothing
      End If
      CreditLinePriceExcVATTextBox_TextChanged(sender, e)
      If .SalesOrderLineID IsNot Nothing Then
        .CreditLinePriceIncVATTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LINEPRICEINCVAT, True)
      Else
        .CreditLinePriceIncVATTextBox.Value = Nothing
      End If
      CreditLinePriceIncVATTextBox_TextChanged(sender, e)
      If .SalesOrderLineID IsNot Nothing Then
        .CreditLinePriceVATTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LINEPRICEVAT, True)
      Else
        .CreditLinePriceVATTextBox.Value = Nothing
      End If
      CreditLinePriceVATTextBox_TextChanged(sender, e)
      If .SalesOrderLineID IsNot Nothing Then
        ' Product name is display only: it gets no TextChanged call and Main_IsValid does not
        ' check it.
        .ProductFullNameTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False).GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.PRODUCTFULLNAME, True)
      Else
        .ProductFullNameTextBox.Value = Nothing
      End If


      ' Final dirty mark, button refresh and state rebuild. RefreshState has to come after the
      ' load because GetState reads SalesOrderLineID for its line-related flags.
      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
      RefreshState()

      ' The custom hook runs last, once all values are in place, with the same abort-or-message
      ' handling as the credit type handler.
      Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.SalesOrderLineIDSelector_TextChanged(sender, e)
      If Me._cfg.CustomMethodResult.IsScreenDataException Then
        Throw New ScreenDataException(Me._cfg.CustomMethodResult)
      End If
      If Me._cfg.CustomMethodResult.HasMessage Then
        MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
      End If

    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "SalesOrderLineIDSelector_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditItemPriceTextBox_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditItemPriceTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Typing a price only marks the form dirty and refreshes the buttons. Recalculation waits for
  ' CreditItemPriceTextBox_Validated, which WinForms raises when focus leaves the box.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditItemPriceTextBox_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditItemQtyTextBox_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditItemQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Marks the form dirty and refreshes the buttons. The quantity is recalculated later, in
  ' CreditItemQtyTextBox_Validated.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditItemQtyTextBox_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditLinePriceExcVATTextBox_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditLinePriceExcVATTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Marks the form dirty and refreshes the buttons. Its hook runs from
  ' CreditLinePriceExcVATTextBox_Validated.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditLinePriceExcVATTextBox_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditLinePriceIncVATTextBox_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditLinePriceIncVATTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Marks the form dirty and refreshes the buttons. Its hook runs from
  ' CreditLinePriceIncVATTextBox_Validated.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditLinePriceIncVATTextBox_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditLinePriceVATTextBox_TextChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditLinePriceVATTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Marks the form dirty and refreshes the buttons. Its hook runs from
  ' CreditLinePriceVATTextBox_Validated.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditLinePriceVATTextBox_TextChanged")
    End If
  End Try

End Sub

''' <summary>
''' Main_RotationNoUnboundComboBox_SelectedValueChanged
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub RotationNoUnboundComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Marks the form dirty, refreshes the buttons, then passes the change to the custom hook. Unlike
  ' the credit type and order line handlers, it does not call RefreshState, because GetState reads
  ' nothing from the rotation number.
  Try
    With Me._cfg.Fields

      Me._cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.FieldChange)
      Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.RotationNoUnboundComboBox_SelectedValueChanged(sender, e)
      If Me._cfg.CustomMethodResult.IsScreenDataException Then
        Throw New ScreenDataException(Me._cfg.CustomMethodResult)
      End If
      If Me._cfg.CustomMethodResult.HasMessage Then
        MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
      End If

    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "RotationNoUnboundComboBox_SelectedValueChanged")
    End If
  End Try

End Sub

#End Region 'Field Level

#Region "Textbox Validated"

''' <summary>
''' Main_CreditItemPriceTextBox_Validated
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditItemPriceTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Runs the shared CalcCreditLinePrice hook only when the price text differs from the text last
  ' accepted, so tabbing through an unchanged box does nothing. ResetPrevText then records the
  ' current text as accepted; if the hook throws, that step is skipped.
  Try
    With Me._cfg.Fields
      If .CreditItemPriceTextBox.HasTextChanged Then

        Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CalcCreditLinePrice(sender, e)
        If Me._cfg.CustomMethodResult.IsScreenDataException Then
          Throw New ScreenDataException(Me._cfg.CustomMethodResult)
        End If
        If Me._cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
        End If

        .CreditItemPriceTextBox.ResetPrevText()
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditItemPriceTextBox_Validated")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditItemQtyTextBox_Validated
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditItemQtyTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Quantity uses the same CalcCreditLinePrice hook as item price, so a change to either one feeds
  ' the same calculation; the change gate and reset work the same way.
  Try
    With Me._cfg.Fields
      If .CreditItemQtyTextBox.HasTextChanged Then

        Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CalcCreditLinePrice(sender, e)
        If Me._cfg.CustomMethodResult.IsScreenDataException Then
          Throw New ScreenDataException(Me._cfg.CustomMethodResult)
        End If
        If Me._cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
        End If

        .CreditItemQtyTextBox.ResetPrevText()
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditItemQtyTextBox_Validated")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditLinePriceExcVATTextBox_Validated
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditLinePriceExcVATTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Each of the three line amounts has its own hook instead of CalcCreditLinePrice. The change
  ' gate and ResetPrevText work as they do for the price box.
  Try
    With Me._cfg.Fields
      If .CreditLinePriceExcVATTextBox.HasTextChanged Then

        Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CreditLinePriceExcVATTextBox_Validated(sender, e)
        If Me._cfg.CustomMethodResult.IsScreenDataException Then
          Throw New ScreenDataException(Me._cfg.CustomMethodResult)
        End If
        If Me._cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
        End If

        .CreditLinePriceExcVATTextBox.ResetPrevText()
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditLinePriceExcVATTextBox_Validated")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditLinePriceIncVATTextBox_Validated
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditLinePriceIncVATTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Same gate, hook call and reset as the excluding-VAT box, using the including-VAT hook.
  Try
    With Me._cfg.Fields
      If .CreditLinePriceIncVATTextBox.HasTextChanged Then

        Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CreditLinePriceIncVATTextBox_Validated(sender, e)
        If Me._cfg.CustomMethodResult.IsScreenDataException Then
          Throw New ScreenDataException(Me._cfg.CustomMethodResult)
        End If
        If Me._cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
        End If

        .CreditLinePriceIncVATTextBox.ResetPrevText()
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditLinePriceIncVATTextBox_Validated")
    End If
  End Try

End Sub

''' <summary>
''' Main_CreditLinePriceVATTextBox_Validated
''' </summary>
''' <param name="sender"></param>
''' <param name="e"></param>
''' <remarks></remarks>
Public Sub CreditLinePriceVATTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

  ' Same gate, hook call and reset as the other line amounts, using the VAT hook.
  Try
    With Me._cfg.Fields
      If .CreditLinePriceVATTextBox.HasTextChanged Then

        Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CreditLinePriceVATTextBox_Validated(sender, e)
        If Me._cfg.CustomMethodResult.IsScreenDataException Then
          Throw New ScreenDataException(Me._cfg.CustomMethodResult)
        End If
        If Me._cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
        End If

        .CreditLinePriceVATTextBox.ResetPrevText()
      End If
    End With

  Catch ex As ScreenDataException
    Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
  Catch ex As Exception
    Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
  Finally
    If Me._cfg.IsAbortAndClose Then
      MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "CreditLinePriceVATTextBox_Validated")
    End If
  End Try

End Sub

#End Region 'Textbox Validated

#Region "Control Permissions"

  ''' <summary>
  ''' Main_RefreshControlPermissions
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

    ' Static keeps lastIsDirty between calls on this instance, starting at False, so the block
    ' below runs only when the dirty flag flips.
    Static lastIsDirty As Boolean
    Dim saveAllowNoEdit As PermissionType
    Dim saveNotAllowNoEdit As PermissionType

    With Me._cfg.Fields
      Dim curDirtyFlag As Boolean
      Dim formIsValid As Boolean

      curDirtyFlag = Me._cfg.DataBinder.IsDirty
      formIsValid = True

      ' Validity is recomputed on every call, not only when the dirty flag changes, because a
      ' required field can become empty while the form is already dirty.
      If Not Main_IsValid() Then formIsValid = False

      If curDirtyFlag <> lastIsDirty Then

        lastIsDirty = curDirtyFlag

        If curDirtyFlag Then
          saveAllowNoEdit = PermissionType.Read
          saveNotAllowNoEdit = PermissionType.EditOnly
        Else
          saveAllowNoEdit = PermissionType.Write
          saveNotAllowNoEdit = PermissionType.Write
        End If

      End If

      ' Save becomes writable only when there are unsaved changes and Main_IsValid passes;
      ' otherwise it is EditOnly. Example: a dirty form whose VAT amount box is empty keeps Save
      ' at EditOnly.
      If (curDirtyFlag AndAlso formIsValid) Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.EditOnly
      End If

      ' While the form is dirty, Cancel shows &Cancel; the ampersand makes Alt+C its mnemonic,
      ' which matches KeyDown. ResetCaption restores the default caption once the form is clean.
      If curDirtyFlag Then
        .MainCancelButton.Caption = "&Cancel"
      Else
        .MainCancelButton.ResetCaption()
      End If

      ' This method always makes Cancel writable at the modal layer. Delete is writable only once
      ' the record has a SalesOrderCreditLineID.
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
      If .SalesOrderCreditLineID IsNot Nothing Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Write
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.EditOnly
      End If
    End With
  End Sub

#End Region 'Control Permissions

#Region "State"

  ''' <summary>
  ''' Returns the snapshot from the last RefreshState call. It is not recomputed on read, so it can
  ''' lag behind fields changed since then.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  ''' <summary>
  ''' Main_IsValid
  ''' </summary>
  ''' <remarks></remarks>
  Public Function Main_IsValid() As Boolean
    ' Checks the required fields in this order: sales order, credit type, item price, item
    ' quantity, then the three line amounts. The first empty one returns False. Notes, order line
    ' and rotation number are not checked.
    With Me._cfg.Fields
      If .SalesOrderID Is Nothing Then
        Return False
      ElseIf .CreditTypeIDComboBox.SelectedValue Is Nothing Then
        Return False
      ElseIf .CreditItemPriceTextBox.Value Is Nothing Then
        Return False
      ElseIf .CreditItemQtyTextBox.Value Is Nothing Then
        Return False
      ElseIf .CreditLinePriceExcVATTextBox.Value Is Nothing Then
        Return False
      ElseIf .CreditLinePriceIncVATTextBox.Value Is Nothing Then
        Return False
      ElseIf .CreditLinePriceVATTextBox.Value Is Nothing Then
        Return False
      Else
        Return True
      End If
    End With
  End Function

  ''' <summary>
  ''' GetState
  ''' </summary>
  ''' <remarks></remarks>
  Protected Function GetState() As State
    ' Builds a State from twelve positional Booleans computed from the current fields, so their
    ' order must match the State constructor. Each flag read from the selected credit type row
    ' counts as True when nothing is selected, because of the OrElse. The same OrElse also keeps
    ' SelectedDataRow from being read with no selection.
    With Me._cfg.Fields
      ' The second and third arguments test ISNOTSTOCKRELATED against False and True, which gives
      ' opposite flags when a type is selected. The line-required flag needs no order line
      ' together with either no credit type or a type that requires a line. The last flag is True
      ' whenever StockTypeID is not an exact match for 3.
      Return New State(.SalesOrderCreditLineID Is Nothing,
                                        .CreditTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.CreditTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.CreditType_SalesOrderAction.Fields.ISDELIVERY), True),
                                        .CreditTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.CreditTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.CreditType_SalesOrderAction.Fields.ISNOTSTOCKRELATED), False),
                                        .CreditTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.CreditTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.CreditType_SalesOrderAction.Fields.ISNOTSTOCKRELATED), True),
                                        .CreditTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.CreditTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.CreditType_SalesOrderAction.Fields.ISPRICECORRECTION), True),
                                        .SalesOrderCreditLineID IsNot Nothing,
                                        .CreditTypeIDComboBox.SelectedValue Is Nothing,
                                        .SalesOrderLineID Is Nothing,
                                        GeneralHelpers.ExactMatch(.IsCancelled, True),
                                        GeneralHelpers.ExactMatch(.IsConfirmed, True),
                                        .SalesOrderLineID Is Nothing AndAlso (.CreditTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.CreditTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.CreditType_SalesOrderAction.Fields.ISRELATEDORDERLINEREQ), True)),
                                        Not GeneralHelpers.ExactMatch(.StockTypeID, 3))
    End With
  End Function

  ''' <summary>
  ''' RefreshState
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RefreshState()

    ' Recomputes the field locks from scratch. First, every managed control's state permission is
    ' reset; then each State flag that applies sets it to Read; only after that are the
    ' permissions applied. Every rule sets only Read, so the order of the If lines does not matter
    ' and any single matching flag is enough.
    Try
      With Me._cfg.Fields
        ' The snapshot is taken first so that every rule below sees one consistent set of flags,
        ' and so that CurrentState matches what was applied.
        _currentState = GetState()

        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .CreditTypeIDComboBox.ControlPermissions.ResetState()
        .NotesTextBox.ControlPermissions.ResetState()
        .PrivateNotesTextBox.ControlPermissions.ResetState()
        .SalesOrderLineIDSelector.ControlPermissions.ResetState()
        .SalesOrderLineIDSelector_Button.ControlPermissions.ResetState()
        .CreditItemPriceTextBox.ControlPermissions.ResetState()
        .CreditItemQtyTextBox.ControlPermissions.ResetState()
        .CreditLinePriceExcVATTextBox.ControlPermissions.ResetState()
        .CreditLinePriceIncVATTextBox.ControlPermissions.ResetState()
        .CreditLinePriceVATTextBox.ControlPermissions.ResetState()
        .RotationNoUnboundComboBox.ControlPermissions.ResetState()

        ' Item price and both notes boxes lock on HasNoCreditTypeID, IsCancelled, IsConfirmed or
        ' IsRelatedOrderLineReq. Quantity and the three line amounts lock on those same four flags
        ' and also on CreditTypeID_IsDelivery, which does not affect the item price.
        If _currentState.HasNoCreditTypeID Then .CreditItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .CreditItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .CreditItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsRelatedOrderLineReq Then .CreditItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.CreditTypeID_IsDelivery Then .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsRelatedOrderLineReq Then .CreditItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.CreditTypeID_IsDelivery Then .CreditLinePriceExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .CreditLinePriceExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .CreditLinePriceExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .CreditLinePriceExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsRelatedOrderLineReq Then .CreditLinePriceExcVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.CreditTypeID_IsDelivery Then .CreditLinePriceIncVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .CreditLinePriceIncVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .CreditLinePriceIncVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .CreditLinePriceIncVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsRelatedOrderLineReq Then .CreditLinePriceIncVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.CreditTypeID_IsDelivery Then .CreditLinePriceVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        ' Of all the fields, only the VAT amount also locks on CreditTypeID_IsNotNotStockRelated.
        If _currentState.CreditTypeID_IsNotNotStockRelated Then .CreditLinePriceVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .CreditLinePriceVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .CreditLinePriceVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .CreditLinePriceVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsRelatedOrderLineReq Then .CreditLinePriceVATTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        ' The credit type combo locks on Edit, IsCancelled or IsConfirmed, but not on the flags
        ' taken from the credit type itself.
        If _currentState.Edit Then .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .CreditTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsRelatedOrderLineReq Then .NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .PrivateNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .PrivateNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .PrivateNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsRelatedOrderLineReq Then .PrivateNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
        ' The order line selector and its button lock together on delivery, not-stock-related,
        ' Edit, no credit type, cancelled or confirmed. This is only the state layer;
        ' ClientID_TextChanged separately sets the button's dependency permission from client and
        ' stock type.
        If _currentState.CreditTypeID_IsDelivery Then .SalesOrderLineIDSelector.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.CreditTypeID_IsDelivery Then .SalesOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.CreditTypeID_IsNotStockRelated Then .SalesOrderLineIDSelector.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.CreditTypeID_IsNotStockRelated Then .SalesOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.Edit Then .SalesOrderLineIDSelector.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.Edit Then .SalesOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .SalesOrderLineIDSelector.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .SalesOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .SalesOrderLineIDSelector.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .SalesOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .SalesOrderLineIDSelector.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .SalesOrderLineIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Read
        ' The rotation number has the most conditions. At this layer it is editable only when all
        ' seven flags are False, including HasNoSalesOrderLineID and StockTypeID_NotBonded.
        If _currentState.CreditTypeID_IsPriceCorrection Then .RotationNoUnboundComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.Edit Then .RotationNoUnboundComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoCreditTypeID Then .RotationNoUnboundComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.HasNoSalesOrderLineID Then .RotationNoUnboundComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsCancelled Then .RotationNoUnboundComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.IsConfirmed Then .RotationNoUnboundComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
        If _currentState.StockTypeID_NotBonded Then .RotationNoUnboundComboBox.ControlPermissions.StatePermissionType = PermissionType.Read

        ' A cancelled or confirmed line also locks Save and Delete at the state layer.
        ' Main_RefreshControlPermissions sets their modal layer separately, and Cancel is not
        ' managed here at all.
        If _currentState.IsCancelled Then
          .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
          .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Read
        End If
        If _currentState.IsConfirmed Then
          .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
          .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Read
        End If

        ' Applying comes after all the rules, so each control is updated once, after its state
        ' permission is final.
        .CreditTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .PrivateNotesTextBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderLineIDSelector.ControlPermissions.ApplyPermissionType()
        .SalesOrderLineIDSelector_Button.ControlPermissions.ApplyPermissionType()
        .CreditItemPriceTextBox.ControlPermissions.ApplyPermissionType()
        .CreditItemQtyTextBox.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceIncVATTextBox.ControlPermissions.ApplyPermissionType()
        .CreditLinePriceVATTextBox.ControlPermissions.ApplyPermissionType()
        .RotationNoUnboundComboBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As ScreenDataException
      Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If Me._cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me._cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "RefreshState")
      End If
    End Try

  End Sub

#End Region 'State

#Region "Post Save"

  ''' <summary>
  ''' Main_PostSave
  ''' </summary>
  ''' <remarks></remarks>
  Friend Function Main_PostSave() As Boolean

    ' Recalculates the parent order's totals after a save by running SalesOrder_CalcTotals for
    ' Fields.SalesOrderID. A missing order ID shows a message and returns False without calling
    ' the procedure.
    With Me._cfg.Fields
      Dim procResult As ProcResult
      Dim isSuccess As Boolean

      If .SalesOrderID Is Nothing Then
        MessageBoxHelper.ShowOK("Post Save Field SalesOrderID is NULL", False)
        Return False
      Else
        isSuccess = True
        procResult = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        ' On failure, the error is logged only when IsNotValidation is set, but the user error
        ' message is shown for every failure and False is returned.
        If Not procResult.Success Then
          isSuccess = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "Main_PostSave")
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If
        Return isSuccess
      End If
    End With

  End Function

  ''' <summary>
  ''' PostDelete
  ''' </summary>
  ''' <remarks></remarks>
  Friend Function PostDelete() As Boolean

    ' Runs the same totals recalculation after a delete. DeleteButton_Click calls it once the
    ' delete has succeeded, so it relies on the deleted line's SalesOrderID still being on the
    ' fields.
    With Me._cfg.Fields
      Dim procResult As ProcResult
      Dim isSuccess As Boolean

      If .SalesOrderID Is Nothing Then
        MessageBoxHelper.ShowOK("Post Delete Field SalesOrderID is NULL", False)
        Return False
      Else
        isSuccess = True
        procResult = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
        ' Failure handling matches Main_PostSave; the only difference is the method name passed to
        ' the error log.
        If Not procResult.Success Then
          isSuccess = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\BusinessLogic.vb", "PostDelete")
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If
        Return isSuccess
      End If
    End With

  End Function

#End Region 'Post Save

#End Region 'Generated Code

End Class

End Namespace
