' Field-change handlers for the sales order details screen, each wrapped in the same
' Try/Catch/Finally. Any failure is routed into _cfg.SetAbortAndClose, and the Finally hands the
' screen to MainForm.ScreenCriticalError once IsAbortAndClose is set. Plain edit handlers mark
' _cfg.DataBinder dirty and re-run a RefreshControlPermissions pass with the Changed interaction
' type. The stock type, client and delivery client handlers first clear a dependent combo box.
' They then either reload its list into a SCREENDATA cache item, with WFSV.IsSuppressEvents raised
' around Initialize, or hide it when no id is set. The two client selectors then call RefreshState
' and a CustomMethods hook.
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers.Reporting
Imports CloudStreet.WinForms.Controls.ToolStrips
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Screens
Imports QUAVIRA.Common.Security
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.BAL
Imports QUAVIRA.Common

Namespace SalesOrder.Details


    Partial Public Class BusinessLogic
        Inherits CloudStreet.WinForms.Base.BusinessLogic

        ''' <summary>
        ''' Rebuilds the dispatch location list for the chosen stock type and recomputes
        ''' IsDutyOnlyOrBrokingDutyPaid from that stock type's record.
        ''' </summary>
        Public Sub StockTypeID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Cleared before any reload so a location picked under the previous stock type
                    ' is not left selected, whichever branch follows.
                    .DispatchLocationIDComboBox.SelectedValue = Nothing
                    If .StockTypeID.HasValue Then
                        .DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' The third argument is True only while the order has no SalesOrderID yet.
                        ' For example, an unsaved order with StockTypeID 5 calls Get(False, 5,
                        ' True, True). The result is kept in SCREENDATA so the combo box and later
                        ' code share one list.
                        SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(False, .StockTypeID, Not .SalesOrderID.HasValue, True)
                        ' A failed fetch becomes a ScreenDataException built from the cache item,
                        ' so the catch below closes the screen instead of binding an empty or
                        ' partial list.
                        If SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM)
                        ' The flag is raised only for the Initialize call, so code that checks it
                        ' can tell that the list is being loaded rather than changed by the user.
                        WFSV.IsSuppressEvents = True
                        .DispatchLocationIDComboBox.Initialize(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Data, Location_ByStockType.Fields.LOCATIONID, Location_ByStockType.Fields.LOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' With no stock type there is nothing to list, so the combo box is hidden;
                        ' its value was already cleared above.
                        .DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NotVisible
                    End If

                    If .StockTypeID.HasValue Then
                        ' Reads the ISDUTYONLYORBROKINGDUTYPAID column of the stock type's row as
                        ' a Boolean and stores it on Fields for other logic to test.
                        .IsDutyOnlyOrBrokingDutyPaid = RENNONOR.DataLayer.StockType.Get(False, False, False, .StockTypeID, False, False).GetSingleValue(Of Boolean)(StockType.Fields.ISDUTYONLYORBROKINGDUTYPAID, True)
                    Else
                        ' Clearing the stock type resets the flag, so it never keeps the value of
                        ' a previously chosen stock type.
                        .IsDutyOnlyOrBrokingDutyPaid = False
                    End If

                End With

            Catch ex As ScreenDataException
                ' Carries the error type, message, parameter text and user message from the data
                ' layer result into the abort request.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is passed whole as the third argument, with the other
                ' arguments left at their defaults.
                _cfg.SetAbortAndClose(, , ex)
            Finally
                ' Runs on success and failure alike, so the critical-error path fires only when
                ' one of the catches above set the abort flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Marks the screen dirty and re-evaluates the Main section's control permissions, so rules
        ''' that depend on unsaved edits see the change.
        ''' </summary>
        Public Sub ClientPORefTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Same dirty-and-refresh step as the client PO reference; the discount text is not parsed
        ''' or checked here.
        ''' </summary>
        Public Sub DefaultDiscPercentTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Only flags the change; the ex-VAT delivery figure is not copied to or recomputed from
        ''' the inc-VAT box in this handler.
        ''' </summary>
        Public Sub DeliveryExcVatTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Likewise only flags the change; no VAT arithmetic is done between the two delivery boxes
        ''' here.
        ''' </summary>
        Public Sub DeliveryIncVATTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Wired to the date picker's ValueChanged rather than TextChanged, but handled the same
        ''' way.
        ''' </summary>
        Public Sub InvoiceDueDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the built-in change handling first and the screen's custom hook last, so the hook
        ''' sees the refreshed permissions and state.
        ''' </summary>
        Public Sub SellingClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                    ' RefreshState runs after the permission refresh, in the same order as in the
                    ' other handlers that call both.
                    RefreshState()

                    ' The hook's result is stored on _cfg and checked in the two lines below.
                    ' Because the exception check comes first, a hook that signals an error never
                    ' shows its message.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SellingClientIDSelector_TextChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException = True Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage = True Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the order contact list for the new client, clears the invoice address and
        ''' selects the client's default contact, then runs the shared dirty, refresh and custom
        ''' hook steps.
        ''' </summary>
        Public Sub ClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Cleared before the list is rebuilt so a contact from the previous client
                    ' cannot stay selected.
                    .OrderContactIDComboBox.SelectedValue = Nothing
                    If .ClientID.HasValue Then
                        .OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' Contacts are fetched for the selected client; as with dispatch
                        ' locations, the second argument is True only for an order without a
                        ' SalesOrderID.
                        SCREENDATA.OrderContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, Not .SalesOrderID.HasValue, False)
                        If SCREENDATA.OrderContactIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.OrderContactIDComboBox_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        ' Items show CONTACTNAMEANDEMAIL, while the delivery contact list below
                        ' uses CONTACTSHORTNAME.
                        .OrderContactIDComboBox.Initialize(SCREENDATA.OrderContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTNAMEANDEMAIL)
                        WFSV.IsSuppressEvents = False
                    Else
                        .OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NotVisible
                    End If

                    ' Together with the next line this clears the invoice address whether or not a
                    ' client is set.
                    If Not .ClientID.HasValue Then .InvoiceAddressIDComboBox.SelectedValue = Nothing
                    If .ClientID.HasValue Then .InvoiceAddressIDComboBox.SelectedValue = Nothing

                    ' As with the invoice address, these two lines leave the order contact empty
                    ' in both cases before the default is applied.
                    If Not .ClientID.HasValue Then .OrderContactIDComboBox.SelectedValue = Nothing
                    If .ClientID.HasValue Then .OrderContactIDComboBox.SelectedValue = Nothing

                    If .ClientID.HasValue Then
                        ' Applied only after Initialize has loaded this client's contacts, so the
                        ' default id can match an item in the list. GetSingleValue reads CONTACTID
                        ' as a nullable Integer, which allows for a client without a default
                        ' contact.
                        .OrderContactIDComboBox.SelectedValue = RENNONOR.DataLayer.Contact_ClientDefault.Get(.ClientID).GetSingleValue(Of Integer?)(Contact_ClientDefault.Fields.CONTACTID, False)
                    Else
                        .OrderContactIDComboBox.SelectedValue = Nothing
                    End If


                    ' Dirty is set after the default contact is chosen, so the whole client switch
                    ' counts as one user change.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                    RefreshState()

                    _cfg.CustomMethodResult = _cfg.CustomMethods.ClientIDSelector_TextChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException = True Then Throw New ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage = True Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' A new dispatch location only flags the screen dirty and refreshes Main permissions;
        ''' nothing downstream is reloaded.
        ''' </summary>
        Public Sub DispatchLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Unlike the dispatch location, an invoice address change also calls RefreshState after
        ''' the permission refresh.
        ''' </summary>
        Public Sub InvoiceAddressIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same three steps as the invoice address handler, applied to the order contact.
        ''' </summary>
        Public Sub OrderContactIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Rebuilds the delivery contact list for the delivery client. Unlike the client handler,
        ''' it picks no default contact and does not itself mark the screen dirty or refresh
        ''' permissions.
        ''' </summary>
        Public Sub DeliveryClientID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    .DeliveryContactIDComboBox.SelectedValue = Nothing

                    If .DeliveryClientID.HasValue Then
                        .DeliveryContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' Uses the same contact list source and new-order flag as the order
                        ' contact list, keyed by DeliveryClientID instead.
                        SCREENDATA.DeliveryContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.DeliveryClientID, Not .SalesOrderID.HasValue, False)
                        If SCREENDATA.DeliveryContactIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.DeliveryContactIDComboBox_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .DeliveryContactIDComboBox.Initialize(SCREENDATA.DeliveryContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' Without a delivery client the delivery contact box is hidden; its value
                        ' was already cleared at the top of the handler.
                        .DeliveryContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NotVisible
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Refreshes the DeliveryDetails section's permissions rather than Main's, since this field
        ''' belongs to the delivery details group.
        ''' </summary>
        Public Sub DeliveryFirstNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    DeliveryDetails_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Changed)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

    End Class

End Namespace
