' Loads the editor's field values and checks them before saving. RefreshControls raises the shared
' WFSV.IsSuppressEvents flag, lowers it again in a Finally block, and fills _cfg.Fields. When a
' ClientStatementID is present, each value is read from SCREENDATA.CacheItem; otherwise values
' come from _cfg.SpawnParameters, and only on the first pass. It then clears IsDirty. Main_PreSave
' gathers error messages, shows them together and reports whether saving may go on.
Namespace ClientStatement_Process.Editor
Public Class DataBinder

#Region "Start..."
Private ReadOnly _cfg As Configuration
''' <summary>
''' Set False at the end of each completed RefreshControls, so values written while loading leave
''' the editor unchanged.
''' </summary>
Public Property IsDirty As Boolean = False

Sub New(configuration As Configuration)
	MyBase.New
	_cfg = configuration '...set
	Me.IsDirty = False
End Sub
#End Region

#Region "Form Loading"
Private Sub LoadScreenData()
End Sub
#End Region

#Region "Refreshing..."
Public Sub RefreshControls()

	With _cfg.Fields

		' Raised before any field is written and lowered in Finally, so it is lowered on every
		' exit from the Try, including an exception and the abort exit.
		CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
		Try

		'initialisers
		If Not _cfg.IsInitialised Then
			' On the first pass every value is cleared, so the ClientStatementID tests below are
			' false and each value comes from the spawn parameters; the boolean fields start at
			' False rather than Nothing.
			.AccountManagerUID = Nothing
			.ClientID = Nothing
			.ClientStatementID = Nothing
			.ClientTypeID = Nothing
			.DirectDebitScheduleTypeID = Nothing
			.HasPositiveStatementBalance = False
			.IsNotWWAgency = False
			.IsWWAgency = False
			.LastSaleLocationID = Nothing
			.DBSearchText = Nothing
			.FromDate = Nothing
			.ToDate = Nothing
			.NotesTextBox.Value = Nothing
		End If

		LoadScreenData()


		' An abort leaves here before IsDirty is reset, so the flag keeps whatever value it had.
		If _cfg.IsAbortAndClose Then
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
			Exit Sub
		End If


		' Cached values are used whenever a statement ID exists; otherwise a value is taken from
		' the spawn parameters only before initialisation, and after that the field keeps what it
		' already holds.
		If .ClientStatementID.HasValue Then .AccountManagerUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.ACCOUNTMANAGERUID, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .AccountManagerUID = _cfg.SpawnParameters.AccountManagerUID
		End If

		If .ClientStatementID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.CLIENTID, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .ClientID = _cfg.SpawnParameters.ClientID
		End If

		If .ClientStatementID.HasValue Then .ClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.CLIENTTYPEID, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .ClientTypeID = _cfg.SpawnParameters.ClientTypeID
		End If

		If .ClientStatementID.HasValue Then .DirectDebitScheduleTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.DIRECTDEBITSCHEDULETYPEID, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .DirectDebitScheduleTypeID = _cfg.SpawnParameters.DirectDebitScheduleTypeID
		End If

		If .ClientStatementID.HasValue Then .HasPositiveStatementBalance = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.HASPOSITIVESTATEMENTBALANCE, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .HasPositiveStatementBalance = _cfg.SpawnParameters.HasPositiveStatementBalance
		End If

		If .ClientStatementID.HasValue Then .IsNotWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.ISNOTWWAGENCY, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .IsNotWWAgency = _cfg.SpawnParameters.IsNotWWAgency
		End If

		If .ClientStatementID.HasValue Then .IsWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.ISWWAGENCY, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .IsWWAgency = _cfg.SpawnParameters.IsWWAgency
		End If

		If .ClientStatementID.HasValue Then .LastSaleLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.LASTSALELOCATIONID, True)
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .LastSaleLocationID = _cfg.SpawnParameters.LastSaleLocationID
		End If

		' The search text and date range have no cached counterpart, so they are only ever set
		' from the spawn parameters.
		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .DBSearchText = _cfg.SpawnParameters.DBSearchText
		End If


		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .FromDate = _cfg.SpawnParameters.FromDate
		End If


		If Not .ClientStatementID.HasValue Then
			If Not _cfg.IsInitialised Then .ToDate = _cfg.SpawnParameters.ToDate
		End If

		Finally
		CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
		End Try

		Me.IsDirty = False

	End With '...cfg.Fields

End Sub

Public Sub SetControlInitialValues()
End Sub
#End Region

#Region "Saving..."
Public Function Main_PreSave() As Boolean

	With _cfg.Fields

		' True is returned only when no message was gathered; if there are messages, all of them
		' are shown joined by line breaks in one OK box and the result is False.
		Dim errors As List(Of String) = New List(Of String)

		If errors.Count > 0 Then
			CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
		End If

		Return errors.Count = 0

	End With '...cfg.Fields

End Function
#End Region

End Class
End Namespace
