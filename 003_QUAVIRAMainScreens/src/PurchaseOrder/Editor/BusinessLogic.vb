' Drives a purchase order editor screen by reacting to changes in its controls. Choosing a stock
' type, in-bond flag, supplier or currency clears the delivery location and supplier quote lists
' and reloads them from the data layer into the SCREENDATA cache items, setting
' WFSV.IsSuppressEvents to True around each combo Initialize and back to False afterwards. Nearly
' every handler then marks the DataBinder dirty and calls Main_RefreshControlPermissions, which
' uses Main_IsValid to gate Save. Some handlers also call RefreshState, which enables or disables
' controls from a State snapshot. Most handlers turn failures into SetAbortAndClose and report
' them in Finally; the supplier button, save and cancel handlers have no such wrapper.
Option Strict Off

Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main.Helpers
Imports QUAVIRA.Common.Constants
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base
Imports ErrorType = QUAVIRA.Common.Constants.ErrorType
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Screens.Reports
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Constants.MasterViews

Namespace PurchaseOrder.Editor
  Public Class BusinessLogic

#Region "Fields"

    ''' <summary>
    ''' Screen configuration shared by every member: Fields, DataBinder, CustomMethods, DialogForm
    ''' and the abort flags are all reached through it.
    ''' </summary>
    ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Written only by RefreshState, so it stays Nothing until RefreshState has run at least once.
    ''' </summary>
    Private _currentState As State

#End Region

#Region "Constructors"

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region "State"

    ''' <summary>
    ''' Returns the snapshot from the last RefreshState call; it is not recomputed on read.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region "Main_KeyDown"

    ''' <summary>
    ''' Function keys are tested before the Alt combinations, so at most one action runs per key
    ''' press; keys not listed fall through with no effect.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

      Try

        'Placement of Screen Specific KeyDown events required
        With _cfg
          ' F7 and F8 both move focus from the active control, differing only in the Boolean
          ' passed to the configuration's SelectNextControl.
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Alt+S only saves when Save is currently at EndUser permission, which is the same
            ' check MainSaveButton_Click makes before doing anything.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.EndUser Then
              _cfg.Fields.MainSaveButton.Select()
              _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            ' Alt+C only cancels when the Cancel button is at EndUser permission;
            ' Main_RefreshControlPermissions always sets its modal permission to EndUser.
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.EndUser Then
              _cfg.Fields.MainCancelButton.Select()
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With

      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own error type, parameter text and user message into
        ' the abort request; any other exception is wrapped as a generic exception error.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        ' Finally runs on success too, so the critical error screen appears whenever the abort
        ' flag is set at this point, however it was set.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "SupplierIDSelectorButton_Click"

    ''' <summary>
    ''' Opens the supplier selector as a dialog and copies the chosen supplier into the fields;
    ''' unlike the other handlers it has no Try/Catch of its own.
    ''' </summary>
    Public Sub SupplierIDSelectorButton_Click(sender As Object, e As EventArgs)

      'Placement of Screen Specific SupplierIDSelectorButton_Click controls required
      With _cfg.Fields
        ' Main_IsActive is True only for a new order, that is, when PurchaseOrderID has no value;
        ' no supplier is preselected.
        Dim screenResult As ScreenResult = MainForm.OpenDialog(GetType(Supplier.Selector.Configuration),
                                                               New Supplier.Selector.SpawnParameters With {
                                                                 .Main_IsActive = (Not _cfg.Fields.PurchaseOrderID.HasValue),
                                                                 .SupplierID = Nothing})

        ' Any dialog result other than Cancel is taken as a selection, including results such as
        ' OK, Yes or No.
        If screenResult.Result <> DialogResult.Cancel Then

          ' Kept so the change check below can compare against the supplier that was set before
          ' the dialog opened.
          Dim previousSupplierID As Integer? = .SupplierID

          WFSV.IsSuppressEvents = True
          .SupplierID = DirectCast(screenResult.Fields, Supplier.Selector.Fields).SupplierID
          .SupplierIDSelector.Value = DirectCast(screenResult.Fields, Supplier.Selector.Fields).SupplierName
          WFSV.IsSuppressEvents = False

          ' With nullables, previous <> current yields Nothing when either side is Nothing, and If
          ' treats that as False, so the two extra clauses catch the Nothing-to-value and
          ' value-to-Nothing cases. Example: previous Nothing and new 5 makes the first test
          ' Nothing and the second True; 5 to 5 and Nothing to Nothing both skip.
          If previousSupplierID <> .SupplierID OrElse _
             (Not previousSupplierID.HasValue AndAlso .SupplierID.HasValue) OrElse _
             (previousSupplierID.HasValue AndAlso Not .SupplierID.HasValue) _
          Then
            ' Runs the supplier change logic directly, so the quote list, currency, exchange rate
            ' and currency code are refreshed only when the supplier really changed.
            _cfg.BusinessLogic.SupplierIDSelector_TextChanged(sender, e)
          End If

        End If

      End With

    End Sub
