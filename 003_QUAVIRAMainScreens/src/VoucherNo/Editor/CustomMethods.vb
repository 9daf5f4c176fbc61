' Performs the voucher search behind the search box and copies the single matching row into the
' screen's fields. PostInitialise seeds the search box from Fields.VoucherNo and reuses the
' Validated handler, which calls UpdateControls. UpdateControls then refreshes permissions, so
' Save reflects whether a voucher was found.
Imports QUAVIRA.Common.Structures

Namespace VoucherNo.Editor
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            Me._cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult
            With _cfg.Fields
                ' A null VoucherNo leaves the search box empty, which UpdateControls treats as no
                ' voucher.
                .SearchTextBox.Value = .VoucherNo?.ToString()
                ' Errors are caught inside the Validated handler, so this returns success even
                ' when the lookup aborts the screen.
                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
            End With
            Return New CustomMethodSuccess()
        End Function

        Friend Function UpdateControls(ByVal sender As System.Object, ByVal e As System.EventArgs) As ICustomMethodResult

            With _cfg.Fields


                ' Null or empty search text skips the data layer and clears the fields.
                If Not String.IsNullOrEmpty(.SearchTextBox.Value) Then
                    Dim result As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.Get(.SearchTextBox.Value)
                    ' A failed lookup is returned as an error result, which the Validated handler
                    ' turns into an exception.
                    If (Not result.Success) Then
                        Return New CustomMethodError(result)
                    End If

                    ' Only a single matching row selects a voucher. Zero rows or several rows
                    ' clear the fields, so Save stays disabled.
                    If (result.IsSingleRow) Then

                        ' Nullable reads turn database nulls into Nothing, and Main_IsValid treats
                        ' Nothing in its four fields as missing.
                        .VoucherNo = result.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.VoucherNo_Search.Fields.VOUCHERNO)
                        .VoucherNoTextTextBox.Value = result.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.VoucherNo_Search.Fields.VOUCHERNOTEXT)
                        .WooCommerceVoucherNoTextBox.Value = result.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.VoucherNo_Search.Fields.WOOCOMMERCEVOUCHERNO)

                        .ClientNameTextBox.Value = result.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.VoucherNo_Search.Fields.CLIENTNAME)

                        .VoucherValueTextBox.Value = result.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.VoucherNo_Search.Fields.VOUCHERVALUE)
                        .ValueRemainingTextBox.Value = result.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.VoucherNo_Search.Fields.VALUEREMAINING)

                    Else
                        ClearProperties()
                    End If
                Else
                    ClearProperties()
                End If
            End With
            ' Runs after both the fill and the clear paths, so permissions match the values just
            ' written.
            _cfg.BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.UserAction)

            Return New CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Clears the selected voucher and its five detail fields but leaves the search text as
        ''' typed.
        ''' </summary>
        Private Sub ClearProperties()
            With _cfg.Fields
                .VoucherNo = Nothing
                .VoucherNoTextTextBox.Value = Nothing
                .WooCommerceVoucherNoTextBox.Value = Nothing
                .ClientNameTextBox.Value = Nothing
                .VoucherValueTextBox.Value = Nothing
                .ValueRemainingTextBox.Value = Nothing
            End With
        End Sub

    End Class

End Namespace
