' Drives the sales order editor's field logic: after initialisation it defaults the client, and
' before saving it checks the client's credit position and may ask the user to confirm. The other
' handlers react to field changes in a chain: the client selector picks a sale location, a sale
' location change sets the dispatch location and may store the user's current location, and the
' stock type and dispatch selections decide which client and delivery fields are cleared. Each
' method returns an ICustomMethodResult, so the base framework can go on, stop with an error or
' cancel. State is shared through the Configuration passed to the constructor.
Imports CloudStreet.WinForms.Helpers.MessageBoxHelper
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL

Namespace SalesOrder.Editor

    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Holds the fields and data binder that every handler reads and writes, so it must be
        ''' supplied before any handler runs.
        ''' </summary>
        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult

            ' Fills ClientID only when it is empty: Nothing becomes 1, while an existing 5 stays
            ' 5. The selector display is then refreshed to match.
            _cfg.Fields.ClientID = _cfg.Fields.ClientID.GetValueOrDefault(1)
            _cfg.DataBinder.ClientIDSelector_SetDisplayValue()

            Return New CustomMethodSuccess()
        End Function


        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

            ' A failed lookup stops the save with an error. An empty result lets the save go ahead
            ' with no credit check.
            Dim result = DataLayer.ClientReceipt_Balance.Get(_cfg.Fields.ClientID)

            If Not result.Success Then Return New CustomMethodError(result)

            If Not result.IsEmpty Then
                Dim clientName = result.Data.Rows(0).Field(Of String)(Silos.ClientReceipt_Balance.Fields.CLIENTNAME)
                Dim creditLimit = result.Data.Rows(0).Field(Of Decimal?)(Silos.ClientReceipt_Balance.Fields.CREDITLIMIT)
                Dim clientBalance = result.Data.Rows(0).Field(Of Decimal?)(Silos.ClientReceipt_Balance.Fields.CLIENTBALANCE)
                Dim creditRemaining = result.Data.Rows(0).Field(Of Decimal?)(Silos.ClientReceipt_Balance.Fields.CREDITLIMITREMAINING)

                ' The comparison is on a nullable value, so a null CREDITLIMITREMAINING is not
                ' True and no prompt appears. A remaining value of -200 shows the prompt, with
                ' each amount formatted as currency to two decimals.
                If creditRemaining < 0 Then

                    Dim msg = clientName + vbCrLf + vbCrLf +
                        String.Format("Credit Limit: {0}", String.Format("{0:C2}", creditLimit.GetValueOrDefault()) + vbCrLf) +
                        String.Format("Credit Outstanding: {0}", String.Format("{0:C2}", clientBalance) + vbCrLf) +
                        String.Format("Credit Remaining: {0}", String.Format("{0:C2}", creditRemaining) + vbCrLf + vbCrLf) +
                        "Are you sure you want to continue?"

                    ' Any answer other than Yes cancels the save rather than reporting an error.
                    If ShowYesNo(msg, False) <> DialogResult.Yes Then Return New CustomMethodCancel()
                End If

            End If

            Return New CustomMethodSuccess()
        End Function

        Friend Function ClientIDSelector_TextChanged(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                ' When a client is set and IsNotWWAgency is false, the first sale location is
                ' chosen. Otherwise the location comes from the current user's stored
                ' CURRENTLOCATIONID, which must come back as exactly one row.
                If .ClientID.HasValue AndAlso Not .IsNotWWAgency Then
                    .SaleLocationIDComboBox.SelectFirstItem()
                Else

                    Dim result = DataLayer.DBUser.Get(WFSV.CurrentUser.UserID, False)
                    If Not result.Success Then Return New CustomMethodError(result)
                    If Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)

                    .SaleLocationIDComboBox.SelectedValue = result.Data.Rows(0).Field(Of Integer?)(Silos.DBUser.Fields.CURRENTLOCATIONID)
                End If

            End With

            Return New CustomMethodSuccess()
        End Function

        Friend Function StockTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                ' Each stock type clears the fields that do not apply to it: 3 clears the selling
                ' client, 2 clears the delivery location, and 1 clears both. Types 3 and 2 also
                ' drop ClientID and the order contact when ClientID is still the default of 1 set
                ' by PostInitialise. Any other value changes nothing.
                Select Case .StockTypeIDComboBox.SelectedValue
                    Case 3
                        If .ClientID = 1 Then
                            .ClientID = Nothing
                            .ClientIDSelector.Value = Nothing
                            .OrderContactIDComboBox.SelectedValue = Nothing
                        End If
                        .SellingClientID = Nothing
                        .SellingClientIDSelector.Value = Nothing
                    Case 2
                        If .ClientID = 1 Then
                            .ClientID = Nothing
                            .ClientIDSelector.Value = Nothing
                            .OrderContactIDComboBox.SelectedValue = Nothing
                        End If
                        .DeliveryLocationIDComboBox.SelectedValue = Nothing
                    Case 1
                        .DeliveryLocationIDComboBox.SelectedValue = Nothing
                        .SellingClientID = Nothing
                        .SellingClientIDSelector.Value = Nothing
                End Select

            End With

            Return New CustomMethodSuccess()
        End Function

        Friend Function DispatchLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                ' Only stock type 3 with a dispatch location copies it into the delivery location.
                ' Any other case clears the delivery location.
                If .StockTypeIDComboBox.SelectedValue = 3 AndAlso .DispatchLocationIDComboBox.SelectedValue IsNot Nothing Then
                    .DeliveryLocationIDComboBox.SelectedValue = .DispatchLocationIDComboBox.SelectedValue
                Else
                    .DeliveryLocationIDComboBox.SelectedValue = Nothing
                End If
            End With
            Return New CustomMethodSuccess()
        End Function

        Friend Function SaleLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

            With _cfg.Fields

                If .IsNotWWAgency Then

                    Dim userResult = DataLayer.DBUser.Get(WFSV.CurrentUser.UserID, False)

                    If Not userResult.Success Then Return New CustomMethodError(userResult)
                    If Not userResult.IsSingleRow Then Return New CustomMethodSingleRowDataError(userResult)

                    ' Under stock type 3 the dispatch location is left unchanged rather than
                    ' following the sale location.
                    If (.StockTypeIDComboBox.SelectedValue <> 3) Then
                        .DispatchLocationIDComboBox.SelectedValue = .SaleLocationIDComboBox.SelectedValue
                    End If

                    ' The stored location is rewritten only when it differs, so reselecting the
                    ' same location causes no database update. A failed update returns an error
                    ' after the dispatch location has already been changed.
                    If .SaleLocationIDComboBox.SelectedValue <> userResult.Data.Rows(0).Field(Of Integer?)(Silos.DBUser.Fields.CURRENTLOCATIONID) Then
                        Dim updateLocationResult = DataLayer.DBUser_UpdateCurrentLocation.Execute(.SaleLocationIDComboBox.SelectedValue, WFSV.CurrentUser.UserID)

                        If Not updateLocationResult.Success Then Return New CustomMethodError(updateLocationResult)
                    End If

                Else
                    ' When IsNotWWAgency is false, the dispatch location is cleared instead.
                    .DispatchLocationIDComboBox.SelectedValue = Nothing

                End If

            End With

            Return New CustomMethodSuccess()
        End Function
    End Class
End Namespace
