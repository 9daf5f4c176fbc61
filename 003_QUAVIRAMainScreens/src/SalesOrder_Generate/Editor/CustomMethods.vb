' Provides the sales-order editor's hooks: a pre-save credit check and two handlers that keep the
' sale and dispatch location boxes in step with the client and the current user. All of them read
' and write the editor fields held by the Configuration given to the constructor. Each returns a
' custom-method result: success, an error carrying the failing data-layer result, or cancel when
' the user declines to save over a negative credit balance. Choosing a sale location for a client
' that is not an agency also stores it as the user's current location.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports DAL = QUAVIRA.Common.DAL

Namespace SalesOrder_Generate.Editor

    Public Class CustomMethods

        Inherits CloudStreet.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Set once in the constructor; every handler reaches the editor fields through it.
        ''' </summary>
        Private _cfg As Configuration

#Region " Constructors "

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Main Editor/Browser "

        Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' Balance lookup for the selected client; a failed lookup returns an error, and an
                ' empty result skips the check and falls through to success.
                Dim result As DAL.Framework.CacheItem = RENNONOR.DataLayer.ClientReceipt_Balance.Get(.ClientID)
                If Not result.Success Then Return New CustomMethodError(result)
                If result.IsEmpty = False Then
                    Dim clientName As String = result.Data.Rows(0).Field(Of String)(DAL.Silos.ClientReceipt_Balance.Fields.CLIENTNAME)
                    Dim creditLimit As Decimal? = result.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.ClientReceipt_Balance.Fields.CREDITLIMIT)
                    Dim creditOutstanding As Decimal? = result.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.ClientReceipt_Balance.Fields.CLIENTBALANCE)
                    Dim creditRemaining As Decimal? = result.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.ClientReceipt_Balance.Fields.CREDITLIMITREMAINING)
                    ' Only a negative remaining credit prompts; -200 prompts while 0 does not, and
                    ' a Nothing value makes the lifted comparison Nothing, which If treats as
                    ' false, so the save goes ahead.
                    If creditRemaining < 0 Then
                        ' Amounts are formatted as two-decimal currency; only the limit is
                        ' defaulted to zero, so a missing outstanding or remaining value prints as
                        ' blank.
                        Dim message As String = clientName & vbNewLine & vbNewLine _
                            & $"Credit Limit: {String.Format("{0:C2}", creditLimit.GetValueOrDefault())}{vbNewLine}" _
                            & $"Credit Outstanding: {String.Format("{0:C2}", creditOutstanding)}{vbNewLine}" _
                            & $"Credit Remaining: {String.Format("{0:C2}", creditRemaining)}{vbNewLine}{vbNewLine}" _
                            & "Are you sure you want to continue?"
                        ' Yes returns success and lets the save continue; any other answer returns
                        ' a cancel result.
                        Dim ok As Windows.Forms.DialogResult = CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(message, False)
                        If ok = Windows.Forms.DialogResult.Yes Then
                            Return New CustomMethodSuccess
                        Else
                            Return New CustomMethodCancel
                        End If
                    End If
                End If
                Return New CustomMethodSuccess
            End With
        End Function

#End Region

#Region " ClientID SelectedValueChanged "

        Friend Function ClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult

            With _cfg.Fields
                ' An agency client just takes the first sale location; otherwise both location
                ' boxes are set to the current user's stored location.
                If .ClientID.HasValue AndAlso .IsWWAgency = True Then
                    .SaleLocationIDComboBox.SelectFirstItem()
                Else
                    ' Exactly one user row is required; a failed read or a row count other than
                    ' one returns an error before either box changes.
                    Dim result As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser.Get(WFSV.CurrentUser.UserID, False)
                    If Not result.Success Then Return New CustomMethodError(result)
                    If Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)
                    .DispatchLocationIDComboBox.SelectedValue = result.Data.Rows(0).Field(Of Nullable(Of Integer))(DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)
                    .SaleLocationIDComboBox.SelectedValue = result.Data.Rows(0).Field(Of Nullable(Of Integer))(DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)
                End If
            End With

            Return New CustomMethodSuccess

        End Function

#End Region

        Friend Function SaleLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                If Me._cfg.Fields.IsNotWWAgency Then
                    Dim result As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser.Get(WFSV.CurrentUser.UserID, False)
                    If Not result.Success Then Return New CustomMethodError(result)
                    If Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)
                    ' For a client that is not an agency, dispatch always mirrors the sale
                    ' location.
                    .DispatchLocationIDComboBox.SelectedValue = .SaleLocationIDComboBox.SelectedValue
                    Dim selLoc As Nullable(Of Integer) = .SaleLocationIDComboBox.SelectedValue
                    Dim userCurrentLoc As Nullable(Of Integer) = result.Data.Rows(0).Field(Of Nullable(Of Integer))(DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)
                    ' Writes only when both values exist and differ: a sale location of 3 against
                    ' a stored 5 updates the user's location to 3, while equal or missing values
                    ' write nothing.
                    If selLoc.HasValue And userCurrentLoc.HasValue AndAlso selLoc.Value <> userCurrentLoc.Value Then
                        Dim procResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.DBUser_UpdateCurrentLocation.Execute(.SaleLocationIDComboBox.SelectedValue, WFSV.CurrentUser.UserID)
                        If Not procResult.Success Then Return New CustomMethodError(procResult)
                    End If
                Else
                    ' For an agency client, once a client is chosen, the dispatch location is
                    ' cleared.
                    If .ClientID IsNot Nothing Then
                        .DispatchLocationIDComboBox.SelectedValue = Nothing
                    End If
                End If
            End With
            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
