' Loads one voucher record into the shared screen cache and copies its fields into the editor's
' boxes. RefreshControls drives the flow. On a first pass it clears the boxes and takes the
' voucher number from the spawn parameters. LoadScreenData then fetches the record or empties the
' cache, and the cached row fills each box. Event handling is suppressed for the whole refresh,
' and the dirty flag is cleared at the end.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace VoucherNo.Editor

	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			Me.IsDirty = False

		End Sub

		''' <summary>
		''' Fetching throws unless the lookup succeeds and returns exactly one row, so the cache
		''' never holds a failed or ambiguous result. With no voucher number, the cache is emptied
		''' instead.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields

				If .VoucherNo.HasValue Then
					Dim c = RENNONOR.DataLayer.VoucherNo.Get(.VoucherNo) ' Creates the cached entry...
					If Not c.Success Then Throw New ScreenDataException(c)
					If Not c.IsSingleRow Then Throw New ScreenDataException(c, True)
					SCREENDATA.CacheItem = c
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With

		End Sub

		Public Sub RefreshControls()

			With _cfg.Fields

				WFSV.IsSuppressEvents = True
				Try

				' The boxes are reset only while the configuration is not yet initialised. Later
				' refreshes with no voucher keep whatever the boxes already hold.
				If Not _cfg.IsInitialised Then
					.VoucherNo = Nothing ' The call to LoadScreenData will be skipped if this is Nothing.
					.ClientNameTextBox.Value = Nothing
					.ValueRemainingTextBox.Value = Nothing
					.VoucherNoTextTextBox.Value = Nothing
					.VoucherValueTextBox.Value = Nothing
					.WooCommerceVoucherNoTextBox.Value = Nothing
					.SearchTextBox.Value = Nothing
					.VoucherNo = _cfg.SpawnParameters.VoucherNo
				End If

				LoadScreenData()

				' An abort returns before any box is filled and before IsDirty is reset, so the
				' dirty flag keeps its earlier value.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				If .VoucherNo.HasValue Then
					.ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.VoucherNo.Fields.CLIENTNAME, True)
				End If

				If .VoucherNo.HasValue Then
					.ValueRemainingTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.VoucherNo.Fields.VALUEREMAINING, True)
				End If

				If .VoucherNo.HasValue Then
					.VoucherNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.VoucherNo.Fields.VOUCHERNOTEXT, True)
				End If

				If .VoucherNo.HasValue Then
					.VoucherValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.VoucherNo.Fields.VOUCHERVALUE, True)
				End If

				If .VoucherNo.HasValue Then
					.WooCommerceVoucherNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.VoucherNo.Fields.WOOCOMMERCEVOUCHERNO, True)
				End If

				' With no voucher loaded, a non-empty search box is passed to the custom update
				' method, and any message it returns is shown to the user.
				If Not .VoucherNo.HasValue Then
					If .SearchTextBox.Value IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.UpdateControls(.SearchTextBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				Me.IsDirty = False

			End With

		End Sub

		Public Sub SetControlInitialValues()

		End Sub

	End Class

End Namespace
