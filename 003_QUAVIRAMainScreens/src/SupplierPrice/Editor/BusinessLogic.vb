' Runs the supplier price editor screen: it handles keys and control changes, keeps dependent
' fields in step, decides which controls and buttons are enabled, and carries out save, cancel and
' delete. All work goes through the shared Configuration in _cfg, which exposes the fields, data
' binder, dialog form and abort state. Change handlers mark the data binder dirty and then call
' Main_RefreshControlPermissions, which combines that flag with Main_IsValid to enable Save.
' RefreshState separately locks fields by Add or Edit state, chosen by whether a SupplierPriceID
' exists. Most handlers record failures with SetAbortAndClose and, in Finally, pass the screen to
' MainForm.ScreenCriticalError once abort is set.
#Region "Imports"

Imports System.ComponentModel
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Extensions
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Runtime.CompilerServices

#End Region

Namespace SupplierPrice.Editor

  ''' <summary>
  ''' Screen logic for one editor instance; it keeps no data of its own beyond the current state and
  ''' the last seen dirty flag, reading everything else from the configuration.
  ''' </summary>
  Public Class BusinessLogic

#Region "Private Configuration variable"

    ''' <summary>
    ''' Set once in the constructor; every handler reads fields, binder and dialog form through it,
    ''' so it must not be Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Current State Handling"

    ''' <summary>
    ''' Assigned only by RefreshState, so it stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Returns the current state for this configuration. It is assumed that there will be a state enum created if 
    ''' multiple states are used on a screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>        
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region "Generic Event Handlers"

    ''' <summary>
    ''' F7 and F8 call SelectNextControl with False and True respectively. F12 and F11 only
    ''' highlight Save and Cancel, while Alt+S and Alt+C actually run them, and only when the
    ''' button's current permission is ReadEditEnabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try

        With _cfg

          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.S Then
            'Save
            With _cfg.Fields.MainSaveButton
              If .ControlPermissions.CurrentPermissionType = PermissionType.ReadEditEnabled Then
                .Select()
                ' Called through _cfg.BusinessLogic with Nothing sender and args;
                ' MainSaveButton_Click checks the Save permission again itself.
                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
              End If
            End With

          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            'Cancel
            With _cfg.Fields.MainCancelButton
              If .ControlPermissions.CurrentPermissionType = PermissionType.ReadEditEnabled Then
                .Select()
                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End If
            End With
          End If
        End With
      Catch ex As ScreenDataException
        ' A ScreenDataException carries its own error type, parameter text and user message; any
        ' other exception is recorded below under error type 19 with the exception attached.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        ' Runs after either catch path, and also after a clean run if abort had already been set
        ' elsewhere.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Control Specific Events"

    ''' <summary>
    ''' Shows the chosen product's volume, or clears it when no product is set; unlike the other
    ''' field handlers it neither marks the binder dirty nor refreshes permissions.
    ''' </summary>
    Public Sub ProductID_TextChanged(sender As System.Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          If .ProductID.HasValue Then
            ' Reads a single nullable Decimal from the product record, so a product with no stored
            ' volume yields an empty box rather than zero.
            .ProductVolumeTextBox.Value = RENNONOR.DataLayer.Product.Get(.ProductID).GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Product.Fields.PRODUCTVOLUME)
          Else
            .ProductVolumeTextBox.Value = Nothing
          End If

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Any edit to the batch price marks the screen dirty and re-evaluates Save, so Save becomes
    ''' enabled as soon as every field Main_IsValid needs is filled.
    ''' </summary>
    Public Sub BatchPriceTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same dirty-and-refresh step as the batch price handler.
    ''' </summary>
    Public Sub BatchSizeTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' The quote list depends on both stock type and supplier, so any change here clears the chosen
    ''' quote and reloads the list when both are set, or disables the quote box otherwise.
    ''' </summary>
    Public Sub StockTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          ' Cleared first so that a quote belonging to the previous stock type and supplier pair
          ' never stays selected.
          .SupplierQuoteIDComboBox.SelectedValue = Nothing

          If (.StockTypeIDComboBox.SelectedValue IsNot Nothing) And (.SupplierIDComboBox.SelectedValue IsNot Nothing) Then
            'Retrieve SupplierQuote list and apply to SupplierQuoteCBO. Then set SupplierQuoteCBO permissions to ReadEditEnabled
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadEditEnabled
            ' The second argument is True only when adding a new record (no SupplierPriceID); the
            ' result is kept in ScreenData as the quote list cache.
            ScreenData.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(Nothing, (.SupplierPriceID Is Nothing), .StockTypeIDComboBox.SelectedValue, _
                                                                                            .SupplierIDComboBox.SelectedValue, Nothing)
            ' A failed lookup becomes a ScreenDataException, which the catch below turns into an
            ' abort-and-close.
            If Not (ScreenData.SupplierQuoteIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(ScreenData.SupplierQuoteIDComboBox_CACHEITEM)

            ' Events are suppressed while the combo box is filled, so repopulating it does not run
            ' the quote selection handler for intermediate values.
            WFSV.IsSuppressEvents = True
            .SupplierQuoteIDComboBox.Initialize(ScreenData.SupplierQuoteIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME)
            WFSV.IsSuppressEvents = False
          Else
            'Set SupplierQuoteCBO permissions to DependencyDisabled
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DependencyDisabled
          End If

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Mirrors the stock type handler line for line; a change to the quote reload logic in one must
    ''' be copied to the other.
    ''' </summary>
    Public Sub SupplierIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          .SupplierQuoteIDComboBox.SelectedValue = Nothing

          If (.StockTypeIDComboBox.SelectedValue IsNot Nothing) And (.SupplierIDComboBox.SelectedValue IsNot Nothing) Then
            'Retrieve SupplierQuote list and apply to SupplierQuoteCBO. Then set SupplierQuoteCBO permissions to ReadEditEnabled
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadEditEnabled
            ScreenData.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(Nothing, (.SupplierPriceID Is Nothing), .StockTypeIDComboBox.SelectedValue, _
                                                                                            .SupplierIDComboBox.SelectedValue, Nothing)
            If Not (ScreenData.SupplierQuoteIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(ScreenData.SupplierQuoteIDComboBox_CACHEITEM)

            WFSV.IsSuppressEvents = True
            .SupplierQuoteIDComboBox.Initialize(ScreenData.SupplierQuoteIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME)
            WFSV.IsSuppressEvents = False
          Else
            'Set SupplierQuoteCBO permissions to DependencyDisabled
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DependencyDisabled
          End If

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Fills the currency code from the selected quote, or clears it when no quote is selected,
    ''' then marks the screen dirty.
    ''' </summary>
    Public Sub SupplierQuoteIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try

        With _cfg.Fields

          If .SupplierQuoteIDComboBox.SelectedValue IsNot Nothing Then
            ' Looks the quote up by its ID alone, with the other filters Nothing and the second
            ' argument False, and reads its currency code as a String.
            .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.SupplierQuote.Get(Nothing, False, Nothing, Nothing, .SupplierQuoteIDComboBox.SelectedValue).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.CURRENCYCODE)
          Else
            .CurrencyCodeTextBox.Value = Nothing
          End If

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.None)

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Business Layer Routines"

    ''' <summary>
    ''' Holds the dirty flag from the previous refresh, so the dirty branch below only runs when the
    ''' flag flips between clean and dirty.
    ''' </summary>
    Private _IsDirtyPrev As Boolean

    ''' <summary>
    ''' Sets the modal permissions of the three main buttons. Save is enabled only when the screen
    ''' is dirty and valid, Cancel is always enabled, and Delete only for a saved record.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      'Evaluate state. The state has changed if the IsDirty status has changed on the screen.
      Dim editAuthorisation As PermissionType, saveCancelAuthorisation As PermissionType

      With _cfg.Fields

        Dim IsSaveChangesValid As Boolean = True

        If Not Main_IsValid() Then
          IsSaveChangesValid = False
        End If

        Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Starts False, so the first refresh on a clean screen skips this branch and the first
        ' dirty refresh enters it.
        If IsDirty <> _IsDirtyPrev Then
          _IsDirtyPrev = IsDirty

          If IsDirty Then
            editAuthorisation = PermissionType.DependencyDisabled
            saveCancelAuthorisation = PermissionType.ReadOnly
          Else
            editAuthorisation = PermissionType.ReadEditEnabled
            saveCancelAuthorisation = PermissionType.ReadEditEnabled
          End If
        End If

        'Conditional logic that will determine the save button permissions  
        If (IsDirty) AndAlso (IsSaveChangesValid) Then
          ' Example: a new record with product, price and size filled in but no quote is dirty yet
          ' invalid, so Save stays ReadOnly until a quote is chosen.
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadEditEnabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If

        'Conditional logic that will determine the appearance and 'close form' permissions of the cancel button
        If Not (IsDirty) Then
          ' A clean screen restores the button's default caption; a dirty one shows "&Cancel",
          ' whose accelerator matches the Alt+C handling in KeyDown.
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If

        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadEditEnabled

        'Conditional logic that will determine the appearance buttons that are tied to the SupplierPriceID
        If .SupplierPriceID IsNot Nothing Then
          ' Delete needs an existing record; during Add there is nothing stored to remove.
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.ReadEditEnabled
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        End If

      End With

    End Sub

    ''' <summary>
    ''' Checks only that the required values are present, not their ranges; a batch size of zero is
    ''' not Nothing, so it passes.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields

        'check that required fields are not empty or nothing
        If .ProductID Is Nothing Then Return False
        If .BatchPriceTextBox.Value Is Nothing Then Return False
        If .BatchSizeTextBox.Value Is Nothing Then Return False
        If .SupplierQuoteIDComboBox.SelectedValue Is Nothing Then Return False

      End With

      Return True
    End Function

    ''' <summary>
    ''' Returns the current state of the Window. 
    ''' The vast majority of Window screens will return just Add/Edit. 
    ''' In some cases, a signicantly complex window will return different states depending on the selected ProductGroup
    ''' </summary>
    ''' <returns></returns>     
    Protected Function GetState() As State
      ' The two flags are complements of each other, so exactly one of Add and Edit is true: Add
      ' when no SupplierPriceID exists, Edit otherwise.
      With _cfg.Fields
        Return New State(.SupplierPriceID Is Nothing, Not (.SupplierPriceID Is Nothing))
      End With
    End Function

    ''' <summary>
    ''' Recomputes the Add or Edit state and re-applies state-level permissions. In Edit, batch
    ''' size, stock type, supplier and quote are locked, while batch price stays editable.
    ''' </summary>
    Public Sub RefreshState()
      Try

        With _cfg.Fields

          'Get and set current state
          _currentState = GetState()

          ' State permissions are reset before being set, so locks from an earlier Edit state do
          ' not linger after the screen switches to Add.
          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .BatchSizeTextBox.ControlPermissions.ResetState()
          .StockTypeIDComboBox.ControlPermissions.ResetState()
          .SupplierIDComboBox.ControlPermissions.ResetState()
          .SupplierQuoteIDComboBox.ControlPermissions.ResetState()

          'Update control permissions based on state
          If _currentState.Edit Then .BatchSizeTextBox.ControlPermissions.StatePermissionType = PermissionType.DependencyDisabled
          If _currentState.Edit Then .StockTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DependencyDisabled
          If _currentState.Edit Then .SupplierIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DependencyDisabled
          If _currentState.Edit Then .SupplierQuoteIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DependencyDisabled

          ' Nothing takes effect until ApplyPermissionType runs; Save and Delete are reset and
          ' applied here but get no state permission of their own.
          .BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
          .StockTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .SupplierIDComboBox.ControlPermissions.ApplyPermissionType()
          .SupplierQuoteIDComboBox.ControlPermissions.ApplyPermissionType()

          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Screen Variables"

#End Region

    ''' <summary>
    ''' Runs from the button and from Alt+S. After a successful save the form closes with OK,
    ''' reloads the saved record, or resets to an empty screen, depending on the configuration
    ''' flags.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
      Dim DataSaved As Boolean = True
      Dim DataReloaded As Boolean = True
      Dim DataAdded As Boolean = False

      With _cfg.Fields

        ' Guards the keyboard path as well, since KeyDown calls this method directly.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.ReadEditEnabled Then Return
        ' A False from the binder's pre-save step stops the save quietly; nothing is written and
        ' the screen stays as it is.
        If Not (_cfg.DataBinder.Main_PreSave) Then Return

        DataSaved = _cfg.DataBinder.Main_Save()

        If DataSaved Then
          DataAdded = True
        End If

        If DataSaved And DataReloaded Then
          ' Close on save takes priority; otherwise, unless reset on save is set, the screen is
          ' refreshed on the same record.
          If _cfg.IsCloseOnSave Then
            Me._cfg.DialogForm.DialogResult = DialogResult.OK

          ElseIf Not (_cfg.IsResetOnSave) Then
            _cfg.IsInitialised = False
            ' The current SupplierPriceID is copied into the spawn parameters before Refresh, so
            ' the screen reopens on that record and RefreshState then treats it as Edit.
            _cfg.SpawnParameters.SupplierPriceID = .SupplierPriceID
            _cfg.Refresh()
          End If
        End If

        'if reset on save then refresh form with an empty parameter set.
        If (DataSaved And DataReloaded) AndAlso (_cfg.IsResetOnSave) Then
          ' Spawn parameters are not updated on this path; IsInitialised is cleared before
          ' Refresh, as on the reload path.
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If

      End With
    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel at once, without checking the dirty flag or asking to confirm.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
      End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation first; the dialog closes with OK only when the binder reports a
    ''' successful delete, so declining or a failed delete leaves the screen open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
      With _cfg.Fields
        If (MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes) Then

          Dim IsDataDeleted As Boolean = False
          IsDataDeleted = _cfg.DataBinder.Delete

          If IsDataDeleted Then
            Me._cfg.DialogForm.DialogResult = DialogResult.OK
          End If
        End If
      End With
    End Sub

  End Class
End Namespace
