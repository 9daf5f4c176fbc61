' Drives the sales order editor screen: it handles key presses, selector dialogs and combo box
' changes, reloads dependent lists, decides which controls are enabled, and runs the save and
' post-save steps. Screen values live in the Configuration passed to the constructor, and every
' handler reads and writes its Fields, DataBinder, CustomMethods and flags. List data is cached in
' SCREENDATA. A typical change flows through the same steps in order: a handler resets and reloads
' dependent combos, marks the DataBinder dirty, calls Main_RefreshControlPermissions to set the
' save and cancel buttons, calls RefreshState to reapply state-based disabling, and finally runs
' the matching custom screen method. Most change handlers turn exceptions into an abort request on
' the configuration and show a critical error from their Finally block. Saving runs validation,
' the custom pre-save, the DataBinder save, and then Main_PostSave to recalculate totals.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Common
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrder.Editor

    ''' <summary>
    ''' Besides the last computed State, it holds no screen data of its own. Everything else is
    ''' reached through _cfg, so one instance serves the single configuration it was built with.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once in the constructor and never replaced. Every handler, including the Catch and
        ''' Finally blocks, dereferences it, so it has to be non-null.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only RefreshState assigns this, from GetState. It therefore reflects the fields as they
        ''' were at the last refresh, not as they are now.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Gives read access to code elsewhere in the assembly. It can lag behind field edits made
        ''' since RefreshState last ran.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property


        ''' <summary>
        ''' Only stores the configuration. Nothing is loaded or refreshed here, so permissions and
        ''' state come from later calls to the refresh methods.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Maps function keys and Alt shortcuts to focus moves and to the save and cancel buttons.
        ''' F12 and F11 only highlight a button. Alt+S and Alt+C act, but only when that button's
        ''' current permission is Enabled. Comparison binds tighter than And, so e.Alt And e.KeyCode
        ''' = Keys.S means Alt is held and the key is S.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            'https://msdn.microsoft.com/en-us/library/system.windows.forms.keys.aspx
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        ' F7 and F8 differ only in the Boolean passed to SelectNextControl. Both
                        ' start from the control that currently has focus on the screen.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' This permission check guards the shortcut. MainSaveButton_Click repeats
                        ' the same check itself, so a direct call is guarded too.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' The handler gets Nothing for sender and e, and the save path passes
                            ' both on to the custom pre-save method unchanged.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            ' The cancel handler sets the dialog result straight away; there is no
                            ' unsaved-changes check on this path.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex2 As ScreenDataException
                ' Screen data failures keep their own error type, message, parameter text and user
                ' text for the abort. Any other exception becomes SystemError.Unexpected, carrying
                ' the exception object itself.
                _cfg.SetAbortAndClose(ex2.ErrorType, ex2.Message, Nothing, ex2.ParameterText, ex2.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' The abort flag is checked in Finally, so the critical-error screen appears after
                ' the failure has been recorded. The flag lives on the shared configuration, so an
                ' abort already set there also triggers it.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Opens the client selector dialog and, unless it was cancelled, copies the chosen ID and
        ''' name back into the fields. Main_IsActive is True only while the order has no
        ''' SalesOrderID. Main_IsNotAnonymous follows whether the stock type selection equals 3.
        ''' This handler is not wrapped in the abort handling the change handlers use.
        ''' </summary>
        Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result = MainForm.OpenDialog(GetType(Client_WithAdd.Selector.Configuration), New Client_WithAdd.Selector.SpawnParameters With {
                                                     .Main_IsActive = Not _cfg.Fields.SalesOrderID.HasValue,
                                                     .ClientID = Nothing,
                                                     .Main_IsNotAnonymous = _cfg.Fields.StockTypeIDComboBox.SelectedValue = 3
                                                 })
                If Not result.Result = DialogResult.Cancel Then
                    Dim previousValue = .ClientID
                    ' The suppression flag is raised around the programmatic update of the ID and
                    ' display text and lowered before the explicit change call below. As a result,
                    ' the dependent refresh runs once, through that call.
                    WFSV.IsSuppressEvents = True
                    .ClientID = CType(result.Fields, Client_WithAdd.Selector.Fields).ClientID
                    .ClientIDSelector.Value = DirectCast(result.Fields, Client_WithAdd.Selector.Fields).ClientName
                    WFSV.IsSuppressEvents = False

                    ' With nullable IDs, previousValue <> .ClientID yields Nothing whenever either
                    ' side is Nothing, and If treats Nothing as False. The two extra clauses catch
                    ' those null transitions. For example, Nothing to 42 gives Nothing for the
                    ' first clause and True for the second. 42 to 57 is caught by the first
                    ' clause. 42 to 42, or Nothing to Nothing, causes no refresh.
                    If previousValue <> .ClientID OrElse (Not previousValue.HasValue AndAlso .ClientID.HasValue) OrElse (previousValue.HasValue AndAlso Not .ClientID.HasValue) Then
                        _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Follows the same flow as the client selector, but for the selling client, and it always
        ''' filters with Main_IsNotAnonymous and Main_IsNotWWAgency set to True. A change only marks
        ''' the form dirty and refreshes the buttons through SellingClientIDSelector_TextChanged; no
        ''' lists depend on it.
        ''' </summary>
        Public Sub SellingClientIDSelectorButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result = MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {
                                                     .Main_IsActive = Not _cfg.Fields.SalesOrderID.HasValue,
                                                     .ClientID = Nothing,
                                                     .Main_IsNotAnonymous = True,
                                                     .Main_IsNotWWAgency = True
                                                 })
                If Not result.Result = DialogResult.Cancel Then
                    Dim previousValue = .SellingClientID
                    WFSV.IsSuppressEvents = True
                    .SellingClientID = CType(result.Fields, Client.Selector.Fields).ClientID
                    .SellingClientIDSelector.Value = DirectCast(result.Fields, Client.Selector.Fields).ClientName
                    WFSV.IsSuppressEvents = False

                    ' Uses the same nullable change test as for ClientID. A change from or to
                    ' Nothing is caught by the second or third clause, because the plain <> gives
                    ' Nothing in those cases.
                    If previousValue <> .SellingClientID OrElse (Not previousValue.HasValue AndAlso .SellingClientID.HasValue) OrElse (previousValue.HasValue AndAlso Not .SellingClientID.HasValue) Then _cfg.BusinessLogic.SellingClientIDSelector_TextChanged(sender, e)

                End If
            End With
        End Sub

        ''' <summary>
        ''' Rebuilds everything that hangs off the client: the order contact list, the two agency
        ''' flags and, through them, the sale location list. It then selects the client's default
        ''' contact. It ends with the standard tail in this order: dirty flag, permission refresh,
        ''' state refresh, custom method. That order lets the custom code see refreshed permissions
        ''' and state.
        ''' </summary>
        Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    'Set Values And State variables of any dependent members
                    .OrderContactIDComboBox.SelectedValue = Nothing
                    ' Clearing the selection first means a contact from the previous client never
                    ' survives the reload. With no client, the combo is not reinitialised; it
                    ' keeps its old items but is disabled through its dependency permission.
                    If .ClientID.HasValue Then
                        .OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' The second argument is True only for a new order, the same test used for
                        ' the selector's Main_IsActive. The result is kept in SCREENDATA. A failed
                        ' load becomes a ScreenDataException, which the Catch below turns into an
                        ' abort.
                        SCREENDATA.OrderContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, Not .SalesOrderID.HasValue, False)
                        If Not SCREENDATA.OrderContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OrderContactIDComboBox_CACHEITEM, False, False)
                        ' The list is loaded inside the suppression flag, so filling the combo is
                        ' not handled as a user change of selection.
                        WFSV.IsSuppressEvents = True
                        .OrderContactIDComboBox.Initialize(SCREENDATA.OrderContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTNAMEANDEMAIL)
                        WFSV.IsSuppressEvents = False
                    Else
                        .OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

                    End If

                    ' populating fields
                    If Not .ClientID.HasValue Then .OrderContactIDComboBox.SelectedValue = Nothing
                    ' Together with the preceding statement, this clears the selection in both
                    ' branches. Whatever the client, the contact starts empty before the default
                    ' is applied below.
                    If .ClientID.HasValue Then .OrderContactIDComboBox.SelectedValue = Nothing
                    ' Each agency flag comes from its own Client_SimpleList lookup for the client,
                    ' so there are two data-layer calls. Each flag is False when there is no
                    ' client.
                    .IsNotWWAgency = If(.ClientID.HasValue, RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False).GetSingleValue(Of Boolean)(Client_SimpleList.Fields.ISNOTWWAGENCY, True), False)
                    ' Each flag's handler reloads the sale location list, which needs both flags
                    ' to have values. The first call still sees the previous IsWWAgency. The
                    ' second call, made after IsWWAgency is set, is the one that leaves the list
                    ' matching the new client. Both handlers catch their own errors instead of
                    ' passing them up.
                    IsNotWWAgency_TextChanged(sender, e)
                    .IsWWAgency = If(.ClientID.HasValue, RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False).GetSingleValue(Of Boolean)(Client_SimpleList.Fields.ISWWAGENCY, True), False)
                    IsWWAgency_TextChanged(sender, e)

                    ' Selects the client's default contact from Contact_ClientDefault. With no
                    ' client, CType(Nothing, Integer?) leaves the selection empty.
                    .OrderContactIDComboBox.SelectedValue = If(.ClientID.HasValue, RENNONOR.DataLayer.Contact_ClientDefault.Get(.ClientID).GetSingleValue(Of Integer?)(Contact_ClientDefault.Fields.CONTACTID, False), CType(Nothing, Integer?))

                    'Refresh State and all control permissions to reflect possible reset of any dependent state variables
                    _cfg.DataBinder.IsDirty = True
                    ' Permissions are refreshed before RefreshState. The permission refresh sets
                    ' the save button's modal permission from IsDirty and Main_IsValid.
                    ' RefreshState then recomputes state and calls ApplyPermissionType on the save
                    ' button and the state-dependent controls.
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)
                    RefreshState()

                    'Additional CustomScreenCode - to reapply state and control permissions if necessary only
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ClientIDSelector_TextChanged(sender, e)
                    ' A custom result can raise a screen data error, which aborts through the
                    ' Catch below. It can also carry a message, which is shown without stopping
                    ' the handler.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Sale-by has no dependents, so a change only marks the form dirty and recomputes the save
        ''' and cancel buttons. There is no RefreshState or custom method call.
        ''' </summary>
        Public Sub SaleByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' A stock type change reloads both the delivery and dispatch location lists and clears the
        ''' selling client. It then refreshes permissions and state, because three of the flags
        ''' GetState builds come from the stock type.
        ''' </summary>
        Public Sub StockTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    'Set Values And State variables of any dependent members
                    .DeliveryLocationIDComboBox.SelectedValue = Nothing
                    ' The two location combos are filled from separate Location_ByStockType calls
                    ' with identical arguments, each stored in its own SCREENDATA item. With no
                    ' stock type, both keep their cleared selection and are disabled by
                    ' dependency.
                    If .StockTypeIDComboBox.SelectedValue.HasValue Then
                        .DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' The third argument is True only for a new order, as in the other list
                        ' loads. A failed load throws and aborts the screen through the Catch.
                        SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(False, .StockTypeIDComboBox.SelectedValue, Not .SalesOrderID.HasValue, True)
                        If Not SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        .DeliveryLocationIDComboBox.Initialize(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Data, Location_ByStockType.Fields.LOCATIONID, Location_ByStockType.Fields.LOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

                    End If

                    .DispatchLocationIDComboBox.SelectedValue = Nothing
                    If .StockTypeIDComboBox.SelectedValue.HasValue Then
                        .DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(False, .StockTypeIDComboBox.SelectedValue, Not .SalesOrderID.HasValue, True)
                        If Not SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        .DispatchLocationIDComboBox.Initialize(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Data, Location_ByStockType.Fields.LOCATIONID, Location_ByStockType.Fields.LOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

                    End If

                    ' populating fields
                    If Not .StockTypeIDComboBox.SelectedValue.HasValue Then .DeliveryLocationIDComboBox.SelectedValue = Nothing
                    If .StockTypeIDComboBox.SelectedValue.HasValue Then .DeliveryLocationIDComboBox.SelectedValue = Nothing
                    ' The selling client is cleared whichever way the stock type changed.
                    ' SellingClientID is assigned directly rather than through the selector
                    ' dialog, so the DataBinder has to redraw the selector's display value
                    ' afterwards.
                    If Not .StockTypeIDComboBox.SelectedValue.HasValue Then .SellingClientID = Nothing
                    If Not .StockTypeIDComboBox.SelectedValue.HasValue Then _cfg.DataBinder.SellingClientIDSelector_SetDisplayValue()
                    If .StockTypeIDComboBox.SelectedValue.HasValue Then .SellingClientID = Nothing
                    If .StockTypeIDComboBox.SelectedValue.HasValue Then _cfg.DataBinder.SellingClientIDSelector_SetDisplayValue()

                    'Refresh State and all control permissions to reflect possible reset of any dependent state variables
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)
                    ' RefreshState matters here because the stock type flags decide whether the
                    ' delivery location and the selling client controls are disabled.
                    RefreshState()

                    'Additional CustomScreenCode - to reapply state and control permissions if necessary only
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockTypeIDComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Called from the selling client selector button only when the ID actually changed. It
        ''' updates just the dirty flag and the button permissions.
        ''' </summary>
        Public Sub SellingClientIDSelector_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the sale location list from both agency flags. It does not mark the form dirty
        ''' or refresh permissions, so callers that need this, such as ClientIDSelector_TextChanged,
        ''' do it afterwards.
        ''' </summary>
        Public Sub IsNotWWAgency_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    'Set Values And State variables of any dependent members
                    .SaleLocationIDComboBox.SelectedValue = Nothing
                    ' And evaluates both sides, and either flag being Nothing disables the combo
                    ' by dependency. ClientIDSelector_TextChanged always gives both flags a value,
                    ' False when there is no client, so this branch is taken on that path.
                    If .IsNotWWAgency.HasValue And .IsWWAgency.HasValue Then
                        .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' The two flag values are passed positionally among fixed Boolean
                        ' arguments. The first argument is True only for a new order.
                        SCREENDATA.SaleLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(Not .SalesOrderID.HasValue, False, True, .IsNotWWAgency.Value, .IsWWAgency.Value, False, True, False)
                        If Not SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SaleLocationIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        .SaleLocationIDComboBox.Initialize(SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Identical to IsNotWWAgency_TextChanged. Whichever of the two runs last decides the sale
        ''' location list, so a change to either flag needs its handler run afterwards to keep the
        ''' list current.
        ''' </summary>
        Public Sub IsWWAgency_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    'Set Values And State variables of any dependent members
                    .SaleLocationIDComboBox.SelectedValue = Nothing
                    If .IsNotWWAgency.HasValue And .IsWWAgency.HasValue Then
                        .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        SCREENDATA.SaleLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(Not .SalesOrderID.HasValue, False, True, .IsNotWWAgency.Value, .IsWWAgency.Value, False, True, False)
                        If Not SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SaleLocationIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        .SaleLocationIDComboBox.Initialize(SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' No lists depend on the delivery location, so only the dirty flag and the buttons are
        ''' refreshed.
        ''' </summary>
        Public Sub DeliveryLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Besides the dirty flag and button refresh, a dispatch location change runs the custom
        ''' screen method. Its error or message is handled as in the other handlers.
        ''' </summary>
        Public Sub DispatchLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)

                    'Additional CustomScreenCode - to reapply state and control permissions if necessary only
                    _cfg.CustomMethodResult = _cfg.CustomMethods.DispatchLocationIDComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' A contact change only marks the form dirty and recomputes the save and cancel buttons.
        ''' </summary>
        Public Sub OrderContactIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' A sale location change also runs the custom screen method after the button refresh.
        ''' </summary>
        Public Sub SaleLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NonContextual)

                    'Additional CustomScreenCode - to reapply state and control permissions if necessary only
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SaleLocationIDComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub


        ''' <summary>
        ''' Sets the save and cancel buttons from the dirty flag and Main_IsValid. The save button's
        ''' modal permission is Enabled only when the form is both dirty and valid, and Incomplete
        ''' otherwise. For example, a dirty form with every required value except the order contact
        ''' gives Incomplete, and so does a valid form that is not dirty.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' A Static local in an instance method keeps its value per instance between calls. It
            ' starts False and records the dirty flag seen when that flag last changed.
            Static manageControlIsEnabledPrevious As Boolean

            With _cfg.Fields
                Dim manageControlIsEnabled As Boolean = _cfg.DataBinder.IsDirty
                Dim saveControlIsEnabled As Boolean = True
                If Not Main_IsValid() Then saveControlIsEnabled = False

                Dim saveControlStateChangeToEnabledType As PermissionType
                Dim saveControlStateChangeToIncompleteType As PermissionType
                ' Updates the remembered flag only when the dirty state differs from the previous
                ' call.
                If manageControlIsEnabled <> manageControlIsEnabledPrevious Then
                    manageControlIsEnabledPrevious = manageControlIsEnabled
                    If manageControlIsEnabled Then
                        saveControlStateChangeToEnabledType = PermissionType.Disabled
                        saveControlStateChangeToIncompleteType = PermissionType.Incomplete
                    Else
                        saveControlStateChangeToEnabledType = PermissionType.Enabled
                        saveControlStateChangeToIncompleteType = PermissionType.Enabled
                    End If
                End If

                If manageControlIsEnabled AndAlso saveControlIsEnabled Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Incomplete
                End If


                ' A clean form restores the cancel button's default caption. A dirty one shows
                ' &Cancel, whose ampersand gives the Alt+C mnemonic that KeyDown also handles. The
                ' cancel button stays enabled either way.
                If Not manageControlIsEnabled Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Returns False at the first of eight required values that is missing: both delivery
        ''' amounts, the client, and the sale-by, stock type, dispatch location, order contact and
        ''' sale location selections. The delivery location and selling client are not checked, so
        ''' the save button can be enabled while they are empty.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields
                If Not .DeliveryExcVat.HasValue Then Return False
                If Not .DeliveryIncVAT.HasValue Then Return False
                If Not .ClientID.HasValue Then Return False
                If Not .SaleByUIDComboBox.SelectedValue.HasValue Then Return False
                If Not .StockTypeIDComboBox.SelectedValue.HasValue Then Return False
                If Not .DispatchLocationIDComboBox.SelectedValue.HasValue Then Return False
                If Not .OrderContactIDComboBox.SelectedValue.HasValue Then Return False
                If Not .SaleLocationIDComboBox.SelectedValue.HasValue Then Return False

            End With
            Return True
        End Function


        ''' <summary>
        ''' Builds the State from seven positional flags, in this order: new order, client ID
        ''' exactly 1, has a SalesOrderID, has a WooCommerceID, and stock type exactly 3, 2 and 1.
        ''' What each flag means depends on State's constructor order. Reordering the flags here
        ''' therefore changes which controls RefreshState disables.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(
                    Not .SalesOrderID.HasValue,
                    GeneralHelpers.ExactMatch(.ClientID, 1),
                    .SalesOrderID.HasValue,
                    .WooCommerceID.HasValue,
                    GeneralHelpers.ExactMatch(.StockTypeIDComboBox.SelectedValue, 3),
                    GeneralHelpers.ExactMatch(.StockTypeIDComboBox.SelectedValue, 2),
                    GeneralHelpers.ExactMatch(.StockTypeIDComboBox.SelectedValue, 1)
                )

            End With
        End Function

        ''' <summary>
        ''' Recomputes the State and reapplies state-based disabling in three phases. First, each
        ''' affected control's state permission is reset, so a Disabled left by an earlier state is
        ''' cleared. Next, the rules set Disabled wherever they hold. Only then is
        ''' ApplyPermissionType called for each control.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    'Recalculate state enum
                    _currentState = GetState()

                    ' No state rule targets the save button. It is still reset and reapplied along
                    ' with the other controls.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .ClientIDSelector.ControlPermissions.ResetState()
                    .ClientIDSelector_Button.ControlPermissions.ResetState()
                    .SellingClientIDSelector.ControlPermissions.ResetState()
                    .SellingClientIDSelector_Button.ControlPermissions.ResetState()
                    .DeliveryLocationIDComboBox.ControlPermissions.ResetState()
                    .OrderContactIDComboBox.ControlPermissions.ResetState()

                    ' Several rules can hit one control. Delivery location is disabled by either
                    ' of two stock type flags, and the selling client selector and its button by
                    ' either of two others. No rule sets Enabled, so only the reset above can
                    ' re-enable these controls.
                    If _currentState.HasWooCommerceID Then .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.HasWooCommerceID Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.StockTypeID_Broking Then .DeliveryLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.StockTypeID_DutyPaid Then .DeliveryLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.ClientID_Anonymous Then .OrderContactIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.StockTypeID_Bonded Then .SellingClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.StockTypeID_Bonded Then .SellingClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.StockTypeID_DutyPaid Then .SellingClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.StockTypeID_DutyPaid Then .SellingClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    'determine new permissionstate based on states of permissioncontrol, state and dependency
                    .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                    .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                    .SellingClientIDSelector.ControlPermissions.ApplyPermissionType()
                    .SellingClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                    .DeliveryLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                    .OrderContactIDComboBox.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(SystemError.Unexpected, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub


        ''' <summary>
        ''' Runs the save pipeline: permission guard, DataBinder pre-save validation, custom
        ''' pre-save, DataBinder save, then closing, refreshing and post-save depending on the
        ''' configuration flags. Any failure before the save simply exits and leaves the form as it
        ''' is.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim validationPassed As Boolean = True
            Dim saveSuccess As Boolean = True
            Dim reloadControllingSelectors As Boolean = False


            With _cfg.Fields

                'Only proceed if control is enabled
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub

                'Validate the form
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                'Execute the custom screen code Presave function
                Try
                    ' A custom pre-save can veto the save, optionally with a message. If it
                    ' throws, the exception is logged and the save is skipped instead of aborting
                    ' the screen.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                'Save the form - Which saves and refreshes the databound objects on the form
                saveSuccess = _cfg.DataBinder.Main_Save()

                ' Post-save runs only after a successful save. Its Boolean result is not checked
                ' here.
                If saveSuccess Then reloadControllingSelectors = True

                'Conditions based actions
                If saveSuccess And validationPassed Then
                    ' With IsCloseOnSave, setting DialogResult to OK closes the modal dialog once
                    ' the handler returns, so Main_PostSave below still runs first. Otherwise,
                    ' when the form is not reset on save, it is re-initialised and refreshed
                    ' before post-save runs.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If

                If reloadControllingSelectors Then _cfg.BusinessLogic.Main_PostSave()

                ' The reset refresh happens after Main_PostSave, unlike the non-reset refresh
                ' above, so it follows the totals recalculation. If IsCloseOnSave and
                ' IsResetOnSave are both set, both the OK result and this refresh happen.
                If saveSuccess And validationPassed AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With
        End Sub


        ''' <summary>
        ''' Sets the Cancel dialog result without checking for unsaved changes. KeyDown's Alt+C
        ''' reaches this only when the cancel button's permission is Enabled.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' Recalculates the order's totals after a save and needs a SalesOrderID to do so. A failed
        ''' calculation is logged only when it is not a validation failure, but its user message is
        ''' always shown. The method returns False on any failure.
        ''' </summary>
        Friend Function Main_PostSave() As Boolean

            With _cfg.Fields
                ' In a single-line If, every statement after Then is conditional, including the
                ' one after the colon. Return False therefore runs only when the ID is missing.
                If Not .SalesOrderID.HasValue Then MessageBoxHelper.ShowOK("Post Save Field SalesOrderID is NULL", False) : Return False

                Dim result As ProcResult
                Dim success As Boolean = True

                result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If
                Return success
            End With
        End Function

    End Class
End Namespace
