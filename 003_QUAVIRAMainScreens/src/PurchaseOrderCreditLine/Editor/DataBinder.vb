' Loads, shows, checks, saves and deletes one purchase order credit line for an editor screen. It
' works entirely through a shared configuration object whose Fields hold both plain values and
' screen controls. RefreshControls is the main path: on the first refresh it resets the fields,
' then loads the record into SCREENDATA.CacheItem through LoadScreenData. It then fills each field
' from that record for an existing line, or from the parent purchase order and purchase order line
' for a new one, running price callbacks as it goes. Main_PreSave checks minimum values before
' Main_Save writes the fields and keeps the returned ID, and Delete removes the record by that ID.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrderCreditLine.Editor
''' <summary>
''' Keeps no screen data of its own beyond the configuration reference and the dirty flag; every
''' value is read from or written to _cfg.Fields and SCREENDATA.
''' </summary>
Public Class DataBinder

  '******************************************************************************
  '                   MARKED AS:    DO NOT REGENERATE
  '******************************************************************************

#Region "Control"

  ''' <summary>
  ''' Shared with the screen. Its Fields, SpawnParameters, CustomMethods and flags are read and
  ''' written by each method here, so binder and screen always see the same state.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  'Must be True if anything alters data within the screen & not saved. Turned False on save or class Init
  Public Property IsDirty As Boolean = False


  Public Sub New(configuration As Configuration)

    ' Only stores the configuration; nothing is loaded until RefreshControls runs.
    _cfg = configuration
    IsDirty = False

  End Sub

#End Region

#Region "Data"

  ''' <summary>
  ''' Picks the mode from PurchaseOrderCreditLineID. With an ID it fetches that single record into
  ''' SCREENDATA.CacheItem; without one it clears the cache item, which is why every cache read in
  ''' RefreshControls sits behind the same HasValue test.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields
      If .PurchaseOrderCreditLineID.HasValue Then    'Existing record
        Dim ci As CacheItem = RENNONOR.DataLayer.PurchaseOrderCreditLine.Get(.PurchaseOrderCreditLineID, Nothing)

        ' A failed fetch and a fetch that does not return exactly one row raise the same exception
        ' type with different flags. The cache item is stored only after both checks pass.
        If Not ci.Success Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(ci, False, False)
        End If

        If Not ci.IsSingleRow Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(ci, True, False)
        End If

        SCREENDATA.CacheItem = ci
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With

  End Sub


  ''' <summary>
  ''' Field order matters here. PurchaseOrderID must be filled before the parent purchase order
  ''' lookups, SupplierID before the selector permission test, and PurchaseOrderLineID before the
  ''' product, price and summary lookups and the selector display text.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields
      ' Stops the assignments below from firing control change handlers; the Finally block turns
      ' events back on even when a data exception is thrown mid-refresh.
      WFSV.IsSuppressEvents = True
      Try

      ' Only the first refresh clears every field. Later refreshes keep the current values,
      ' including an ID set by Main_Save, so the screen reloads the saved record instead of
      ' starting over.
      If Not _cfg.IsInitialised Then
        .IsPending = False
        .PurchaseOrderCreditLineID = Nothing
        .PurchaseOrderID = Nothing
        .SubtitleText = Nothing
        .CreditTypeIDComboBox.SelectedValue = Nothing
        .NotesTextBox.Value = Nothing
        .IsConfirmed = False
        .StockTypeID = Nothing
        .SupplierID = Nothing
        .CurrencyCodeTextBox.Value = Nothing
        .OrderDateTextBox.Value = Nothing
        .SupplierNameTextBox.Value = Nothing
        .PurchaseOrderLineID = Nothing
        .ProductID = Nothing
        .CreditItemPriceTextBox.Value = Nothing
        .CreditItemQtyTextBox.Value = Nothing
        .CreditLinePriceTextBox.Value = Nothing
        .OrderLineSummaryTextBox.Value = Nothing
        ' Set after the clear so LoadScreenData sees the spawned ID. A Nothing here leaves the
        ' screen in add mode.
        .PurchaseOrderCreditLineID = _cfg.SpawnParameters.PurchaseOrderCreditLineID     'When posting back from child screen need the updated ID
      End If


      ' -------- CHECKPOINT 1: Initial screen setup  --------
      LoadScreenData()

      ' Stops filling fields when the configuration asks to abort. This early exit also skips the
      ' IsDirty reset at the end of the method.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If


      ' -------- CHECKPOINT 2: Normal cache & field handling here  --------

      '----------------------+
      ' BASE SELECT FIELDS   |
      '----------------------+

      '---- Base Select --- IsPending ----
      If .PurchaseOrderCreditLineID.HasValue Then .IsPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrderCreditLine.Fields.ISPENDING, True)

      '---- Base Select --- PurchaseOrderID ----
      If .PurchaseOrderCreditLineID.HasValue Then .PurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERID, True)
      ' In add mode the parent purchase order comes from the spawn parameters, but only on the
      ' first refresh. Later refreshes keep whatever PurchaseOrderID is already in Fields.
      If Not .PurchaseOrderCreditLineID.HasValue Then
        If Not _cfg.IsInitialised Then
          .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
        End If
      End If
      '---- Base Select --- SubtitleText ----
      If .PurchaseOrderCreditLineID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of string)(Silos.PurchaseOrderCreditLine.Fields.SUBTITLETEXT, True)

      '---- Base Select --- CreditTypeIDComboBox ----
      SCREENDATA.CreditTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CreditType_PurchaseOrderAction.Get(Not .PurchaseOrderCreditLineID.HasValue)
      ' The dropdown list is fetched again on every refresh, with an argument that is True only in
      ' add mode. A failed fetch ends the refresh with a data exception.
      If Not SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Success Then     '-- VALIDATE PROCRESULT -- 
        Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.CreditTypeIDComboBox_CACHEITEM, False, False)
      End If
      '-- INITIALISE COMBO BOX COLUMN NAMES --
      .CreditTypeIDComboBox.Initialize(SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Data, Silos.CreditType_PurchaseOrderAction.Fields.CREDITTYPEID, Silos.CreditType_PurchaseOrderAction.Fields.CREDITTYPENAME)
      ' The selection is applied after Initialize so it matches an item in the freshly bound list.
      ' In add mode the selection keeps the value left by the first-refresh reset.
      If .PurchaseOrderCreditLineID.HasValue Then .CreditTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrderCreditLine.Fields.CREDITTYPEID, True)

      '---- Base Select --- NotesTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderCreditLine.Fields.NOTES, True)

      '----------------------+
      ' --- Parent() calls ---+
      '----------------------+

      ' -- Parent:PurchaseOrder ( PURCHASEORDERID ) --

      '---- Parent On --- IsConfirmed ----
      If .PurchaseOrderCreditLineID.HasValue Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrderCreditLine.Fields.ISCONFIRMED, True)
      
      ' For a new line each of these parent fields is copied from the purchase order. If
      ' PurchaseOrderID is empty, the field keeps its value from the reset or from the previous
      ' refresh.
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            ' Each copied field calls PurchaseOrder.Get on its own, so in add mode the same
            ' purchase order is fetched once for each of the six fields.
            .IsConfirmed = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISCONFIRMED, True)
          End If
      End If

      ' -- Parent:PurchaseOrder ( PURCHASEORDERID ) --

      '---- Parent On --- StockTypeID ----
      If .PurchaseOrderCreditLineID.HasValue Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrderCreditLine.Fields.STOCKTYPEID, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .StockTypeID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrder.Fields.STOCKTYPEID, True)
          End If
      End If

      ' -- Parent:PurchaseOrder ( PURCHASEORDERID ) --

      '---- Parent On --- SupplierID ----
      If .PurchaseOrderCreditLineID.HasValue Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrderCreditLine.Fields.SUPPLIERID, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .SupplierID = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrder.Fields.SUPPLIERID, True)
          End If
      End If

      ' -- Parent:PurchaseOrder ( PURCHASEORDERID ) --

      '---- Parent On --- CurrencyCodeTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderCreditLine.Fields.CURRENCYCODE, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.CURRENCYCODE, True)
          End If
      End If

      ' -- Parent:PurchaseOrder ( PURCHASEORDERID ) --

      '---- Parent On --- OrderDateTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .OrderDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Date))(Silos.PurchaseOrderCreditLine.Fields.ORDERDATE, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            ' The credit line stores ORDERDATE while the parent supplies ORDERDATETIME; both end
            ' up in OrderDateTextBox.
            .OrderDateTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of System.Nullable(Of Date))(Silos.PurchaseOrder.Fields.ORDERDATETIME, True)
          End If
      End If

      ' -- Parent:PurchaseOrder ( PURCHASEORDERID ) --

      '---- Parent On --- SupplierNameTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrderCreditLine.Fields.SUPPLIERNAME, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .SupplierNameTextBox.Value = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.SUPPLIERNAME, True)
          End If
      End If

      ' -- Parent:PurchaseOrderLine ( PURCHASEORDERLINEID ) -- INLINE DROPDOWNS only show possible parent values -- 

      If .PurchaseOrderID.HasValue And .SupplierID.HasValue Then
        '---- Parent On --- PurchaseOrderLineIDSelector_Button ----
        .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.WRITE
      Else
        ' The line selector button is read-only unless both PurchaseOrderID and SupplierID are
        ' set. The test relies on SupplierID having been filled just above, from the record or the
        ' parent order.
        .PurchaseOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.READ
      End If

      '---- Parent On --- PurchaseOrderLineIDSelector ----
      If .PurchaseOrderCreditLineID.HasValue Then .PurchaseOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrderCreditLine.Fields.PURCHASEORDERLINEID, True)
      ' Runs once PurchaseOrderLineID is known, so the selector shows that line's text. On a first
      ' refresh in add mode the ID is Nothing, so the selector is cleared.
      PurchaseOrderLineIDSelector_SetDisplayValue()

      ' -- Parent:PurchaseOrderLine ( PURCHASEORDERLINEID ) --

      '---- Parent On --- ProductID ----
      If .PurchaseOrderCreditLineID.HasValue Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrderCreditLine.Fields.PRODUCTID, True)
      
      ' In add mode the product, prices, quantity and summary come from the chosen purchase order
      ' line. They fill only when PurchaseOrderLineID already has a value, for example on a later
      ' refresh.
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderLineID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .ProductID = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of System.Nullable(Of Integer))(Silos.PurchaseOrderLine.Fields.PRODUCTID, True)
          End If
      End If

      ' -- Parent:PurchaseOrderLine ( PURCHASEORDERLINEID ) --

      '---- Parent On --- CreditItemPriceTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .CreditItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.PurchaseOrderCreditLine.Fields.CREDITITEMPRICE, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderLineID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .CreditItemPriceTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of System.Nullable(Of Decimal))(Silos.PurchaseOrderLine.Fields.ITEMPRICE, True)
          End If
      End If

      ' Runs CalcCreditLinePrice with the price box as sender whenever a new line has an item
      ' price. A message from the result is shown but does not stop the refresh. At this point the
      ' quantity box still holds its earlier value, because it is filled only further down.
      If Not .PurchaseOrderCreditLineID.HasValue Then        ' Edit / Add modes  rule callbacks
        If .CreditItemPriceTextBox.Value IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.CalcCreditLinePrice(.CreditItemPriceTextBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        End If
      End If

      ' -- Parent:PurchaseOrderLine ( PURCHASEORDERLINEID ) --

      '---- Parent On --- CreditItemQtyTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .CreditItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.PurchaseOrderCreditLine.Fields.CREDITITEMQTY, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderLineID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .CreditItemQtyTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of System.Nullable(Of Decimal))(Silos.PurchaseOrderLine.Fields.ITEMQTY, True)
          End If
      End If

      ' The same callback runs again with the quantity box as sender, now that both price and
      ' quantity may have been copied from the order line.
      If Not .PurchaseOrderCreditLineID.HasValue Then        ' Edit / Add modes  rule callbacks
        If .CreditItemQtyTextBox.Value IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.CalcCreditLinePrice(.CreditItemQtyTextBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        End If
      End If

      ' -- Parent:PurchaseOrderLine ( PURCHASEORDERLINEID ) --

      '---- Parent On --- CreditLinePriceTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .CreditLinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.PurchaseOrderCreditLine.Fields.CREDITLINEPRICE, True)
      
      ' When a purchase order line is set, this copy comes after both CalcCreditLinePrice calls.
      ' The parent's line price is therefore the value the validated callback below sees.
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderLineID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .CreditLinePriceTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of System.Nullable(Of Decimal))(Silos.PurchaseOrderLine.Fields.LINEPRICE, True)
          End If
      End If

      ' Whatever value the line price box holds in add mode is passed through its validated
      ' callback. As above, any message is only displayed.
      If Not .PurchaseOrderCreditLineID.HasValue Then       ' Edit / Add modes  rule callbacks
        If .CreditLinePriceTextBox.Value IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.CreditLinePriceTextBox_Validated(.CreditLinePriceTextBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        End If
      End If

      ' -- Parent:PurchaseOrderLine ( PURCHASEORDERLINEID ) --

      '---- Parent On --- OrderLineSummaryTextBox ----
      If .PurchaseOrderCreditLineID.HasValue Then .OrderLineSummaryTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of string)(Silos.PurchaseOrderCreditLine.Fields.ORDERLINESUMMARY, True)
      
      If Not .PurchaseOrderCreditLineID.HasValue Then         'Edit / Add modes
         If .PurchaseOrderLineID.HasValue Then                                     'Edit / Add  TABLE PARENT REFERENCE 
            .OrderLineSummaryTextBox.Value = RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID).GetSingleValue(Of string)(Silos.PurchaseOrderLine.Fields.ORDERLINESUMMARY, True)
          End If
      End If

      Finally
      ' Restores events on every exit path, including exceptions and the abort exit.
      WFSV.IsSuppressEvents = False
      End Try
      ' Reached only when the refresh finishes without an exception or an abort, so a completed
      ' refresh counts as unchanged data.
      IsDirty = False

    End With

  End Sub

#End Region

  Public Sub SetControlInitialValues()

  End Sub

#Region "Control Data Binding"

  ''' <summary>
  ''' Turns PurchaseOrderLineID into the selector's visible text through the search call, passing
  ''' only the ID. A failed search throws, while an empty result or a missing ID clears the text.
  ''' </summary>
  Public Sub PurchaseOrderLineIDSelector_SetDisplayValue()

    With _cfg.Fields
      If .PurchaseOrderLineID.HasValue Then

        Dim searchResult = RENNONOR.DataLayer.PurchaseOrderLine_Search.Get(nothing, nothing, .PurchaseOrderLineID, nothing)
        If Not searchResult.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data
        If GeneralHelpers.IsNotEmpty(dt) Then
            ' Only the first row of the result is used for the display text.
            .PurchaseOrderLineIDSelector.Value = dt.Rows(0).Field(Of String)(Silos.PurchaseOrderLine_Search.Fields.PURCHASEORDERLINENOTEXT).ToString
        Else
          .PurchaseOrderLineIDSelector.Value = nothing
        End If

      Else
        .PurchaseOrderLineIDSelector.Value = Nothing
      End If

    End With
  End Sub

#End Region

#Region "Sub Titles"

  ''' <summary>
  ''' SubtitleText is filled from the record only for an existing line. In add mode it stays Nothing
  ''' after the first-refresh reset.
  ''' </summary>
  Public Function GetScreenSubTitle() As string
    Return _cfg.Fields.SubtitleText
  End Function

#End Region  

#Region "   Main_PreSave()"

''' <summary>
''' Checks the three credit amount boxes against their own MinValue, skipping empty boxes. All
''' failures go into one message, one line each, and the method returns True only when none failed.
''' Example: with MinValue 0 and an item price of -5, it shows "* Item Credit is less than the
''' minimum value (0)" and returns False.
''' </summary>
Public Function Main_PreSave() As Boolean           'Need to place in class
      '*******************************************************************************************************
      '    NOTE: For any fields you add rule callbacks to, that's ALSO commandeered for pre-save validation
      '    see:   VALIDATION - PRE-SAVE: CHECK MIN/MAX VALUES
      '*******************************************************************************************************

    With _cfg.Fields
      ' Failures are collected rather than returned at once, so the user sees every failing field
      ' in a single message box.
      Dim validations As New List(Of String)

      If .CreditItemPriceTextBox.Value IsNot Nothing AndAlso .CreditItemPriceTextBox.Value < .CreditItemPriceTextBox.MinValue Then validations.Add($"* Item Credit is less than the minimum value ({.CreditItemPriceTextBox.MinValue})")
      If .CreditItemQtyTextBox.Value IsNot Nothing AndAlso .CreditItemQtyTextBox.Value < .CreditItemQtyTextBox.MinValue Then validations.Add($"* Credit Qty (Items) is less than the minimum value ({.CreditItemQtyTextBox.MinValue})")
      If .CreditLinePriceTextBox.Value IsNot Nothing AndAlso .CreditLinePriceTextBox.Value < .CreditLinePriceTextBox.MinValue Then validations.Add($"* Line Credit is less than the minimum value ({.CreditLinePriceTextBox.MinValue})")

      If validations.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validations), False)
      Return (validations.Count = 0)
    End With

  End Function

#End Region


#Region "   Main_Save()"

  Public Function Main_Save() As Boolean

    'Save changes to database and return outcome
    Dim pr As ProcResult

    With _cfg.Fields
      ' Fields are passed by position, so this order must match the Save parameter list. The same
      ' call serves both insert and update, since PurchaseOrderCreditLineID is Nothing for a new
      ' line.
      pr = RENNONOR.DataLayer.PurchaseOrderCreditLine.Save( .CreditItemPriceTextBox.Value, 
                                                        .CreditItemQtyTextBox.Value, 
                                                        .CreditLinePriceTextBox.Value, 
                                                        .CreditTypeIDComboBox.SelectedValue, 
                                                        .NotesTextBox.Value, 
                                                        .ProductID, 
                                                        .PurchaseOrderCreditLineID, 
                                                        .PurchaseOrderID, 
                                                        .PurchaseOrderLineID, 
                                                        .StockTypeID)

      If pr.Success Then
        ' Keeping the returned ID moves the screen from add to edit mode. The next RefreshControls
        ' has an ID, so LoadScreenData fetches the saved record.
        .PurchaseOrderCreditLineID = pr.ReturnValue
        IsDirty = False
      Else
        ' Only non-validation failures are logged, but every failure shows its message, and
        ' IsDirty stays set so the unsaved changes are still flagged.
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
      End If

      ' Copied on success and failure alike, so the flag always reflects the latest save attempt.
      _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
      Return pr.Success

    End With

  End Function

#End Region

#Region "   Delete()"

  ''' <summary>
  ''' Deletes by the current PurchaseOrderCreditLineID. On success it returns True with no message
  ''' and leaves IsDirty and the fields untouched.
  ''' </summary>
  Public Function Delete() As Boolean

    'Delete record & return outcome
    Dim pr As ProcResult = RENNONOR.DataLayer.PurchaseOrderCreditLine.Delete(_cfg.Fields.PurchaseOrderCreditLineID)
    If pr.Success Then Return True

    ' Failure is handled as in Main_Save: non-validation errors are logged and the user always
    ' sees the message.
    If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
    MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
    Return False

  End Function

#End Region

End Class
End Namespace
