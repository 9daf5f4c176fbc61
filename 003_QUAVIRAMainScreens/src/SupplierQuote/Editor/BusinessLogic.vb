' Runs the logic of a supplier quote editor dialog, reacting to field edits, key presses and
' button clicks. Most state lives in the Configuration passed to the constructor, whose Fields,
' DataBinder and DialogForm every handler reads and writes. Each edit handler marks the data
' binder dirty and calls Main_RefreshControlPermissions, which asks Main_IsValid whether saving is
' allowed and updates the save, cancel and delete buttons. RefreshState sets add-or-edit
' permissions from whether a quote ID exists. Save, cancel and delete end by setting the dialog
' result or by reinitialising and refreshing the configuration.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Domains
Imports QUAVIRA.Common.Structures.ScreenDatas
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Main.DAL
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace SupplierQuote.Editor
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration: fields, data binder, dialog form, spawn parameters and the
  ''' abort-and-close flag used by every handler here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Private _currentState As State

  ''' <summary>
  ''' Add or edit mode as last computed by RefreshState; it is not recomputed when the quote ID
  ''' changes until RefreshState runs again.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  ''' <summary>
  ''' Initializes the class
  ''' </summary>
  ''' <param name="config">configure call to initialize</param>
  ''' <remarks></remarks>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' F7 and F8 call SelectNextControl from the active control with False and True. F12 and F11 only
  ''' highlight the save and cancel buttons. Alt+S and Alt+C select the button and then run the same
  ''' handler a click would, but only while that button's current permission is Enabled.
  ''' </summary>
  Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
    Try
      With _cfg
        If (e.KeyCode = Keys.F7) Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf (e.KeyCode = Keys.F8) Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf (e.KeyCode = Keys.F12) Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And (e.KeyCode = Keys.S) Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf (e.KeyCode = Keys.F11) Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And (e.KeyCode = Keys.C) Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorCodes.Unexpected_Error, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  Public Sub SupplierIDSelectorButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim scrResult As ScreenResult
      ' Opens the supplier selector modally. Main_IsActive is True only for a new quote, meaning
      ' one with no SupplierQuoteID yet.
      scrResult = MainForm.OpenDialog(GetType(Supplier.Selector.Configuration),
                                      New Supplier.Selector.SpawnParameters() With {.Main_IsActive = Not _cfg.Fields.SupplierQuoteID.HasValue,
                                                                                    .SupplierID = Nothing})
      If scrResult.Result <> DialogResult.Cancel Then
        Dim oldParam As Integer? = .SupplierID
        ' Events are suppressed while both the ID and the displayed name are written, so the
        ' selector's own change handler does not fire mid-update. It is then called at most once
        ' below.
        WFSV.IsSuppressEvents = True
        .SupplierID = CType(scrResult.Fields, Supplier.Selector.Fields).SupplierID
        .SupplierIDSelector.Value = CType(scrResult.Fields, Supplier.Selector.Fields).SupplierName
        WFSV.IsSuppressEvents = False
        ' A nullable <> yields Nothing when either side is Nothing, and If treats that as False.
        ' The two extra clauses catch those cases. For example, old Nothing and new 5 fails the
        ' first test but passes the second, so the currency is refreshed.
        If oldParam <> .SupplierID OrElse (Not oldParam.HasValue AndAlso .SupplierID.HasValue) OrElse (oldParam.HasValue AndAlso Not .SupplierID.HasValue) Then
          _cfg.BusinessLogic.SupplierIDSelector_TextChanged(sender, e)
        End If
      End If
    End With


  End Sub

  ''' <summary>
  ''' Toggling the checkbox only marks the record dirty and recomputes button permissions.
  ''' </summary>
  Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Text)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorCodes.Unexpected_Error, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  Public Sub StockTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Text)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorCodes.Unexpected_Error, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  Public Sub SupplierIDSelector_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields
        ' Fills the read-only currency from the chosen supplier's CURRENCYCODE through the data
        ' layer, and clears it when no supplier is set.
        If .SupplierID.HasValue Then
          .CurrencyCodeTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Supplier.Fields.CURRENCYCODE, True)
        Else
          .CurrencyCodeTextBox.Value = Nothing
        End If
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Text)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorCodes.Unexpected_Error, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

  Public Sub SupplierQuoteNameTextBox_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Text)
      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorCodes.Unexpected_Error, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub


  ''' <summary>
  ''' Recomputes the modal permissions of the main buttons from the binder's dirty flag,
  ''' Main_IsValid and whether the quote already exists. Every edit handler calls it after setting
  ''' IsDirty.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
    Dim newIsDirty As Boolean
    Dim newIsValid As Boolean = True
    Static currentIsDirty As Boolean
    With _cfg.Fields
      newIsDirty = _cfg.DataBinder.IsDirty

      If Not Main_IsValid() Then
        newIsValid = False
      End If

      Dim saveModalPermissionType As PermissionType
      Dim cancelModalPermissionType As PermissionType
      If newIsDirty <> currentIsDirty Then
        currentIsDirty = newIsDirty
        If newIsDirty Then
          saveModalPermissionType = PermissionType.Current
          cancelModalPermissionType = PermissionType.Disabled
        Else
          saveModalPermissionType = PermissionType.Enabled
          cancelModalPermissionType = PermissionType.Enabled
        End If
      End If

			' Save is enabled only for a dirty and valid record. A clean record, or one with a
			' required field missing, disables it.
			If (newIsDirty AndAlso newIsValid) Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
			End If

			' While there are unsaved edits the cancel caption becomes "&Cancel". Otherwise
			' ResetCaption restores the button's default caption. Cancel itself always stays
			' enabled.
			If Not newIsDirty Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			' Only a stored quote, one that has an ID, can be deleted.
			If _cfg.Fields.SupplierQuoteID.HasValue Then
				.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
			End If
	  End With
  End Sub

  ''' <summary>
  ''' The record is valid only when a stock type, a supplier ID and a quote name are all present.
  ''' The first missing one returns False.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If Not .StockTypeIDComboBox.SelectedValue.HasValue Then Return False
      If Not .SupplierID.HasValue Then Return False
      If .SupplierQuoteNameTextBox.Value Is Nothing Then Return False
      Return True
    End With
  End Function
