' Moves address data between the data layer and the editor controls. RefreshControls blanks the
' controls on the first load and takes the address ID from the spawn parameters. It then fetches
' that row into the shared SCREENDATA cache through LoadScreenData and copies its columns into the
' fields. Main_Save writes the control values back and adopts the returned ID. IsDirty is cleared
' after each completed load or successful save, and Configuration.Refresh reads it to decide
' whether to reload.
Namespace Address.Editor
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration

    Me.IsDirty = False
  End Sub

  ''' <summary>
  ''' Fetches the row only when an AddressID is set. A failed fetch, or a result that is not a
  ''' single row, throws ScreenDataException, which Configuration's catch turns into an
  ''' abort-and-close. With no ID the cache is cleared, as for a new address.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .AddressID IsNot Nothing Then
        Dim cacheItem As QUAVIRA.Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.Address.Get(.AddressID)
        If Not cacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItem, False)
        If Not cacheItem.IsSingleRow Then Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheItem, True, False)
        SCREENDATA.CacheItem = cacheItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      ' The Finally turns suppression off even when LoadScreenData throws; in that case IsDirty is
      ' left as it was.
      WFSV.IsSuppressEvents = True
      Try

      If Not _cfg.IsInitialised Then
        .AddressID = Nothing
        .ClientID = Nothing
        .PostcodeUrl = Nothing
        .Address1TextBox.Value = Nothing
        .Address2TextBox.Value = Nothing
        .Address3TextBox.Value = Nothing
        .CountryTextBox.Value = Nothing
        .CountyTextBox.Value = Nothing
        .IsMainDeliveryAddressCheckBox.IsChecked = False
        .IsMainInvoiceAddressCheckBox.IsChecked = False
        .PostcodeTextBox.Value = Nothing
        .TownTextBox.Value = Nothing

        ' The ID is taken from SpawnParameters only on the first load; later refreshes keep the
        ' current AddressID, which Main_Save may have set for a newly created row.
        .AddressID = _cfg.SpawnParameters.AddressID
      End If  'GUI initialisation

      Call Me.LoadScreenData()
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Return
      End If

      ' Each column is copied only when an AddressID exists. For example, spawned with no ID, the
      ' controls stay blank and ClientID stays Nothing; spawned with the ID of one existing row,
      ' every control is filled from that row.
      If .AddressID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Address.Fields.CLIENTID)
      If .AddressID IsNot Nothing Then .PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.POSTCODEURL)
      If .AddressID IsNot Nothing Then .Address1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.ADDRESS1)
      If .AddressID IsNot Nothing Then .Address2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.ADDRESS2)
      If .AddressID IsNot Nothing Then .Address3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.ADDRESS3)
      If .AddressID IsNot Nothing Then .CountryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.COUNTRY)
      If .AddressID IsNot Nothing Then .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.COUNTY)
      If .AddressID IsNot Nothing Then .IsMainDeliveryAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Address.Fields.ISMAINDELIVERYADDRESS)
      ' For a new address, the check boxes are forced off only on the first load, so later
      ' refreshes keep whatever the user ticked.
      If .AddressID Is Nothing Then If Not _cfg.IsInitialised Then .IsMainDeliveryAddressCheckBox.IsChecked = False
      If .AddressID IsNot Nothing Then .IsMainInvoiceAddressCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Address.Fields.ISMAININVOICEADDRESS)
      If .AddressID Is Nothing Then If Not _cfg.IsInitialised Then .IsMainInvoiceAddressCheckBox.IsChecked = False
      If .AddressID IsNot Nothing Then .PostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.POSTCODE)
      If .AddressID IsNot Nothing Then .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Address.Fields.TOWN)
      Finally
      WFSV.IsSuppressEvents = False
      End Try

      Me.IsDirty = False
    End With
  End Sub

  Public Sub SetControlInitialValues()
  End Sub

  ''' <summary>
  ''' Messages gathered in sb are shown together, one per line, and any message stops the save by
  ''' returning False.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim sb As New List(Of String)

      If sb.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, sb), False)
      Return (sb.Count = 0)
    End With
  End Function

  Public Function Main_Save() As Boolean
    With _cfg.Fields
      Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult =
        Common.Helpers.RENNONOR.DataLayer.Address.Save(.Address1TextBox.Value,
                                    .Address2TextBox.Value,
                                    .Address3TextBox.Value,
                                    .AddressID,
                                    .CountryTextBox.Value,
                                    .CountyTextBox.Value,
                                    .PostcodeTextBox.Value,
                                    .TownTextBox.Value,
                                    .ClientID,
                                    .IsMainDeliveryAddressCheckBox.IsChecked.Value,
                                    .IsMainInvoiceAddressCheckBox.IsChecked.Value)

      ' Storing the returned ID turns a new address into an existing one, so a further save passes
      ' this ID.
      If procResult.Success Then
        .AddressID = procResult.ReturnValue
        Me.IsDirty = False
      Else
        ' Only non-validation failures are logged, but the user sees the error message in either
        ' case.
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(), False)
      End If

      ' Copied on success and failure alike.
      _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
      Return procResult.Success
    End With
  End Function

End Class
End Namespace
