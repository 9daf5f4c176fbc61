Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common

Namespace ExcelExport_ProductPrice.Editor
''' <summary>
''' Applies spawn-call values and first-load defaults to the filter fields in _cfg.Fields. It works
''' on field values only, not on controls.
''' </summary>
Public Class DataBinder

	Private ReadOnly _cfg As Configuration

	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

	Public Sub RefreshControls()
		With _cfg.Fields


			' Events are suppressed so that setting values in code does not run change handlers.
			' The flag is turned back on once the reset is done.
			WFSV.IsSuppressEvents = True

			If Not _cfg.IsInitialised Then

				'Main Tab Filters
				.ExportProgressTextBox.Value = Nothing

			End If

			WFSV.IsSuppressEvents = False
			' Values set here come from code, not from the user, so the screen starts clean.
			IsDirty = False

		End With
	End Sub

	Public Sub SetControlInitialValues()

	End Sub

	Public Property IsDirty As Boolean = False

#Region " TAB_MAIN "

	''' <summary>
	''' Fills the main-tab filters. Each spawn value is copied only while MainTab_IsInitialised is
	''' False, so a later refresh keeps what the user has chosen.
	''' </summary>
	Public Sub RefreshTabFilters_MainTab()

		' we need to see if the params were passed in from a spawnCall
		'  if so, default our filter values to them
		' and ONLY these items -- the rest of the form will default by
		' lookup values

		Try

			With _cfg.Fields

				' On first load every filter is cleared first. After that, a spawn value that is
				' absent leaves the filter empty rather than keeping an old value.
				If Not _cfg.IsInitialised Then

					.Main_ClientTypeIDFilter = Nothing
					.Main_DBSearchTextFilter = Nothing
					.Main_IsBiodynamicFilter = False
					.Main_IsOrganicFilter = False
					.Main_IsSparklingFilter = False
					.Main_ProducerIDFilter = Nothing
					.Main_ProductCategoryIDFilter = Nothing
					.Main_ProductSubCategoryIDFilter = Nothing
					.Main_ProductIDFilter = Nothing
					.Main_ProductTypeIDFilter = Nothing
					.Main_StockTypeIDFilter = Nothing
					.Main_SupplierIDFilter = Nothing
					.Main_IsFineWineFilter = False

				End If

				' ID and text filters are copied only when a value was passed. Otherwise they keep
				' whatever the first-load reset gave them.
				If _
				  _cfg.SpawnParameters.Main_ClientTypeID.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_ClientTypeIDFilter =
						  _cfg.SpawnParameters.Main_ClientTypeID
					End If
				End If

				If _cfg.SpawnParameters.Main_DBSearchText IsNot Nothing Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_DBSearchTextFilter =
						  _cfg.SpawnParameters.Main_DBSearchText
					End If
				End If

				' Boolean filters cannot be Nothing, so an absent spawn flag is forced to False.
				' Because the spawn flags default to False, this branch runs only when a caller
				' sets one to Nothing.
				If Not _cfg.SpawnParameters.Main_IsBiodynamic.
				  HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsBiodynamicFilter = False
					End If
				End If

				If _cfg.SpawnParameters.Main_IsBiodynamic.
				  HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsBiodynamicFilter =
						  _cfg.SpawnParameters.Main_IsBiodynamic.Value
					End If
				End If

				If Not _cfg.SpawnParameters.Main_IsOrganic.
				  HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsOrganicFilter = False
					End If
				End If

				If _cfg.SpawnParameters.Main_IsOrganic.
				  HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsOrganicFilter =
						  _cfg.SpawnParameters.Main_IsOrganic.Value
					End If
				End If

				If Not _cfg.SpawnParameters.Main_IsSparkling.
				  HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsSparklingFilter = False
					End If
				End If

				If _cfg.SpawnParameters.Main_IsSparkling.
				  HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsSparklingFilter =
						  _cfg.SpawnParameters.Main_IsSparkling.Value
					End If
				End If

				If _cfg.SpawnParameters.Main_ProducerID.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_ProducerIDFilter =
						  _cfg.SpawnParameters.Main_ProducerID
					End If
				End If

				If _cfg.SpawnParameters.Main_ProductCategoryID.HasValue _
				  Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_ProductCategoryIDFilter =
						  _cfg.SpawnParameters.Main_ProductCategoryID
					End If
				End If

				If _cfg.SpawnParameters.Main_ProductSubCategoryID.
				  HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_ProductSubCategoryIDFilter =
						  _cfg.SpawnParameters.Main_ProductSubCategoryID
					End If
				End If

				'Main_ProductID
				If _cfg.SpawnParameters.Main_ProductID.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_ProductIDFilter =
						  _cfg.SpawnParameters.Main_ProductID
					End If
				End If

				If _cfg.SpawnParameters.Main_ProductTypeID.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_ProductTypeIDFilter =
						  _cfg.SpawnParameters.Main_ProductTypeID
					End If
				End If

				If _cfg.SpawnParameters.Main_StockTypeID.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_StockTypeIDFilter =
						  _cfg.SpawnParameters.Main_StockTypeID
					End If
				End If

				If _cfg.SpawnParameters.Main_SupplierID.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_SupplierIDFilter =
						  _cfg.SpawnParameters.Main_SupplierID
					End If
				End If

				If Not _cfg.SpawnParameters.Main_IsFineWine.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsFineWineFilter = False
					End If
				End If

				If _cfg.SpawnParameters.Main_IsFineWine.HasValue Then
					'only set if NOT the init screen action
					If Not _cfg.MainTab_IsInitialised Then
						.Main_IsFineWineFilter =
						  _cfg.SpawnParameters.Main_IsFineWine.Value
					End If
				End If

			End With

		Catch ex_screenData As Structures.ScreenDataException

			' A ScreenDataException brings its own error type, parameter text and user message,
			' and these are passed on unchanged.
			_cfg.SetAbortAndClose(ex_screenData.ErrorType,
			                      ex_screenData.Message,
			                      Nothing,
			                      ex_screenData.ParameterText,
			                      ex_screenData.UserErrorMessage)

		Catch ex As Exception

			' Any other exception is recorded as unhandled, with the exception attached.
			_cfg.SetAbortAndClose(Structures.ScreenDataException.ErrorTypes.
				                      Exception, , ex)

		Finally

			' This runs on success too. It reports only when the abort flag is set, including when
			' it was set before this method was called.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	''' <summary>
	''' Always returns True, so the main-tab filters never block an action.
	''' </summary>
	Public Function MainTabFilters_IsValid() As Boolean

		With _cfg.Fields

			Return True

		End With

	End Function

#End Region

End Class
End Namespace
