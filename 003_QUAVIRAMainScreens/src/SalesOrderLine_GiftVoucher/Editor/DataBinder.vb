' Moves one sales order line between the data layer and the editor's fields. RefreshControls
' resets the fields on first run and takes the line ID from the spawn parameters. LoadScreenData
' then loads that row into SCREENDATA.CacheItem, and each column is copied into a field. A new
' line with no ID instead gets defaults from its parent order and the product list. Main_PreSave
' checks the price, Main_Save saves it and keeps the returned ID, and Delete removes it.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_GiftVoucher.Editor
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Cleared after every reload and successful save. Configuration.Refresh reads it to decide
  ''' whether controls must be reloaded.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)

    _cfg = configuration
    IsDirty = False

  End Sub

  ''' <summary>
  ''' Failures are thrown as ScreenDataException: one flag marks a failed query and another marks a
  ''' result that is not exactly one row. Configuration.Refresh catches these and closes the screen.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .SalesOrderLineID.HasValue Then

        Dim loadedItem As CacheItem = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False)

        If Not loadedItem.Success Then Throw New Common.Structures.ScreenDataException(loadedItem, False, False)
        If Not loadedItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(loadedItem, True, False)

        SCREENDATA.CacheItem = loadedItem

      Else

        'New record added -> no query
        SCREENDATA.CacheItem = Nothing

      End If
    End With
  End Sub

  Friend Sub RefreshControls()
    With _cfg.Fields

      ' Suppressing events stops the TextChanged handlers attached by Controller from firing on
      ' these assignments. The Finally block turns events back on even if loading throws.
      WFSV.IsSuppressEvents = True
      Try

      ' After the first refresh the fields are kept. After a save, SalesOrderLineID therefore
      ' still holds the ID returned by Main_Save, so later reloads use that row.
      If _cfg.IsInitialised = False Then

        'initial control values

        .IsCancelled = False
        .IsConfirmed = False
        .ProductTypeID = Nothing
        .SalesOrderID = Nothing
        .SalesOrderLineID = Nothing
        .SubtitleText = Nothing
        .ItemPriceTextBox.Value = Nothing
        .NotesTextBox.Value = Nothing
        .VoucherNoTextBox.Value = Nothing
        .WooCommerceVoucherNoTextBox.Value = Nothing
        .IsWebShopSaleLocation = False
        .DispatchLocationNameTextBox.Value = Nothing
        .ProductFullNameTextBox.Value = Nothing
        .SaleByUserDisplayNameTextBox.Value = Nothing

        ' A Nothing ID here means a new line. Every Nothing test below keys off this value.
        .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID

      End If

      LoadScreenData()

      ' Stops before reading any columns if the screen is already flagged to abort.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' Each column is copied only for an existing line. For a new line, values typed in by the
      ' user survive later refreshes.
      If .SalesOrderLineID IsNot Nothing Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISCANCELLED)

      If .SalesOrderLineID IsNot Nothing Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISCONFIRMED)

      ' New-mode defaults apply only on the first refresh, so a later refresh of an unsaved new
      ' line leaves them as they are.
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsConfirmed = False

      If .SalesOrderLineID IsNot Nothing Then .ProductTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.PRODUCTTYPEID)

      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .ProductTypeID = 4 'note: 4 is Gift Voucher

      If .SalesOrderLineID IsNot Nothing Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.SALESORDERID)
      'assign a default value for New mode - otherwise, a hidden form control would get the default value assigned too late
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .SalesOrderID = _cfg.SpawnParameters.SalesOrderID

      If .SalesOrderLineID IsNot Nothing Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.SUBTITLETEXT)

      If .SalesOrderLineID IsNot Nothing Then .ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMPRICE)

      If .SalesOrderLineID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.NOTES)

      If .SalesOrderLineID IsNot Nothing Then .VoucherNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.VOUCHERNO)

      If .SalesOrderLineID IsNot Nothing Then .WooCommerceVoucherNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.WOOCOMMERCEVOUCHERNO)

      If .SalesOrderLineID IsNot Nothing Then .IsWebShopSaleLocation = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISWEBSHOPSALELOCATION)
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then
        ' A new line takes its web shop flag from the parent sales order, and only when the spawn
        ' parameters supplied an order ID.
        If .SalesOrderID IsNot Nothing Then .IsWebShopSaleLocation = RENNONOR.DataLayer.SalesOrder_Editor.Get(.SalesOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder_Editor.Fields.ISWEBSHOPSALELOCATION)
      End If

      If .SalesOrderLineID IsNot Nothing Then .DispatchLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.DISPATCHLOCATIONNAME)
      'assign a default value for New mode
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then
        If .SalesOrderID IsNot Nothing Then .DispatchLocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.DISPATCHLOCATIONNAME)
      End If

      If .SalesOrderLineID IsNot Nothing Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.PRODUCTFULLNAME)
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then
        ' The product name default is read from the product list filtered by the product type just
        ' set.
        If .ProductTypeID IsNot Nothing Then .ProductFullNameTextBox.Value = RENNONOR.DataLayer.Product_SimpleList.Get(False, False, .ProductTypeID, Nothing).GetSingleValue(Of String)(Silos.Product_SimpleList.Fields.PRODUCTFULLNAME)
      End If 'assign a default value for New mode

      If .SalesOrderLineID IsNot Nothing Then .SaleByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.SALEBYUSERDISPLAYNAME)
      'assign a default value for New mode
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then
        If .SalesOrderID IsNot Nothing Then .SaleByUserDisplayNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME)
      End If

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' Outside the Try, so an exception while loading leaves IsDirty unchanged.
      IsDirty = False

    End With
  End Sub

  Public Sub SetControlInitialValues()

  End Sub

  ''' <summary>
  ''' Returns Nothing for a new line, because SubtitleText is reset and never read from data.
  ''' </summary>
  Public Function GetScreenSubTitle() As String
    With _cfg.Fields
      Return .SubtitleText
    End With
  End Function

  ''' <summary>
  ''' Price is the only check, and an empty price passes. If MinValue were 0, a price of -5 would
  ''' add one warning, show it, and return False.
  ''' </summary>
  Public Function Main_PreSave() As Boolean


    With _cfg.Fields

      Dim mgWarningLines As New List(Of String)

      If .ItemPriceTextBox.Value IsNot Nothing AndAlso
         .ItemPriceTextBox.Value < .ItemPriceTextBox.MinValue Then mgWarningLines.Add($"* Item Price Inc VAT is less than the minimum value ({.ItemPriceTextBox.MinValue})")

      ' All warnings appear in a single message box, one per line.
      If mgWarningLines.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(Join(mgWarningLines.ToArray, vbCrLf))

      Return mgWarningLines.Count = 0

    End With

  End Function

  Public Function Main_Save() As Boolean

    With _cfg.Fields

      ' For a new line SalesOrderLineID is Nothing here. The save's ReturnValue then supplies the
      ' ID.
      Dim pr As ProcResult = RENNONOR.DataLayer.SalesOrderLine_GiftVoucher.Save(.ItemPriceTextBox.Value, .NotesTextBox.Value, .SalesOrderID, .SalesOrderLineID, .WooCommerceVoucherNoTextBox.Value)
      If pr.Success Then
        .SalesOrderLineID = pr.ReturnValue
        IsDirty = False 'The data was saved so reset the is dirty flag
      Else
        ' Only failures that are not validation failures are logged, but the user message is shown
        ' either way.
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage)
      End If
      ' Copied whether or not the save succeeded.
      _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
      Return pr.Success

    End With

  End Function

  Public Function Delete() As Boolean

    With _cfg

      ' Deletes through the general SalesOrderLine data layer, using the current line ID.
      Dim mgProcResult As ProcResult = RENNONOR.DataLayer.SalesOrderLine.Delete(.Fields.SalesOrderLineID)
      If mgProcResult.Success Then

        Return True

      Else

        If mgProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(mgProcResult)
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(mgProcResult.UserErrorMessage)
        Return False

      End If

    End With

  End Function

End Class
End Namespace
