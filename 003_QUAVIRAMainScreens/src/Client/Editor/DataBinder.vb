' Moves client data between the editor's controls and the data layer. RefreshControls fills the
' controls either from the cached client row, when ClientID is set, or from the spawn parameters
' on the first pass. It also reloads the title list. Main_PreSave checks the values before a save,
' and Main_Save sends them to the Client_Add procedure. IsDirty is cleared after a complete
' refresh and after a successful save.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace Client.Editor

	Public Class DataBinder

		Public Sub New(ByVal configuration As Configuration)

			_cfg = configuration
			IsDirty = False

		End Sub '(New)

		'Private Methods =========================================================

		Private Sub LoadScreenData()

		End Sub '(LoadScreenData)

		Public Sub RefreshControls()

			Dim screenFields As Fields = _cfg.Fields

			' Events are suppressed so that setting values does not fire the TextChanged handlers
			' wired by Controller; the Finally block restores them even when an exception is
			' thrown.
			WFSV.IsSuppressEvents = True
			Try

			' First pass only: the IDs and every control are emptied, so the screen starts blank
			' before any values are applied.
			If Not _cfg.IsInitialised Then
				screenFields.ClientID = Nothing
				screenFields.ClientTypeID = Nothing
				screenFields.SalesOrderID = Nothing
				screenFields.ClientNameTextBox.Value = Nothing
				screenFields.IsWWAgencyCheckBox.IsChecked = False
				screenFields.Address1TextBox.Value = Nothing
				screenFields.Address2TextBox.Value = Nothing
				screenFields.Address3TextBox.Value = Nothing
				screenFields.CountryTextBox.Value = Nothing
				screenFields.CountyTextBox.Value = Nothing
				screenFields.EmailAddressTextBox.Value = Nothing
				screenFields.FirstNameTextBox.Value = Nothing
				screenFields.HomePhoneTextBox.Value = Nothing
				screenFields.LastNameTextBox.Value = Nothing
				screenFields.MobilePhoneTextBox.Value = Nothing
				screenFields.OfficePhoneTextBox.Value = Nothing
				screenFields.PostcodeTextBox.Value = Nothing
				screenFields.TitleIDComboBox.SelectedValue = Nothing
				screenFields.TownTextBox.Value = Nothing
				screenFields.ClientTypeNameTextBox.Value = Nothing
			End If

			LoadScreenData()

			' On abort the method leaves early, and IsDirty keeps its old value because the reset
			' at the end is skipped.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' An existing client takes its values from the cached row. A new client takes
			' ClientTypeID, SalesOrderID and IsWWAgency from SpawnParameters, but only on the
			' first pass. On later refreshes the current values stay. Example: on first show with
			' ClientID Nothing and a spawn ClientTypeID of 3, ClientTypeID becomes 3.
			If screenFields.ClientID IsNot Nothing Then screenFields.ClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTTYPEID)

			If screenFields.ClientID Is Nothing Then
				If Not _cfg.IsInitialised Then
					screenFields.ClientTypeID = _cfg.SpawnParameters.ClientTypeID
				End If
			End If

			If screenFields.ClientID Is Nothing Then
				If Not _cfg.IsInitialised Then
					screenFields.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
				End If
			End If


			If screenFields.ClientID IsNot Nothing Then screenFields.ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTNAME)

			If screenFields.ClientID IsNot Nothing Then screenFields.IsWWAgencyCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Client.Fields.ISWWAGENCY)

			If screenFields.ClientID Is Nothing Then
				If Not _cfg.IsInitialised Then
					screenFields.IsWWAgencyCheckBox.IsChecked = _cfg.SpawnParameters.IsWWAgency
				End If
			End If


			' The title list is fetched on every refresh. A failed fetch throws a
			' ScreenDataException, which Refresh catches and turns into abort-and-close.
			SCREENDATA.TitleIDComboBox_CACHEITEM = RENNONOR.DataLayer.Title.Get()

			If Not SCREENDATA.TitleIDComboBox_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.TitleIDComboBox_CACHEITEM, False, False)

			screenFields.TitleIDComboBox.Initialize(SCREENDATA.TitleIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Title.Fields.TITLEID, QUAVIRA.Common.DAL.Silos.Title.Fields.TITLENAME)


			If screenFields.ClientID IsNot Nothing Then
				screenFields.ClientTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Client.Fields.CLIENTTYPENAME)
			End If

			' A new client with a type set gets its type name straight from the ClientType data
			' layer. In the example above, that is the name for type 3.
			If screenFields.ClientID Is Nothing AndAlso
				   screenFields.ClientTypeID IsNot Nothing Then

				screenFields.ClientTypeNameTextBox.Value = RENNONOR.DataLayer.ClientType.Get(screenFields.ClientTypeID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME)

			End If

			Finally
			WFSV.IsSuppressEvents = False
			End Try

			' Reached only when the refresh completes, so the freshly loaded values count as
			' clean.
			IsDirty = False

		End Sub '(RefreshControls)


		Public Sub SetControlInitialValues()

		End Sub '(SetControlInitialValues)


		Public Function Main_PreSave() As Boolean

			Dim Errors As New List(Of String)
			Dim screenFields As Fields = _cfg.Fields

			' All errors are joined into one message box, one per line; the result is True only
			' when the list is empty.
			If Errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, Errors))

			Return (Errors.Count = 0)

		End Function '(Main_PreSave)


		Public Function Main_Save() As Boolean

			Dim pr As ProcResult
			Dim screenFields As Fields = _cfg.Fields

			' Text values are converted with CStr; the IDs, title selection and check state are
			' passed as they are.
			pr = RENNONOR.DataLayer.Client_Add.Execute(
				CStr(screenFields.Address1TextBox.Value),
				CStr(screenFields.Address2TextBox.Value),
				CStr(screenFields.Address3TextBox.Value),
				screenFields.ClientID,
				CStr(screenFields.ClientNameTextBox.Value),
				screenFields.ClientTypeID,
				CStr(screenFields.CountryTextBox.Value),
				CStr(screenFields.CountyTextBox.Value),
				CStr(screenFields.EmailAddressTextBox.Value),
				CStr(screenFields.FirstNameTextBox.Value),
				CStr(screenFields.HomePhoneTextBox.Value),
				CStr(screenFields.LastNameTextBox.Value),
				CStr(screenFields.MobilePhoneTextBox.Value),
				CStr(screenFields.OfficePhoneTextBox.Value),
				CStr(screenFields.PostcodeTextBox.Value),
				screenFields.TitleIDComboBox.SelectedValue,
				CStr(screenFields.TownTextBox.Value),
				screenFields.IsWWAgencyCheckBox.IsChecked.Value,
				screenFields.SalesOrderID)

			If pr.Success Then

				' Storing the returned ID means a later RefreshControls treats the screen as an
				' existing client.
				screenFields.ClientID = pr.ReturnValue

				IsDirty = False

			Else

				' Only non-validation failures are logged, but the user message is shown for every
				' failure.
				If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)

				MessageBoxHelper.ShowOK(pr.UserErrorMessage)

			End If

			' Copied whether or not the save succeeded.
			_cfg.HasRowVersionValidation = pr.HasRowVersionValidation

			Return pr.Success

		End Function '(Main_Save)


		'Properties ==============================================================

		Public Property IsDirty As Boolean = False


		'Private Variables =======================================================

		Private ReadOnly _cfg As Configuration


	End Class '(DataBinder)

End Namespace '(QUAVIRA.Main.Screens.Client.Editor)