#End Region

#Region "PurchaseByUIDComboBox_SelectedValueChanged"

    Public Sub PurchaseByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific PurchaseByUIDCB_SelectedValueChanged controls required
        With _cfg.Fields
          ' IsDirty must be set before the permission refresh, because
          ' Main_RefreshControlPermissions reads it to decide whether Save becomes available.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "ScheduledDeliveryDateDatePicker_ValueChanged"

    ''' <summary>
    ''' Only marks the screen dirty and refreshes permissions, so a new date can enable Save once
    ''' Main_IsValid passes.
    ''' </summary>
    Public Sub ScheduledDeliveryDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific ScheduledDeliveryDateDP_ValueChanged controls required
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "StockTypeIDComboBox_SelectedValueChanged"

    ''' <summary>
    ''' A stock type change invalidates both dependent lists and both checkboxes, so all of them are
    ''' reset before state and permissions are recomputed.
    ''' </summary>
    Public Sub StockTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific StockTypeIDCB_SelectedValueChanged controls required
        With _cfg.Fields
          ' Cleared first so a location chosen for the previous stock type can never stay selected
          ' under a new one.
          .DeliveryLocationIDComboBox.SelectedValue = Nothing
          If .StockTypeIDComboBox.SelectedValue.HasValue Then
            .DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EndUser
            ' The location list depends on the in-bond flag, the stock type and whether the order
            ' is new.
            SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(.InBondDeliveryCheckBox.IsChecked.Value, .StockTypeIDComboBox.SelectedValue, (Not .PurchaseOrderID.HasValue), False)
            ' A failed load becomes a ScreenDataException, which the Catch below turns into an
            ' abort of the screen.
            If Not SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM, False, False)
            End If
            WFSV.IsSuppressEvents = True
            .DeliveryLocationIDComboBox.Initialize(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Location_ByStockType.Fields.LocationID, Common.DAL.Silos.Location_ByStockType.Fields.LocationName)
            WFSV.IsSuppressEvents = False
          Else
            ' Without a stock type the location combo is disabled and stays empty, which keeps
            ' Main_IsValid False.
            .DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
          End If

          .SupplierQuoteIDComboBox.SelectedValue = Nothing
          ' The quote list needs currency, stock type and supplier all set; if any is missing the
          ' combo is disabled and stays cleared.
          If .CurrencyID.HasValue And .StockTypeIDComboBox.SelectedValue.HasValue And .SupplierID.HasValue Then
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EndUser
            ' The quote lookup takes the currency, the new-order flag, the stock type and the
            ' supplier, with Nothing as its last argument.
            SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(.CurrencyID, Not .PurchaseOrderID.HasValue _
                                                                                            , .StockTypeIDComboBox.SelectedValue _
                                                                                            , .SupplierID _
                                                                                            , Nothing)
            If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
            End If
            WFSV.IsSuppressEvents = True
            .SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteID, Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteName)
            WFSV.IsSuppressEvents = False
          Else
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
          End If

          ' Taken together with the next If, this clears the in-bond checkbox whether or not a
          ' stock type is selected.
          If Not .StockTypeIDComboBox.SelectedValue.HasValue Then
            .InBondDeliveryCheckBox.IsChecked = False
          End If
          If .StockTypeIDComboBox.SelectedValue.HasValue Then
            .InBondDeliveryCheckBox.IsChecked = False
          End If

          ' Taken together with the next If, this clears the generate-items checkbox whether or
          ' not a stock type is selected.
          If Not .StockTypeIDComboBox.SelectedValue.HasValue Then
            .GenerateItemsCheckBox.IsChecked = False
          End If
          If .StockTypeIDComboBox.SelectedValue.HasValue Then
            .GenerateItemsCheckBox.IsChecked = False
          End If
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
          ' Runs after both checkboxes are cleared, so the new State snapshot reflects their reset
          ' values.
          RefreshState()
          ' Screen-specific hook. A ScreenDataException result is rethrown into the abort path
          ' before any message is shown; otherwise a user message appears in an OK box.
          _cfg.CustomMethodResult = _cfg.CustomMethods.StockTypeIDComboBox_SelectedValueChanged(sender, e)
          If _cfg.CustomMethodResult.IsScreenDataException Then
            Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
          End If
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "SupplierIDSelector_TextChanged"

    ''' <summary>
    ''' Reloads the quote list, looks up the supplier's currency and currency code, then marks the
    ''' screen dirty and refreshes permissions.
    ''' </summary>
    Public Sub SupplierIDSelector_TextChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific SupplierIDSelector_TextChanged controls required
        With _cfg.Fields

          .SupplierQuoteIDComboBox.SelectedValue = Nothing
          ' This reload still uses the currency held before the lookup below;
          ' CurrencyID_TextChanged repeats it once the currency has been updated.
          If .CurrencyID.HasValue And .StockTypeIDComboBox.SelectedValue.HasValue And .SupplierID.HasValue Then
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EndUser
            SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(.CurrencyID, Not .PurchaseOrderID.HasValue _
                                                                                            , .StockTypeIDComboBox.SelectedValue _
                                                                                            , .SupplierID _
                                                                                            , Nothing)
            If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
            End If
            WFSV.IsSuppressEvents = True
            .SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteID, Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteName)
            WFSV.IsSuppressEvents = False
          Else
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
          End If

          If .SupplierID.HasValue Then
            ' Takes CurrencyID from the supplier record; with no supplier the currency is cleared,
            ' which also clears the exchange rate through the next call.
            .CurrencyID = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of Integer?)(Common.DAL.Silos.Supplier.Fields.CurrencyID, True)
          Else
            .CurrencyID = Nothing
          End If

          ' Called directly rather than raised as an event. Its own Try/Catch handles its
          ' failures, so control returns here and the currency code is still set.
          CurrencyID_TextChanged(sender, e)

          If .SupplierID.HasValue Then
            ' Fetches the supplier record a second time to read the currency code shown to the
            ' user.
            .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(Common.DAL.Silos.Supplier.Fields.CurrencyCode, True)
          Else
            .CurrencyCodeTextBox.Value = Nothing
          End If

          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "GenerateItemsCheckBox_ToggleStateChanged"

    ''' <summary>
    ''' Keeps the quote field in step with the generate-items option: its label, its value, validity
    ''' and whether it is enabled.
    ''' </summary>
    Public Sub GenerateItemsCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific GenerateItemsCB_ToggleStateChanged controls required
        With _cfg.Fields
          If .GenerateItemsCheckBox.IsChecked Then
            ' The asterisk marks the quote as mandatory, which matches the rule in Main_IsValid
            ' that a quote is required when items are generated.
            .SupplierQuoteIDComboBox_Label.Caption = "Supplier Quote: *"
          Else
            .SupplierQuoteIDComboBox_Label.Caption = "Supplier Quote: "
          End If
          ' Unchecking drops any chosen quote; RefreshState then disables the combo through
          ' NotGenerateItems.
          If Not .GenerateItemsCheckBox.IsChecked Then .SupplierQuoteIDComboBox.SelectedValue = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
          RefreshState()
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "InBondDeliveryCheckBox_ToggleStateChanged"

    ''' <summary>
    ''' The delivery locations offered depend on whether the stock is delivered in bond, so the
    ''' location is cleared and its list reloaded for the stock type chosen.
    ''' </summary>
    Public Sub InBondDeliveryCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields
          .DeliveryLocationIDComboBox.SelectedValue = Nothing
          If .StockTypeIDComboBox.SelectedValue.HasValue Then
            ' GetValueOrDefault treats an unset checkbox as False. With no stock type nothing is
            ' reloaded, and the location simply stays cleared.
            SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(.InBondDeliveryCheckBox.IsChecked.GetValueOrDefault(), .StockTypeIDComboBox.SelectedValue, (Not .PurchaseOrderID.HasValue), False)
            If Not SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM, False, False)
            End If
            WFSV.IsSuppressEvents = True
            .DeliveryLocationIDComboBox.Initialize(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Location_ByStockType.Fields.LocationID, Common.DAL.Silos.Location_ByStockType.Fields.LocationName)
            WFSV.IsSuppressEvents = False
          End If
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
          ' RefreshState reruns because the in-bond flag feeds the state rule that enables
          ' generate-items.
          RefreshState()
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "CurrencyID_TextChanged"

    ''' <summary>
    ''' Reloads the quote list for the current currency and sets ExchangeRate from the currency
    ''' record. It neither marks the screen dirty nor refreshes permissions; its caller in this
    ''' class, SupplierIDSelector_TextChanged, does both afterwards.
    ''' </summary>
    Public Sub CurrencyID_TextChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific CurrencyID_TextChanged controls required
        With _cfg.Fields

          .SupplierQuoteIDComboBox.SelectedValue = Nothing
          If .CurrencyID.HasValue And .StockTypeIDComboBox.SelectedValue.HasValue And .SupplierID.HasValue Then
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EndUser
            SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(.CurrencyID, Not .PurchaseOrderID.HasValue _
                                                                                            , .StockTypeIDComboBox.SelectedValue _
                                                                                            , .SupplierID _
                                                                                            , Nothing)
            If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then
              Throw New Common.Structures.ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
            End If
            WFSV.IsSuppressEvents = True
            .SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteID, Common.DAL.Silos.SupplierQuote.Fields.SupplierQuoteName)
            WFSV.IsSuppressEvents = False
          Else
            .SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
          End If

          ' A missing currency leaves ExchangeRate Nothing, which on its own makes Main_IsValid
          ' return False.
          If .CurrencyID.HasValue Then
            .ExchangeRate = RENNONOR.DataLayer.Currency.Get(.CurrencyID).GetSingleValue(Of Decimal?)(Common.DAL.Silos.Currency.Fields.ExchangeRate, True)
          Else
            .ExchangeRate = Nothing
          End If

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "DeliveryLocationIDComboBox_SelectedValueChanged"

    Public Sub DeliveryLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific DeliveryLocationIDCB_SelectedValueChanged controls required
        With _cfg.Fields
          ' Only records the change; the location list itself is reloaded by the stock type and
          ' in-bond handlers.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "SupplierQuoteIDComboBox_SelectedValueChanged"

    Public Sub SupplierQuoteIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        'Placement of Screen Specific SupplierQuoteIDCB_SelectedValueChanged controls required
        With _cfg.Fields
          ' Changing the quote can satisfy the generate-items requirement in Main_IsValid, so
          ' permissions are recomputed.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Main_RefreshControlPermissions"

    ''' <summary>
    ''' Sets Save and Cancel permissions from the DataBinder dirty flag and the result of
    ''' Main_IsValid; the modal permission type is written here, and the state rules stay with
    ''' RefreshState.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

      ' A Static local keeps its value between calls on the same instance and starts as False, so
      ' the block below runs only when the dirty flag flips.
      Static lastIsDirty As Boolean

      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True
        If Not Main_IsValid() Then isValid = False
        Dim newPermission As PermissionType
        Dim saveCancelPermission As PermissionType

        'General state permission setting
        'If dirty, tick on Save and Cancel buttons.
        If isDirty <> lastIsDirty Then
          lastIsDirty = isDirty
          If isDirty Then
            newPermission = PermissionType.Disabled
            saveCancelPermission = PermissionType.[ReadOnly]
          Else
            newPermission = PermissionType.EndUser
            saveCancelPermission = PermissionType.EndUser
          End If
        End If

        'Main permission setting
        If isDirty AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.EndUser
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.[ReadOnly]
        End If

        ' When clean the button gets its default caption back; when dirty the & makes C the access
        ' key, matching the Alt+C branch in KeyDown.
        If Not isDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        ' Cancel is always usable, so the screen can be left whether or not there are changes.
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.EndUser

      End With

    End Sub

#End Region

#Region "Main_IsValid"

    ''' <summary>
    ''' Tests mandatory fields in a fixed order and returns False at the first one that is missing;
    ''' True means every check passed.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        'Check Mandatory and valid data entry
        If Not .PurchaseByUIDComboBox.SelectedValue.HasValue Then
          Return False
        ElseIf Not .ScheduledDeliveryDateDatePicker.Value.HasValue Then
          Return False
        ElseIf Not .StockTypeIDComboBox.SelectedValue.HasValue Then
          Return False
        ElseIf Not .SupplierID.HasValue Then
          Return False
        ElseIf Not .CurrencyID.HasValue Then
          Return False
        ElseIf Not .DeliveryLocationIDComboBox.SelectedValue.HasValue Then
          Return False
        ElseIf Not .ExchangeRate.HasValue Then
          Return False
        ' The quote is required only when generate-items is checked. If IsChecked is Nothing, the
        ' AndAlso yields False or Nothing, and If treats both as not met, so no quote is required.
        ElseIf .GenerateItemsCheckBox.IsChecked _
           AndAlso Not .SupplierQuoteIDComboBox.SelectedValue.HasValue _
        Then
          Return False
        End If

        'All tests have passed, return True
        Return True

      End With

    End Function

