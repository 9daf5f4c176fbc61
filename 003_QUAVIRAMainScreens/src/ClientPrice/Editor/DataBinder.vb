' Copies values between the cached client price record and the editor's fields, and saves them
' back. RefreshControls clears the fields on first show, then fills them from the cache item when
' a ClientPriceID exists, or else takes the client and product from the spawn parameters, and
' looks up display names for both selectors. Main_PreSave checks the price before Main_Save sends
' the fields to the data layer. IsDirty is cleared after each rebind and after a successful save,
' and Configuration.Refresh reads it to decide whether to rebind.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientPrice.Editor

	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal configuration As Configuration)

			MyBase.New
			_cfg = configuration

			Me.IsDirty = False

		End Sub


		Private Sub LoadScreenData()
		End Sub

		Public Sub RefreshControls()

			With _cfg.Fields

				' Field assignments below run with events suppressed so they do not trigger change
				' handlers; Finally restores events even if a lookup throws.
				WFSV.IsSuppressEvents = True
				Try

				' On first show every field is cleared, so values from an earlier use of the
				' dialog do not carry over.
				If Not _cfg.IsInitialised Then
					.ClientPriceID = Nothing
					.ClientResalePrice = Nothing
					.RefNo = Nothing
					.ClientID = Nothing
					.ItemPriceTextBox.Value = Nothing
					.ProductID = Nothing
				End If

				Me.LoadScreenData()
				' Stops binding if loading flagged an abort, turning events back on before
				' leaving.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Cached values are read only for an existing record, meaning one whose
				' ClientPriceID is set.
				If .ClientPriceID IsNot Nothing Then
					.ClientResalePrice = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.ClientPrice.Fields.CLIENTRESALEPRICE, True)
				End If
				If .ClientPriceID IsNot Nothing Then
					.RefNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ClientPrice.Fields.REFNO, True)
				End If
				If .ClientPriceID IsNot Nothing Then
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.CLIENTID, True)
				End If
				' For a new record on first show, the client defaults to the spawn parameter;
				' later refreshes keep whatever the user chose.
				If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.ClientID = _cfg.SpawnParameters.ClientID
				End If
				Me.ClientIDSelector_SetDisplayValue()
				If .ClientPriceID IsNot Nothing Then
					.ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.ClientPrice.Fields.ITEMPRICE, True)
				End If
				If .ClientPriceID IsNot Nothing Then
					.ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.ClientPrice.Fields.PRODUCTID, True)
				End If
				If .ClientPriceID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.ProductID = _cfg.SpawnParameters.ProductID
				End If
				Me.ProductIDSelector_SetDisplayValue()

				Finally
				WFSV.IsSuppressEvents = False
				End Try
				Me.IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Property IsDirty As Boolean = False

		Public Sub ClientIDSelector_SetDisplayValue()
			With _cfg.Fields
				If .ClientID IsNot Nothing Then
					' Looks up the client by ID and shows the CLIENTNAME of the first row; an
					' empty result clears the selector.
					Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
					If Common.Helpers.GeneralHelpers.IsNotEmpty(cacheItem.Data) Then
						.ClientIDSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
					Else
						.ClientIDSelector.Value = Nothing
					End If
				Else
					.ClientIDSelector.Value = Nothing
				End If
			End With
		End Sub

		Public Sub ProductIDSelector_SetDisplayValue()
			With _cfg.Fields
				If .ProductID IsNot Nothing Then
					' Same pattern as the client selector, showing PRODUCTFULLNAME for the product
					' ID.
					Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
					If Common.Helpers.GeneralHelpers.IsNotEmpty(cacheItem.Data) Then
						.ProductIDSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
					Else
						.ProductIDSelector.Value = Nothing
					End If
				Else
					.ProductIDSelector.Value = Nothing
				End If
			End With
		End Sub

		''' <summary>
		''' An empty price passes; a price below MinValue adds a message, e.g. MinValue 0 and value
		''' -5 gives "* Quoted Price is less than the minimum value (0)". All messages appear in one
		''' box joined by line breaks, and the result is True only when none were found.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim validationErrors As New List(Of String)()

				If .ItemPriceTextBox.Value IsNot Nothing Then
					If .ItemPriceTextBox.Value < .ItemPriceTextBox.MinValue Then
						validationErrors.Add(String.Format("* Quoted Price is less than the minimum value ({0})", .ItemPriceTextBox.MinValue))
					End If
				End If

				If validationErrors.Count > 0 Then
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrors), False)
				End If

				Return validationErrors.Count = 0
			End With
		End Function

		Public Function Main_Save() As Boolean
			With _cfg.Fields
				Dim procResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.ClientPrice.Save(
				 .ClientID,
				 .ClientPriceID,
				 .ClientResalePrice,
				 .ItemPriceTextBox.Value,
				 .ProductID,
				 .RefNo)

				If procResult.Success Then
					' After a successful save the fields carry the ID returned by the data layer.
					.ClientPriceID = procResult.ReturnValue
					Me.IsDirty = False
				Else
					' Only non-validation failures are logged, but the user message is shown for
					' every failure.
					If procResult.IsNotValidation Then
						MainForm.LogScreenProcResultError(procResult)
					End If
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
				End If
				' Copied on both success and failure.
				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
				Return procResult.Success
			End With
		End Function

	End Class

End Namespace
