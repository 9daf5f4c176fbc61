' Moves delivery address data between the database and the editor's controls.
' Configuration.Refresh calls RefreshControls, which on the first load clears every field and
' takes AddressID from the spawn parameters. It then uses LoadScreenData to fetch the single
' address row into SCREENDATA.CacheItem and fills each control from that row when AddressID has a
' value. Main_PreSave and Main_Save form the save path: PreSave shows any issues and returns
' whether there are none, and Save sends all control values in one call. IsDirty is cleared after
' a completed load and after a successful save.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos

Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers

Namespace Address_SalesOrderDelivery.Editor
Public Class DataBinder
	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

	''' <summary>
	''' Throws ScreenDataException when the fetch fails, or with an extra True argument when it does
	''' not return a single row. With no AddressID the cache is cleared instead.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .AddressID.HasValue Then
				Dim cache = RENNONOR.DataLayer.Address_SalesOrderDelivery.Get(.AddressID)
				If Not cache.Success Then
					Throw New ScreenDataException(cache)
				ElseIf Not cache.IsSingleRow Then
					Throw New ScreenDataException(cache, True)
				End If
				SCREENDATA.CacheItem = cache
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub

	Public Sub RefreshControls()
		With _cfg.Fields
			' Events stay suppressed while controls are set. The Finally block turns them back on
			' even if LoadScreenData throws, and that exception reaches Configuration.Refresh.
			WFSV.IsSuppressEvents = True
			Try

			' First load only. Later refreshes keep the current AddressID, such as the one
			' Main_Save stores, and reload that row.
			If Not _cfg.IsInitialised Then
				.AddressID = Nothing
				.PostcodeUrl = Nothing
				.SalesOrderID = Nothing
				.Address1TextBox.Value = Nothing
				.Address2TextBox.Value = Nothing
				.Address3TextBox.Value = Nothing
				.CountryTextBox.Value = Nothing
				.CountyTextBox.Value = Nothing
				.IsMainDeliveryAddressCheckBox.IsChecked = False
				.IsMainInvoiceAddressCheckBox.IsChecked = False
				.PostcodeTextBox.Value = Nothing
				.TownTextBox.Value = Nothing
				.IsClientAddressUpdateCheckBox.IsChecked = False
				.AddressID = _cfg.SpawnParameters.AddressID
			End If

				LoadScreenData()

			' The early exit returns before IsDirty is cleared below, so the flag keeps its value.
			If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
			End If

			If Not .AddressID Is Nothing Then
				.PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.POSTCODEURL)
			End If

			If Not .AddressID Is Nothing Then
				' Example: a new address on its first load takes SalesOrderID from
				' SpawnParameters, and a later refresh without an AddressID leaves it unchanged.
				.SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.SALESORDERID)
			ElseIf Not _cfg.IsInitialised Then
				.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
			End If
			If Not .AddressID Is Nothing Then
				.Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.ADDRESS1)
			End If
			If Not .AddressID Is Nothing Then
				.Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.ADDRESS2)
			End If
			If Not .AddressID Is Nothing Then
				.Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.ADDRESS3)
			End If
			If Not .AddressID Is Nothing Then
				.CountryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.COUNTRY)
			End If
			If Not .AddressID Is Nothing Then
				.CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.COUNTY)
			End If
			If Not .AddressID Is Nothing Then
				.IsMainDeliveryAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.ISMAINDELIVERYADDRESS)
			ElseIf Not _cfg.IsInitialised Then
				.IsMainDeliveryAddressCheckBox.IsChecked = False
			End If
			If Not .AddressID Is Nothing Then
				.IsMainInvoiceAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.ISMAININVOICEADDRESS)
			ElseIf Not _cfg.IsInitialised Then
				.IsMainInvoiceAddressCheckBox.IsChecked = False
			End If
			If Not .AddressID Is Nothing Then
				.PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.POSTCODE)
			End If
			If Not .AddressID Is Nothing Then
				.TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery.Fields.TOWN)
			End If
			' Taken together, on the first load the box is checked whether or not AddressID has a
			' value, and later refreshes leave it as the user set it.
			If Not .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then
				.IsClientAddressUpdateCheckBox.IsChecked = True
			ElseIf .AddressID Is Nothing AndAlso Not _cfg.IsInitialised Then
				.IsClientAddressUpdateCheckBox.IsChecked = True
			End If

			Finally
			WFSV.IsSuppressEvents = False
			End Try
			IsDirty = False
		End With
	End Sub

	Public Sub SetControlInitialValues()

	End Sub

	Public Function Main_PreSave() As Boolean

		With _cfg.Fields
			Dim issues As New List(Of String)
			' Issues are joined with line breaks into one message, and the function returns True
			' only when the list is empty.
			If issues.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, issues.ToArray), False)
			Return issues.Count = 0
		End With
	End Function


	Public Function Main_Save() As Boolean
		With _cfg.Fields
			Dim result = RENNONOR.DataLayer.Address_SaleOrderDelivery.Save(.Address1TextBox.Value, .Address2TextBox.Value, .Address3TextBox.Value, .AddressID, .CountryTextBox.Value, .CountyTextBox.Value, .IsMainDeliveryAddressCheckBox.IsChecked.Value, .IsMainInvoiceAddressCheckBox.IsChecked.Value, .PostcodeTextBox.Value, .SalesOrderID, .TownTextBox.Value, .IsClientAddressUpdateCheckBox.IsChecked.Value)
			If result.Success Then
				' The returned value becomes AddressID, so the next refresh loads the saved row
				' from the database.
				.AddressID = result.ReturnValue
				IsDirty = False
			Else
				' Non-validation failures are also logged, and every failure shows the user
				' message.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage())
			End If

			' Copied on both success and failure.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End With
	End Function

End Class
End Namespace