#Region "State Maintenance"

  ''' <summary>
  ''' Add and Edit are opposites: a missing SupplierQuoteID means Add, a present one means Edit.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Add:=Not .SupplierQuoteID.HasValue,
                         Edit:=.SupplierQuoteID.HasValue)
    End With
  End Function

  ''' <summary>
  ''' Order matters here: permissions are reset to their defaults, the edit-mode state overrides are
  ''' set, and only then are they applied.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()

        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()

        .SupplierIDSelector.ControlPermissions.ResetState()
        .SupplierIDSelector_Button.ControlPermissions.ResetState()

        'Edit?
        If _currentState.Edit Then .SupplierIDSelector.ControlPermissions.StatePermissionType = PermissionType.Current
        If _currentState.Edit Then .SupplierIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Current

        .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
        .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ErrorCodes.Unexpected_Error, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
    End Try
  End Sub

#End Region

#Region "Main"

#Region "Main Form Buttons - Event Handlers"

  ''' <summary>
  ''' Returns early if save is not enabled or if the binder's pre-save check fails. After a
  ''' successful Main_Save the dialog either closes with OK or is reinitialised and refreshed.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim validateOK As Boolean = True
    Dim saveOK As Boolean = True
    Dim isDirty As Boolean = False
    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
      If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

      saveOK = _cfg.DataBinder.Main_Save()
      If saveOK Then
        isDirty = True
      End If

      If validateOK And saveOK Then
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        ElseIf Not _cfg.IsResetOnSave Then
          ' With neither close-on-save nor reset-on-save, the saved quote's ID is copied into the
          ' spawn parameters, so the refresh reloads the stored record in edit mode.
          _cfg.IsInitialised = False
          _cfg.SpawnParameters.SupplierQuoteID = .SupplierQuoteID
          _cfg.Refresh()
        End If
      End If

      ' Reset-on-save reinitialises the screen without carrying the saved ID over.
      If validateOK And saveOK AndAlso _cfg.IsResetOnSave Then
        _cfg.IsInitialised = False
        _cfg.Refresh()
      End If
    End With
  End Sub

  ''' <summary>
  ''' Closes the dialog with Cancel. Keyboard use reaches here only after the permission check in
  ''' KeyDown.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End With
  End Sub

#End Region

#End Region

#Region "Delete Button - Event Handlers"

  ''' <summary>
  ''' Asks for confirmation with No as the default. The dialog closes with OK only when the binder
  ''' reports a successful delete, and otherwise stays open.
  ''' </summary>
  Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
        Dim success As Boolean = False
        success = _cfg.DataBinder.Delete()
        If success Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End If
    End With
  End Sub

#End Region

End Class
End Namespace