#End Region

#Region "states"

    ''' <summary>
    ''' Builds a fresh State from current field values using positional arguments: new and existing
    ''' come from PurchaseOrderID, and the rest compare the generate-items flag, the stock type
    ''' against 3 and the in-bond flag through GeneralHelpers.ExactMatch.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        Return New State( _
          Not .PurchaseOrderID.HasValue,
          .PurchaseOrderID.HasValue,
          GeneralHelpers.ExactMatch(.GenerateItemsCheckBox.IsChecked, New Boolean?(False)),
          GeneralHelpers.ExactMatch(.StockTypeIDComboBox.SelectedValue, New Integer?(3)) AndAlso GeneralHelpers.ExactMatch(.InBondDeliveryCheckBox.IsChecked, New Boolean?(False)),
          Not GeneralHelpers.ExactMatch(.StockTypeIDComboBox.SelectedValue, New Integer?(3))
          )

      End With

    End Function

    ''' <summary>
    ''' Recomputes the state snapshot, then rebuilds the state-driven permissions of the dependent
    ''' controls from scratch.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields

          _currentState = GetState()

          ' Resetting before the rules are applied lets a control disabled by an earlier state
          ' become available again once its condition no longer holds.
          .MainSaveButton.ControlPermissions.ResetState()
          .InBondDeliveryCheckBox.ControlPermissions.ResetState()
          .GenerateItemsCheckBox.ControlPermissions.ResetState()
          .SupplierQuoteIDComboBox.ControlPermissions.ResetState()

          ' ******* In Bond Delivery only available if Bonded *********
          If _currentState.StockTypeID_NotBonded Then
            .InBondDeliveryCheckBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          ' ******* Can only Generate Items if in bond delivery or not bonded *********
          If _currentState.StockTypeID_BondedAndIsNotInBondDelivery Then
            .GenerateItemsCheckBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          ' ******* Supplier Quote ID required if generate items is true *********
          If _currentState.NotGenerateItems Then
            .SupplierQuoteIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
          End If

          ' Apply runs only after every rule has set its StatePermissionType, so each control
          ' takes its final value once.
          .InBondDeliveryCheckBox.ControlPermissions.ApplyPermissionType()
          .GenerateItemsCheckBox.ControlPermissions.ApplyPermissionType()
          .SupplierQuoteIDComboBox.ControlPermissions.ApplyPermissionType()

          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "MainSaveButton_Click"

    ''' <summary>
    ''' Saves only when Save is at EndUser permission and DataBinder.Main_PreSave succeeds, then
    ''' closes or reloads the screen according to the configuration flags.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      'Set standard variables
      Dim success As Boolean = True
      Dim raiseAmendedEvents As Boolean = True
      Dim isAdded As Boolean = False

      'Placement of Screen Specific MainSaveButton_Click controls required
      With _cfg.Fields

        'Check permissions
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.EndUser Then

          If _cfg.DataBinder.Main_PreSave() Then

            Try

              'Call custom save method (Screen_Save)
              _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
              ' The message is shown before success is checked, so a failed save can still report
              ' to the user.
              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
              success = _cfg.CustomMethodResult.Success

              'Set added variable if still successful
              If success Then isAdded = True

            Catch ex As Exception
              ' An exception from the custom save is logged and the handler returns; the screen
              ' stays open and no abort is requested.
              MainForm.LogCustomMethodException(ex)
              Exit Sub
            End Try

            'If successful pass data to requestor screen
            If success And raiseAmendedEvents Then

              'Close form if required
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              ElseIf Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
              End If

            End If

            'Reset data if required
            If success And raiseAmendedEvents Then
              ' Runs even after close-on-save has set the dialog result, so with both flags set
              ' the screen is also reinitialised.
              If _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
              End If
            End If

          End If

        End If

      End With

    End Sub

#End Region

#Region "CancelButton_Click"

    ''' <summary>
    ''' Ends the dialog with Cancel at once, whether or not there are unsaved changes, and without
    ''' asking the user to confirm.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      'Placement of Screen Specific CancelButton_Click controls required
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
      End With

    End Sub

#End Region

  End Class
End Namespace
