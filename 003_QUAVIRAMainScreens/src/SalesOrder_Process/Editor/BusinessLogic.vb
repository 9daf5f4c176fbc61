' Runs the logic behind a sales order editor screen: keyboard shortcuts, reactions to control
' changes, permission and state rules, and save and cancel. Every object it touches is reached
' through the shared Configuration held in _cfg, including fields, data binder, custom methods,
' dialog form and the abort-and-close flag. Change handlers mark the binder dirty, refresh modal
' permissions and, where a value feeds a state flag, call RefreshState, which rebuilds a State
' snapshot and locks dependent controls. Failures become a pending abort-and-close that each
' handler's Finally block reports through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base.Configuration
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures


Namespace SalesOrder_Process.Editor
Public Class BusinessLogic


#Region " Constructor "

  ''' <summary>
  ''' Set once in the constructor; every method below reads fields, the data binder, custom methods
  ''' and the dialog form through it, so it must be a fully built Configuration before any handler
  ''' runs.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region


#Region " Properties "

  ''' <summary>
  ''' Holds the snapshot from the most recent RefreshState call; until that runs it is the default
  ''' State value.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

#End Region


#Region " Key Down "

  ''' <summary>
  ''' Each key branch returns at once, so only the first match acts. F7 and F8 both call
  ''' SelectNextControl from the active control and differ only in the False or True second
  ''' argument. F12 and F11 only highlight the buttons. Alt+S and Alt+C act only when the button's
  ''' current permission is Editing, and they return even when it is not, so the key press does
  ''' nothing further.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          Return
        End If
        If e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          Return
        End If
        If e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
          Return
        End If
        ' Comparison binds tighter than And in Visual Basic, so this reads as Alt held and the key
        ' code being S.
        If e.Alt And e.KeyCode = Keys.S Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editing Then
            .Fields.MainSaveButton.Select()
            ' Null sender and args are passed because the save handler reads neither; it repeats
            ' the Editing check itself.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          Return
        End If
        If e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
          Return
        End If
        If e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editing Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Return
        End If
      End With
    Catch ex As ScreenDataException
      ' ScreenDataException carries its own error type, parameter text and user message, which are
      ' passed through unchanged; any other exception is recorded under the fixed error type 19
      ' with the exception itself.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Runs after either catch, or after normal completion if the flag was already set, so a
      ' pending abort is reported exactly here.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

#End Region


#Region " Control Events "


#Region " Textboxes "

  ''' <summary>
  ''' Rebuilds the tasting-notes contact list for the newly entered client. The old selection is
  ''' cleared first because it belongs to the previous client's list. With no client the combo is
  ''' locked through its dependency permission instead of being filled.
  ''' </summary>
  Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        .TastingNotesContactIDComboBox.SelectedValue = Nothing
        If .ClientID.HasValue Then
          .TastingNotesContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editing
          ' The second argument is True when the order has no SalesOrderID yet, i.e. when a new
          ' order is being added.
          SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, Not .SalesOrderID.HasValue)
          ' A failed list load is turned into a ScreenDataException, which the catch below
          ' converts into an abort and close of the screen.
          If Not SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM)
          ' The flag is raised only around Initialize and lowered straight after, so filling the
          ' combo does not count as a user change.
          WFSV.IsSuppressEvents = True
          .TastingNotesContactIDComboBox.Initialize(SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTID, QUAVIRA.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTNAMEANDEMAIL)
          WFSV.IsSuppressEvents = False
        Else
          .TastingNotesContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

#End Region


#Region " Comboboxes "

  ''' <summary>
  ''' The communication type feeds no State flag, so only the dirty mark and modal permissions are
  ''' refreshed, not RefreshState.
  ''' </summary>
  Public Sub CommTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

#End Region


