Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Client.Editor

	''' <summary>
	''' Copies values between the data layer and the screen fields, and tracks unsaved edits through
	''' IsDirty.
	''' </summary>
	Public Class DataBinder

		Public Sub New(ByVal configuration As Configuration)

			_cfg = configuration
			IsDirty = False

		End Sub '(New)

		'Private Methods =========================================================

		Private Sub LoadScreenData()

		End Sub '(LoadScreenData)

		Public Sub RefreshControls()

			Dim MainControls As Fields = _cfg.Fields

			' Events stay suppressed while values are assigned. Both normal exits below switch
			' suppression back off.
			WFSV.IsSuppressEvents = True
			Try

			' Only the first load clears the controls. Later refreshes keep what is on screen.
			If Not _cfg.IsInitialised Then
				MainControls.ClientID = Nothing
				MainControls.ClientTypeID = Nothing
				MainControls.SalesOrderID = Nothing
				MainControls.ClientNameTextBox.Value = Nothing
				MainControls.IsWWAgencyCheckBox.IsChecked = False
				MainControls.Address1TextBox.Value = Nothing
				MainControls.Address2TextBox.Value = Nothing
				MainControls.Address3TextBox.Value = Nothing
				MainControls.CountryTextBox.Value = Nothing
				MainControls.CountyTextBox.Value = Nothing
				MainControls.EmailAddressTextBox.Value = Nothing
				MainControls.FirstNameTextBox.Value = Nothing
				MainControls.HomePhoneTextBox.Value = Nothing
				MainControls.LastNameTextBox.Value = Nothing
				MainControls.MobilePhoneTextBox.Value = Nothing
				MainControls.OfficePhoneTextBox.Value = Nothing
				MainControls.PostcodeTextBox.Value = Nothing
				MainControls.TitleIDComboBox.SelectedValue = Nothing
				MainControls.TownTextBox.Value = Nothing
				MainControls.ClientTypeNameTextBox.Value = Nothing
			End If

			LoadScreenData()

			' Stops before any cache or data-layer reads if loading has aborted the screen.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' With a ClientID, values come from SCREENDATA.CacheItem, which must hold that client.
			' Without one, values come from SpawnParameters, but only on the first load.
			If MainControls.ClientID IsNot Nothing Then MainControls.ClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTTYPEID)

			If MainControls.ClientID Is Nothing Then
				If Not _cfg.IsInitialised Then
					MainControls.ClientTypeID = _cfg.SpawnParameters.ClientTypeID
				End If
			End If

			If MainControls.ClientID Is Nothing Then
				If Not _cfg.IsInitialised Then
					MainControls.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
				End If
			End If


			If MainControls.ClientID IsNot Nothing Then MainControls.ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTNAME)

			If MainControls.ClientID IsNot Nothing Then MainControls.IsWWAgencyCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Client.Fields.ISWWAGENCY)

			If MainControls.ClientID Is Nothing Then
				If Not _cfg.IsInitialised Then
					MainControls.IsWWAgencyCheckBox.IsChecked = _cfg.SpawnParameters.IsWWAgency
				End If
			End If


			' The title list is fetched again on every refresh. A failed fetch throws
			' ScreenDataException, which Refresh turns into an abort and close.
			SCREENDATA.TitleIDComboBox_CACHEITEM = RENNONOR.DataLayer.Title.Get()

			If Not SCREENDATA.TitleIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.TitleIDComboBox_CACHEITEM, False, False)

			MainControls.TitleIDComboBox.Initialize(SCREENDATA.TitleIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Title.Fields.TITLEID, QUAVIRA.Common.DAL.Silos.Title.Fields.TITLENAME)


			If MainControls.ClientID IsNot Nothing Then
				MainControls.ClientTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTTYPENAME)
			End If

			' A new client with a known type gets the type name from a data-layer lookup.
			If MainControls.ClientID Is Nothing AndAlso
				   MainControls.ClientTypeID IsNot Nothing Then

				MainControls.ClientTypeNameTextBox.Value = RENNONOR.DataLayer.ClientType.Get(MainControls.ClientTypeID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME)

			End If

			Finally
			WFSV.IsSuppressEvents = False
			End Try

			' Cleared only after every control holds its loaded value.
			IsDirty = False

		End Sub '(RefreshControls)


		Public Sub SetControlInitialValues()

		End Sub '(SetControlInitialValues)


		''' <summary>
		''' Nothing is added to Errors, so this always returns True and shows no message.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			Dim Errors As New List(Of String)
			Dim MainControls As Fields = _cfg.Fields

			If Errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, Errors))

			Return (Errors.Count = 0)

		End Function '(Main_PreSave)


		Public Function Main_Save() As Boolean

			Dim pr As ProcResult
			Dim MainControls As Fields = _cfg.Fields

			' The arguments are positional and must follow Client_Add.Execute's parameter order.
			' IsChecked.Value requires the check box to hold a definite value.
			pr = RENNONOR.DataLayer.Client_Add.Execute(
				CStr(MainControls.Address1TextBox.Value),
				CStr(MainControls.Address2TextBox.Value),
				CStr(MainControls.Address3TextBox.Value),
				MainControls.ClientID,
				CStr(MainControls.ClientNameTextBox.Value),
				MainControls.ClientTypeID,
				CStr(MainControls.CountryTextBox.Value),
				CStr(MainControls.CountyTextBox.Value),
				CStr(MainControls.EmailAddressTextBox.Value),
				CStr(MainControls.FirstNameTextBox.Value),
				CStr(MainControls.HomePhoneTextBox.Value),
				CStr(MainControls.LastNameTextBox.Value),
				CStr(MainControls.MobilePhoneTextBox.Value),
				CStr(MainControls.OfficePhoneTextBox.Value),
				CStr(MainControls.PostcodeTextBox.Value),
				MainControls.TitleIDComboBox.SelectedValue,
				CStr(MainControls.TownTextBox.Value),
				MainControls.IsWWAgencyCheckBox.IsChecked.Value,
				MainControls.SalesOrderID)

			If pr.Success Then

				' The returned ID is kept so the fields now refer to the saved client.
				MainControls.ClientID = pr.ReturnValue

				IsDirty = False

			Else

				' Validation failures are shown to the user but not logged.
				If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)

				MessageBoxHelper.ShowOK(pr.UserErrorMessage)

			End If

			' Copied after every save, whether it succeeded or failed.
			_cfg.HasRowVersionValidation = pr.HasRowVersionValidation

			Return pr.Success

		End Function '(Main_Save)


		'Properties ==============================================================

		Public Property IsDirty As Boolean = False


		'Private Variables =======================================================

		Private ReadOnly _cfg As Configuration


	End Class '(DataBinder)

End Namespace '(QUAVIRA.Main.Screens.Client.Editor)
