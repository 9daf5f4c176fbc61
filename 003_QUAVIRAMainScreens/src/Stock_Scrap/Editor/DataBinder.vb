' Binds the stock-scrap editor to a single current-stock row and saves a scrap movement.
' RefreshControls suppresses control events, clears the fields on the first load and takes the
' stock ID from the spawn parameters. LoadScreenData then fetches that row into the shared
' SCREENDATA module, and its values are copied into the ID fields and text boxes. Main_PreSave
' checks the quantity before Main_Save sends the fields to the scrap procedure. IsDirty is reset
' both after a completed load and after a successful save.
Namespace Stock_Scrap.Editor
	Public Class DataBinder
		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Shared configuration that gives access to the fields, the spawn parameters, and the
		''' initialisation and abort flags.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region "Construct & Dispose"

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			IsDirty = False

		End Sub

#End Region

#Region "Internal Methods"

		''' <summary>
		''' With a stock ID, fetches the row and throws ScreenDataException unless the call
		''' succeeded and returned a single row; the second constructor form covers the row-count
		''' case. Without an ID, no fetch is made.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				Dim cacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
				If .CurrentStockID.HasValue Then
					cacheItem = Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.Get(.CurrentStockID)
					If Not cacheItem.Success Then
						Throw New Common.Structures.ScreenDataException(cacheItem)
					ElseIf Not cacheItem.IsSingleRow Then
						Throw New Common.Structures.ScreenDataException(cacheItem, True)
					End If
				Else
					cacheItem = Nothing
				End If
				' Replaced on every call, so a missing ID clears any row left from an earlier
				' load.
				SCREENDATA.CacheItem = cacheItem

			End With
		End Sub

#End Region

#Region "Public Methods"

		Public Sub RefreshControls()

			With _cfg.Fields

				' Suppressing events stops the value assignments below from firing change
				' handlers; the Finally block restores the setting even if LoadScreenData throws.
				CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
				Try

				' Only the first refresh clears the fields and reads the ID from the spawn
				' parameters. Later refreshes reload using the current CurrentStockID, such as the
				' one Main_Save sets.
				If Not _cfg.IsInitialised Then
					.ClientID = Nothing
					.CurrentStockID = Nothing
					.ProductID = Nothing
					.StockLocationID = Nothing
					.StockTypeID = Nothing
					.LocationNameTextBox.Value = Nothing
					.NotesTextBox.Value = Nothing
					.ProductFullNameTextBox.Value = Nothing
					.StockLocationNameTextBox.Value = Nothing
					.StockQtyTextBox.Value = Nothing

					.CurrentStockID = _cfg.SpawnParameters.CurrentStockID
				End If

				LoadScreenData()

				' When the configuration is flagged to abort and close, no values are copied into
				' the controls.
				If Not _cfg.IsAbortAndClose Then

					' Each assignment checks for an ID because the cache item is Nothing without
					' one; in that case the fields keep their cleared or previous values.
					If .CurrentStockID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.CLIENTID)
					If .CurrentStockID IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.PRODUCTID)
					If .CurrentStockID IsNot Nothing Then .StockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID)
					If .CurrentStockID IsNot Nothing Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKTYPEID)
					If .CurrentStockID IsNot Nothing Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.LOCATIONNAME)
					If .CurrentStockID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.NOTES)
					If .CurrentStockID IsNot Nothing Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.PRODUCTFULLNAME)
					If .CurrentStockID IsNot Nothing Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKLOCATIONNAME)
					If .CurrentStockID IsNot Nothing Then .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Movement_CurrentStock_Editor.Fields.STOCKQTY)

					CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
					Me.IsDirty = False

				Else
					CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
				End If
				Finally
					CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
				End Try
			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				' Build the error messages
				Dim errors As New List(Of String)
				' An empty quantity passes this check, because only a value below MinValue adds an
				' error. All messages are joined one per line and shown in a single box.
				If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then errors.Add(String.Format("* Qty to Scrap is less than the minimum value ({0})", .StockQtyTextBox.MinValue))
				If errors.Count > 0 Then
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
				End If

				' Return whether there were no errors
				Return errors.Count = 0

			End With

		End Function

		''' <summary>
		''' On success, the procedure's return value becomes CurrentStockID, so a following
		''' RefreshControls loads that row.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields

				' Perform the data action
				Dim procResult = Common.Helpers.RENNONOR.DataLayer.Movement_StockScrap.Execute(
					.ClientID,
					.NotesTextBox.Value,
					.ProductID,
					.StockLocationID,
					.StockQtyTextBox.Value,
					.StockTypeID
					)

				' Handle success
				If procResult.Success Then
					.CurrentStockID = procResult.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but every failure shows the user
					' message.
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				End If

				' Track whether the screen has a version history, this is used to update ROWVERSION values
				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

				' Indicate success
				Return procResult.Success

			End With

		End Function

#End Region

	End Class
End Namespace