#Region " Checkboxes "

  ''' <summary>
  ''' Same pattern as the other checkboxes below: mark dirty, refresh modal permissions, then let
  ''' the custom SetSaveButtonState decide the save button. A result flagged as a screen data
  ''' exception is thrown so the catch aborts the screen; otherwise any message is shown in an OK
  ''' box.
  ''' </summary>
  Public Sub IsAddToClientInvoiceSummaryCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  Public Sub IsGiftFormatCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Unchecking clears the dispatch-note and invoice checkboxes first, because GetState then
  ''' reports IsNotMarkAllItemsAsDispatched (unless the order is duty only) and RefreshState locks
  ''' both; clearing them avoids leaving a value the user can no longer change.
  ''' </summary>
  Public Sub IsMarkAllItemsAsDispatchedCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Not .IsMarkAllItemsAsDispatchedCheckBox.IsChecked Then .IsPrintDispatchNoteCheckBox.IsChecked = False
        If Not .IsMarkAllItemsAsDispatchedCheckBox.IsChecked Then .IsPrintEmailInvoiceCheckBox.IsChecked = False
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
        ' Needed here because this checkbox feeds IsNotMarkAllItemsAsDispatched; it must run
        ' before SetSaveButtonState so the custom method sees the new locks.
        RefreshState()
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  Public Sub IsPrintDispatchNoteCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  Public Sub IsPrintEmailInvoiceCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Unchecking clears gift format and the tasting-notes contact, the two controls that
  ''' IsNotPrintEmailTastingNotes locks in RefreshState.
  ''' </summary>
  Public Sub IsPrintEmailTastingNotesCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Not .IsPrintEmailTastingNotesCheckBox.IsChecked Then .IsGiftFormatCheckBox.IsChecked = False
        If Not .IsPrintEmailTastingNotesCheckBox.IsChecked Then .TastingNotesContactIDComboBox.SelectedValue = Nothing
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
        RefreshState()
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

#End Region


#Region " Lookup Comboboxes "

  ''' <summary>
  ''' The payment method feeds IsAnonymousNotFullyPaid, so RefreshState runs before the two custom
  ''' methods. They run in order; if SetSaveButtonState yields a screen data exception, the
  ''' payment-method custom method is never reached.
  ''' </summary>
  Public Sub PaymentMethodComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
        RefreshState()
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        _cfg.CustomMethodResult = _cfg.CustomMethods.PaymentMethodComboBox_SelectedValueChanged(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Copies the chosen contact's email address and short name into the fields, or clears both when
  ''' nothing is selected. The contact is fetched twice, once per value, and the fetch result's
  ''' Success is not checked before GetSingleValue.
  ''' </summary>
  Public Sub TastingNotesContactIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .TastingNotesContactIDComboBox.SelectedValue.HasValue Then
          .TastingNotesContactEmailAddress = RENNONOR.DataLayer.Contact.Get(Nothing, .TastingNotesContactIDComboBox.SelectedValue).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.EMAILADDRESS)
        Else
          .TastingNotesContactEmailAddress = Nothing
        End If
        If .TastingNotesContactIDComboBox.SelectedValue.HasValue Then
          .TastingNotesContactName = RENNONOR.DataLayer.Contact.Get(Nothing, .TastingNotesContactIDComboBox.SelectedValue).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTSHORTNAME)
        Else
          .TastingNotesContactName = Nothing
        End If
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.DataControl)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

#End Region


#End Region


#Region " Permissions And State "

  ''' <summary>
  ''' With isModal and isSaveAllowed both fixed to True, every call ends with the save button's
  ''' modal permission at Editing, the cancel caption set to "&amp;Cancel", and cancel at Editing.
  ''' The ampersand makes C the access key, matching the Alt+C handling in KeyDown.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
    Dim editPermissionType As PermissionType
    Dim viewPermissionType As PermissionType
    ' Static, so it survives between calls; it starts False, so only the first call enters the
    ' branch below while isModal stays True.
    Static isLastModal As Boolean
    With _cfg.Fields
      Dim isModal As Boolean = True
      Dim isSaveAllowed As Boolean = True
      If isModal <> isLastModal Then
        isLastModal = isModal
        If isModal Then
          editPermissionType = PermissionType.NoAccess
          viewPermissionType = PermissionType.Viewing
        Else
          editPermissionType = PermissionType.Editing
          viewPermissionType = PermissionType.Editing
        End If
      End If
      If isModal AndAlso isSaveAllowed Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editing
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Viewing
      End If
      If Not isModal Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editing
    End With
  End Sub

#End Region


#Region " Main Save "

  ''' <summary>
  ''' Written only by RefreshState and read through CurrentState.
  ''' </summary>
  Dim _currentState As State

  ''' <summary>
  ''' Builds a State snapshot purely from current field and control values. A ClientID of exactly 1
  ''' sets clientID_Anonymous. Example: ClientID 1, not fully paid, no payment method chosen gives
  ''' IsAnonymousNotFullyPaid True; picking any payment method turns it False.
  ''' IsNotMarkAllItemsAsDispatched also needs IsDutyOnly to be exactly False.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State( _
        Add:=Not .SalesOrderID.HasValue, _
        clientID_Anonymous:=GeneralHelpers.ExactMatch(.ClientID, 1), _
        Edit:=.SalesOrderID.HasValue, _
        HasClientInvoiceSummaryID:=.ClientInvoiceSummaryID.HasValue, _
        HasGiftVoucher:=GeneralHelpers.ExactMatch(.HasGiftVoucher, True), _
        HasNoSalesOrderLineItem:=GeneralHelpers.ExactMatch(.HasSalesOrderLineItem, False), _
        IsAnonymousNotFullyPaid:=GeneralHelpers.ExactMatch(.ClientID, 1) AndAlso Not .IsFullyPaid AndAlso .PaymentMethodComboBox.SelectedValue Is Nothing, _
        IsDutyOnly:=GeneralHelpers.ExactMatch(.IsDutyOnly, True), _
        IsDutyPaidDispatchFromBond:=GeneralHelpers.ExactMatch(.IsDutyPaidDispatchFromBond, True), _
        IsFullyDispatched:=GeneralHelpers.ExactMatch(.IsFullyDispatched, True), _
        IsFullyPaid:=GeneralHelpers.ExactMatch(.IsFullyPaid, True), _
        IsNotMarkAllItemsAsDispatched:=GeneralHelpers.ExactMatch(.IsMarkAllItemsAsDispatchedCheckBox.IsChecked, False) AndAlso GeneralHelpers.ExactMatch(.IsDutyOnly, False), _
        IsNotPrintEmailTastingNotes:=GeneralHelpers.ExactMatch(.IsPrintEmailTastingNotesCheckBox.IsChecked, False) _
        )
    End With
  End Function

  ''' <summary>
  ''' Order matters: reset every listed control, lay the state locks over the reset, then apply, so
  ''' a lock from an earlier call never lingers. Every rule only sets NoAccess, so several true
  ''' conditions on one control give the same result whatever their order. Example: with IsDutyOnly
  ''' True, gift format, mark-all-dispatched, dispatch note, tasting notes and the contact combo are
  ''' locked, while print/email invoice stays open because IsNotMarkAllItemsAsDispatched is then
  ''' False.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()

        ' Automatically restore all control permissions to default level
        .MainSaveButton.ControlPermissions.ResetState()
        .IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.ResetState()
        .IsGiftFormatCheckBox.ControlPermissions.ResetState()
        .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.ResetState()
        .IsPrintDispatchNoteCheckBox.ControlPermissions.ResetState()
        .IsPrintEmailInvoiceCheckBox.ControlPermissions.ResetState()
        .IsPrintEmailTastingNotesCheckBox.ControlPermissions.ResetState()
        .PaymentMethodComboBox.ControlPermissions.ResetState()
        .TastingNotesContactIDComboBox.ControlPermissions.ResetState()

        ' State control permissions
        If _currentState.ClientID_Anonymous Then .IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        ' The three rules for this checkbox lock it for an anonymous client, an existing client
        ' invoice summary, or a fully paid order.
        If _currentState.HasClientInvoiceSummaryID Then .IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsFullyPaid Then .IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsDutyOnly Then .IsGiftFormatCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsNotPrintEmailTastingNotes Then .IsGiftFormatCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsAnonymousNotFullyPaid Then .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsDutyOnly Then .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsFullyDispatched Then .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsDutyOnly Then .IsPrintDispatchNoteCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsDutyPaidDispatchFromBond Then .IsPrintDispatchNoteCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsNotMarkAllItemsAsDispatched Then .IsPrintDispatchNoteCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsNotMarkAllItemsAsDispatched Then .IsPrintEmailInvoiceCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.HasGiftVoucher Then .IsPrintEmailTastingNotesCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.HasNoSalesOrderLineItem Then .IsPrintEmailTastingNotesCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsDutyOnly Then .IsPrintEmailTastingNotesCheckBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsFullyPaid Then .PaymentMethodComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsDutyOnly Then .TastingNotesContactIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        If _currentState.IsNotPrintEmailTastingNotes Then .TastingNotesContactIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NoAccess

        ' Set the controls so that they inherit and combine all permissions
        .IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.ApplyPermissionType()
        .IsGiftFormatCheckBox.ControlPermissions.ApplyPermissionType()
        .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.ApplyPermissionType()
        .IsPrintDispatchNoteCheckBox.ControlPermissions.ApplyPermissionType()
        .IsPrintEmailInvoiceCheckBox.ControlPermissions.ApplyPermissionType()
        .IsPrintEmailTastingNotesCheckBox.ControlPermissions.ApplyPermissionType()
        .PaymentMethodComboBox.ControlPermissions.ApplyPermissionType()
        .TastingNotesContactIDComboBox.ControlPermissions.ApplyPermissionType()

        ' The save button is reset and applied with the others but gets no state rule, so only its
        ' other permission layers decide it.
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

#End Region


#Region " Main Save Button "

  ''' <summary>
  ''' Shared by the button and Alt+S. A button without Editing permission or a failed Main_PreSave
  ''' ends the click without saving. The custom Main_Save does the actual saving; an exception from
  ''' it is logged and the click ends without setting an abort and close.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

    Dim isAllOK As Boolean = True '   get to the end - all saves 100 percent
    ' Nothing below sets this to False, so the two follow-up blocks depend on isAllOK alone.
    Dim isAllSilent As Boolean = True '   IF AT LEAST ONE RECORD IS SAVED DONT BE SILENT
    Dim isSavedAtLeastOnce As Boolean = False '   if at least one saved a silo alone

    With _cfg.Fields

      ' execute click only if permission type allows
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Editing Then Return

      ' perform db level validations here
      If Not _cfg.DataBinder.Main_PreSave() Then Return

      ' call custom save method
      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        ' A failed save leaves the screen as it is, with its data still dirty for the user to
        ' correct.
        isAllOK = _cfg.CustomMethodResult.Success
        If isAllOK Then isSavedAtLeastOnce = True
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Return
      End Try


      ' ---------- Standard save code - make sure you understand before changing anything within ---------

      ' simple close on save - isAllOK and isAllSilent
      If isAllOK And isAllSilent Then
        ' IsCloseOnSave closes with OK. Otherwise, when IsResetOnSave is off, the saved order's ID
        ' is put into the spawn parameters before refreshing so the same record is reloaded. With
        ' both flags on, the dialog result is set here and the reset block below still refreshes.
        If _cfg.IsCloseOnSave Then
          ' close screen
          _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

        ElseIf Not _cfg.IsResetOnSave Then
          ' or re-select saved record
          _cfg.IsInitialised = False
          ' Must be set before Refresh, which reinitialises the screen from the spawn parameters
          ' because IsInitialised was cleared.
          _cfg.SpawnParameters.SalesOrderID = .SalesOrderID
          _cfg.Refresh()

        End If
      End If

      ' refresh current screen - isAllOK and isAllSilent
      If isAllOK And isAllSilent Then

        ' Refreshes without touching SpawnParameters, so the screen reloads from whatever
        ' parameters it was opened with.
        If _cfg.IsResetOnSave Then
          ' refresh screen
          _cfg.IsInitialised = False
          _cfg.Refresh()

        End If
      End If

      ' ---------- Standard save code ---------

    End With
  End Sub

#End Region


#Region " Main Cancel "

  ''' <summary>
  ''' Sets the dialog result to Cancel with no permission or dirty check; on a form shown with
  ''' ShowDialog this closes it and unsaved changes are dropped.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
    End With
  End Sub

#End Region


End Class
End Namespace
