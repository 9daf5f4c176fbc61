' Binds a purchase order detail screen to its data. RefreshControls clears the fields and controls
' on first load, then calls LoadScreenData to put the single order row into SCREENDATA.CacheItem,
' and copies each column into _cfg.Fields while the shared suppress-events flag is on. The five
' Refresh_ grid methods each fetch a list for the current PurchaseOrderID, add state and error
' columns, merge back error rows kept from the last failed save, and rebind the grid. Main_Save
' writes the header and stores the returned ID. PurchaseOrderLineGrid_Save sends deletions and
' gathers failed rows into ErrorData, which the next Refresh_PurchaseOrderLineGrid consumes, so a
' save must come before the refresh that shows its errors.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrder.Details

  ''' <summary>
  ''' Apart from IsDirty this class keeps no state of its own: every read and write goes through
  ''' _cfg.Fields or the shared *_DATA cache holders, so two binders built on the same Configuration
  ''' would act on the same values.
  ''' </summary>
  Public Class DataBinder
    ''' <summary>
    ''' Supplies Fields (values and controls), SpawnParameters, IsInitialised and the
    ''' abort-and-close state that every method below reads or sets.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Within this class IsDirty is only ever set to False: by the constructor, at the end of
    ''' RefreshControls and after a successful Main_Save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      Me._cfg = configuration
      Me.IsDirty = False ' ensure that IsDirty is set to false when first initialised
    End Sub

#Region "Refresh Methods"

    ''' <summary>
    ''' Load Screen Data.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        ' Reads the order only when an ID exists. A failed read throws, and so does a result that
        ' is not exactly one row (the second call passes the extra True argument), so
        ' RefreshControls never copies from a failed or multi-row item.
        If (.PurchaseOrderID.HasValue) Then
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID)
          If (Not cacheItem.Success) Then
            Throw New ScreenDataException(cacheItem)
          ElseIf (Not cacheItem.IsSingleRow) Then
            Throw New ScreenDataException(cacheItem, True)
          End If
          ' Only an item that passed both checks is published to SCREENDATA, where RefreshControls
          ' reads it through GetSingleValue.
          SCREENDATA.CacheItem = cacheItem
        Else
          ' With no ID the shared cache is cleared, so a row from an earlier refresh cannot stay
          ' in SCREENDATA; the later reads are all guarded by PurchaseOrderID.HasValue and never
          ' touch it in this case.
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' On a form that is not yet initialised this resets everything and takes the ID from
    ''' SpawnParameters; on later calls, such as after a save, current values stay and are only
    ''' overwritten from the reloaded row. Exceptions from LoadScreenData pass to the caller, but
    ''' the Finally block still turns event suppression off.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        ' Set so that the many Value assignments below do not fire the controls' change handlers;
        ' both the early return and the Finally block switch it back off.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        Try
        ' Only clear all controls when we haven't yet initialised the form - this is to avoid any
        ' clearing of controls / resetting the layout after a save operation.
        If (Not _cfg.IsInitialised) Then
          ' Clears the non-visual state first: nullable IDs and SubtitleText become Nothing, and
          ' flags become False.
          .CurrencyID = Nothing
          .DeliveryLocationID = Nothing
          .DutyOnlyPurchaseOrderID = Nothing
          .HasLineItems = False
          .HasRelatedBondedPickList = False
          .InBondDelivery = False
          .IsCancelled = False
          .IsConfirmed = False
          .IsDelivered = False
          .IsNotPending = False
          .IsPending = False
          .OrderStatusID = Nothing
          .PurchaseByUID = Nothing
          .PurchaseOrderID = Nothing
          .RelatedPickListID = Nothing
          .RelatedSalesOrderID = Nothing
          .StockTypeID = Nothing
          .SubtitleText = Nothing
          .SupplierID = Nothing
          .TrafficLightID = Nothing

          ' Then blanks every bound control, so nothing from a previously shown order stays
          ' visible.
          .AdminNoteTextBox.Value = Nothing
          .ConfirmedDateTimeTextBox.Value = Nothing
          .CreditExcVATTextBox.Value = Nothing
          .CurrencyCodeTextBox.Value = Nothing
          .DeliveryExcVATTextBox.Value = Nothing
          .DeliveryLocationNameTextBox.Value = Nothing
          .DutyOnlyPurchaseOrderNoTextBox.Value = Nothing
          .ExchangeRateTextBox.Value = Nothing
          .GoodsExcVATTextBox.Value = Nothing
          .LastDeliveryDateTimeTextBox.Value = Nothing
          .OrderDateTimeTextBox.Value = Nothing
          .OrderStatusNameTextBox.Value = Nothing
          .PurchaseByUserInitialsTextBox.Value = Nothing
          .PurchaseOrderNoTextTextBox.Value = Nothing
          .RedsExcVATTextBox.Value = Nothing
          .RelatedBondedPickListRefTextBox.Value = Nothing
          .RelatedSalesOrderNoTextBox.Value = Nothing
          .ScheduledDeliveryDateDatePicker.Value = Nothing
          .StockTypeNameTextBox.Value = Nothing
          .SupplierNameTextBox.Value = Nothing
          .SupplierNoteTextBox.Value = Nothing
          .TotalCaseEquivalentsTextBox.Value = Nothing
          .TotalCasesTextBox.Value = Nothing
          .TotalExcVATTextBox.Value = Nothing
          .TotalIncCreditExcVATTextBox.Value = Nothing
          .TotalVolumeTextBox.Value = Nothing
          .TotalWeightTextBox.Value = Nothing

          ' Must come after the clear above, which also sets PurchaseOrderID to Nothing; without
          ' this line LoadScreenData would always see no ID on first load.
          .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
        End If

        ' Runs on every refresh, including after a save, so the controls show the stored row
        ' rather than what was typed.
        LoadScreenData()

        ' When the configuration is already marked to abort and close, nothing is copied;
        ' suppression is switched off before returning and again by the Finally block.
        If (_cfg.IsAbortAndClose) Then
          CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
          Return
        End If

        ' Each value is read only when an ID exists, because SCREENDATA.CacheItem is Nothing
        ' otherwise. For a new order these properties keep what the clear, or the previous state,
        ' left in them.
        If (.PurchaseOrderID.HasValue) Then
          .CurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.CURRENCYID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .DutyOnlyPurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.DUTYONLYPURCHASEORDERID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .HasLineItems = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.HASLINEITEMS)
        End If
        ' Without an ID, a screen that is not yet initialised gets False explicitly, and an
        ' initialised one keeps its current flag. Only HasLineItems, InBondDelivery, IsCancelled,
        ' IsConfirmed, IsDelivered and IsPending have this branch; HasRelatedBondedPickList,
        ' IsNotPending and the ID values do not.
        If (Not .PurchaseOrderID.HasValue) Then
          If (Not _cfg.IsInitialised) Then
            .HasLineItems = False
          End If
        End If
        If (.PurchaseOrderID.HasValue) Then
          .HasRelatedBondedPickList = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.HASRELATEDBONDEDPICKLIST)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .InBondDelivery = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.INBONDDELIVERY)
        End If
        If (Not .PurchaseOrderID.HasValue) Then
          If (Not _cfg.IsInitialised) Then
            .InBondDelivery = False
          End If
        End If
        If (.PurchaseOrderID.HasValue) Then
          .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ISCANCELLED)
        End If
        If (Not .PurchaseOrderID.HasValue) Then
          If (Not _cfg.IsInitialised) Then
            .IsCancelled = False
          End If
        End If
        If (.PurchaseOrderID.HasValue) Then
          .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ISCONFIRMED)
        End If
        If (Not .PurchaseOrderID.HasValue) Then
          If (Not _cfg.IsInitialised) Then
            .IsConfirmed = False
          End If
        End If
        If (.PurchaseOrderID.HasValue) Then
          .IsDelivered = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ISDELIVERED)
        End If
        If (Not .PurchaseOrderID.HasValue) Then
          If (Not _cfg.IsInitialised) Then
            .IsDelivered = False
          End If
        End If
        If (.PurchaseOrderID.HasValue) Then
          .IsNotPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ISNOTPENDING)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .IsPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ISPENDING)
        End If
        If (Not .PurchaseOrderID.HasValue) Then
          If (Not _cfg.IsInitialised) Then
            .IsPending = False
          End If
        End If
        If (.PurchaseOrderID.HasValue) Then
          .OrderStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ORDERSTATUSID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .PurchaseByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEBYUID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .RelatedPickListID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.RELATEDPICKLISTID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .RelatedSalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.RELATEDSALESORDERID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.STOCKTYPEID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SUBTITLETEXT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERID)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.TRAFFICLIGHTID)
        End If

        ' From here the row goes into visible controls. The type argument chosen per column
        ' (String, Date?, Decimal?, Integer?) decides what GetSingleValue returns for each
        ' control's Value.
        If (.PurchaseOrderID.HasValue) Then
          .AdminNoteTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ADMINNOTE)
        End If
        If (.PurchaseOrderID.HasValue) Then
          ' Dates shown in text boxes, such as CONFIRMEDDATETIME, are read as Date?, not
          ' preformatted strings.
          .ConfirmedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.CONFIRMEDDATETIME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .CreditExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.CREDITEXCVAT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.CURRENCYCODE)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .DeliveryExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.DELIVERYEXCVAT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .DeliveryLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.DELIVERYLOCATIONNAME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          ' Numbers such as DUTYONLYPURCHASEORDERNO and RELATEDSALESORDERNO are read as Integer?
          ' even though a text box displays them.
          .DutyOnlyPurchaseOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.DUTYONLYPURCHASEORDERNO)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .ExchangeRateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.EXCHANGERATE)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .GoodsExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.GOODSEXCVAT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .LastDeliveryDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.LASTDELIVERYDATETIME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .OrderDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ORDERDATETIME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .OrderStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ORDERSTATUSNAME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .PurchaseByUserInitialsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEBYUSERINITIALS)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .PurchaseOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .RedsExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.REDSEXCVAT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .RelatedBondedPickListRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.RELATEDBONDEDPICKLISTREF)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .RelatedSalesOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.RELATEDSALESORDERNO)
        End If
        If (.PurchaseOrderID.HasValue) Then
          ' The date picker is filled like the text boxes; SetControlInitialValues later copies
          ' this value into its InitialValue.
          .ScheduledDeliveryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SCHEDULEDDELIVERYDATE)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .StockTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.STOCKTYPENAME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERNAME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .SupplierNoteTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERNOTE)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .TotalCaseEquivalentsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.TOTALCASEEQUIVALENTS)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .TotalCasesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.TOTALCASES)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .TotalExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.TOTALEXCVAT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .TotalIncCreditExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.TOTALINCCREDITEXCVAT)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .TotalVolumeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.TOTALVOLUME)
        End If
        If (.PurchaseOrderID.HasValue) Then
          .TotalWeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.TOTALWEIGHT)
        End If
        Finally
        ' Runs even when a read above throws, so the shared flag is not left switched on after an
        ' exception.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        End Try

        ' Reset Is Dirty when controls are refreshed with new value.
        Me.IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Records the date picker's current value as its baseline. Calling it after RefreshControls
    ''' makes InitialValue match the loaded row; this is the only control given a baseline here.
    ''' </summary>
    Public Sub SetControlInitialValues()
      With _cfg.Fields
        .ScheduledDeliveryDateDatePicker.InitialValue = .ScheduledDeliveryDateDatePicker.Value
      End With
    End Sub

    ''' <summary>
    ''' Without an ID the grid is only set to Read and keeps whatever rows it had. With an ID the
    ''' line list is reloaded and extended with extra columns, any ErrorData from
    ''' PurchaseOrderLineGrid_Save is merged in and then discarded, and the table is rebound; errors
    ''' therefore survive exactly one refresh.
    ''' </summary>
    Public Sub Refresh_PurchaseOrderLineGrid()
      With _cfg.Fields
        If (.PurchaseOrderID.HasValue) Then
          ' get the stored items
          PurchaseOrderLineGrid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_List.Get(.PurchaseOrderID)

          ' A failed read throws before any grid state changes, so the grid keeps its previous
          ' rows and its ErrorData.
          If (Not PurchaseOrderLineGrid_DATA.CacheItem.Success) Then
            Throw New ScreenDataException(PurchaseOrderLineGrid_DATA.CacheItem)
          End If

          ' Runtime permission is raised to Full whenever data loads; the design permission is set
          ' separately further down.
          .PurchaseOrderLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

          ' DataColumnCollection.Add throws on a duplicate column name, so the five additions
          ' below depend on Get returning a table that does not yet have these columns.
          Dim dt As DataTable = PurchaseOrderLineGrid_DATA.CacheItem.Data

          ' Add dynamic validity, deleted and changed columns.
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' With these defaults every loaded row starts valid, not deleted and unchanged;
          ' ISDELETED is the column PurchaseOrderLineGrid_Save filters on.
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          ' Add static error columns
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          ' ERRORTEXT defaults to an empty string rather than DBNull; a failed delete in
          ' PurchaseOrderLineGrid_Save writes into ERRORFLAG and ERRORTEXT.
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' merge the error rows of the last save back into the refreshed data
          If (.PurchaseOrderLineGrid.ErrorData IsNot Nothing) Then

            ' Gets one entry for each error row whose line ID is missing from the reloaded data.
            Dim errMessages As New List(Of String)
            For Each errorRow As DataRow In .PurchaseOrderLineGrid.ErrorData.Rows

              ' the error data might have rows which no longer exist.

              ' if this row has an existing PK, find the corresponding row in the
              ' refreshed data table and merge in this error row's data.
              Dim gridRowID As Integer? = errorRow.Field(Of Integer?)(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID.ColumnName)
              ' A row with an ID stood for an existing line; a row without one was a new line that
              ' was never stored.
              If (gridRowID.HasValue) Then
                ' Look for the matching row and merge the error row into it.
                Dim rowMatches As IEnumerable(Of DataRow) = (
                  From row As DataRow In dt.Rows
                  Where row.Field(Of Integer?)(Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID.ColumnName) = gridRowID
                  Select row
                  )
                ' The nullable comparison yields Nothing for a reloaded row with a null ID, which
                ' Where treats as no match.
                If (Not rowMatches.Any()) Then
                  ' this row no longer exists, inform the user
                  Dim displayMessage As String = errorRow.Field(Of String)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' The entry is the ID column's name, a colon and the ID, then a line break and
                  ' the error text from its first asterisk onward; for ID 42 and text "Save failed
                  ' * locked" that is the column name, ": 42", a break and "* locked".
                  errMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.PurchaseOrderLineGrid_Columns.PurchaseOrderLineID.ColumnName, gridRowID, vbCrLf, displayMessage.Substring(displayMessage.IndexOf("*")) + vbCrLf))
                Else
                  ' Replaces the whole reloaded row with the error row's values, including the
                  ' user's edits and the error flag and text. ItemArray is assigned by position,
                  ' so ErrorData's columns must line up with dt's, as they do when ErrorData is a
                  ' Clone of the grid data.
                  dt.Rows(dt.Rows.IndexOf(rowMatches(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' add the error row to the top of the table
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray = errorRow.ItemArray
                ' Each unsaved row goes to position 0, so two new rows A then B in ErrorData
                ' appear as B above A.
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next
            If (errMessages.Count > 0) Then
              ' One message box lists every unmatched row, with the entries joined by line breaks.
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errMessages.ToArray)))
            End If
            ' if any error rows could be displayed on the grid,
            ' show the error button permanently
            If (.PurchaseOrderLineGrid.ErrorData.Rows.Count > errMessages.Count) Then
              ' The error button becomes updatable only if at least one error row reached the
              ' grid: 3 error rows with 1 unmatched gives 3 > 1, so Update; 2 rows that are both
              ' unmatched gives 2 > 2 false, so Read.
              Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Update
            Else
              Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            End If
            ' Merged errors leave the grid dirty, so PurchaseOrderLineGrid_Save processes its rows
            ' again on the next save.
            .PurchaseOrderLineGrid.IsDirty = True
          Else
            Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' A reload without errors clears the dirty state, so the next
            ' PurchaseOrderLineGrid_Save sends nothing for this grid.
            .PurchaseOrderLineGrid.IsDirty = False
          End If
          ' Cleared before rebinding, so the same errors are not merged a second time on a later
          ' refresh.
          .PurchaseOrderLineGrid.ErrorData = Nothing
          .PurchaseOrderLineGrid.RefreshGrid(dt)

          ' Design permission is Full only while an order exists for lines to belong to.
          .PurchaseOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
        Else
          ' Disable the Grid.
          .PurchaseOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Read
        End If

        ' Applies whichever design level either branch chose, including Read when there is no ID.
        .PurchaseOrderLineGrid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
    ''' <summary>
    ''' Same load, extend, merge and rebind sequence as Refresh_PurchaseOrderLineGrid, for the
    ''' delivery order lines of this order; error rows are matched on DeliveryOrderLineID.
    ''' </summary>
    Public Sub Refresh_DeliveryOrderLineGrid()
      With _cfg.Fields
        If (.PurchaseOrderID.HasValue) Then
          ' get the stored items
          DeliveryOrderLineGrid_DATA.CacheItem = RENNONOR.DataLayer.DeliveryOrderLine_List.Get(.PurchaseOrderID)

          If (Not DeliveryOrderLineGrid_DATA.CacheItem.Success) Then
            Throw New ScreenDataException(DeliveryOrderLineGrid_DATA.CacheItem)
          End If

          ' As in the other grids, runtime Full is set only on a successful load, while the no-ID
          ' branch changes design permission alone.
          .DeliveryOrderLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

          Dim dt As DataTable = DeliveryOrderLineGrid_DATA.CacheItem.Data

          ' Add dynamic validity, deleted and changed columns.
          dt.Columns.Add(New DataColumn(Fields.DeliveryOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.DeliveryOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.DeliveryOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          ' Add static error columns
          dt.Columns.Add(New DataColumn(Fields.DeliveryOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.DeliveryOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' merge the error rows of the last save back into the refreshed data
          If (.DeliveryOrderLineGrid.ErrorData IsNot Nothing) Then

            Dim errMessages As New List(Of String)
            For Each errorRow As DataRow In .DeliveryOrderLineGrid.ErrorData.Rows

              ' the error data might have rows which no longer exist.

              ' if this row has an existing PK, find the corresponding row in the
              ' refreshed data table and merge in this error row's data.
              Dim gridRowID As Integer? = errorRow.Field(Of Integer?)(Fields.DeliveryOrderLineGrid_Columns.DeliveryOrderLineID.ColumnName)
              If (gridRowID.HasValue) Then
                ' Look for the matching row and merge the error row into it.
                Dim rowMatches As IEnumerable(Of DataRow) = (
                  From row As DataRow In dt.Rows
                  Where row.Field(Of Integer?)(Fields.DeliveryOrderLineGrid_Columns.DeliveryOrderLineID.ColumnName) = gridRowID
                  Select row
                  )
                If (Not rowMatches.Any()) Then
                  ' this row no longer exists, inform the user
                  Dim displayMessage As String = errorRow.Field(Of String)(Fields.DeliveryOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  errMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.DeliveryOrderLineGrid_Columns.DeliveryOrderLineID.ColumnName, gridRowID, vbCrLf, displayMessage.Substring(displayMessage.IndexOf("*")) + vbCrLf))
                Else
                  ' ItemArray is copied by position, so the error table must share dt's column
                  ' layout.
                  dt.Rows(dt.Rows.IndexOf(rowMatches(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' add the error row to the top of the table
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray = errorRow.ItemArray
                ' Rows with no DeliveryOrderLineID are inserted at the top, in reverse order of
                ' ErrorData.
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next
            If (errMessages.Count > 0) Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errMessages.ToArray)))
            End If
            ' if any error rows could be displayed on the grid,
            ' show the error button permanently
            If (.DeliveryOrderLineGrid.ErrorData.Rows.Count > errMessages.Count) Then
              ' Update when some error rows were placed in the grid, Read when every one went to
              ' the message box.
              Fields.DeliveryOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Update
            Else
              Fields.DeliveryOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            End If
            .DeliveryOrderLineGrid.IsDirty = True
          Else
            Fields.DeliveryOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            .DeliveryOrderLineGrid.IsDirty = False
          End If
          .DeliveryOrderLineGrid.ErrorData = Nothing
          .DeliveryOrderLineGrid.RefreshGrid(dt)

          .DeliveryOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
        Else
          ' Disable the Grid.
          .DeliveryOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Read
        End If

        .DeliveryOrderLineGrid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
    ''' <summary>
    ''' Follows the same sequence, but the query also takes the delivery status selected in the
    ''' filter combo box. That combo is filled by RefreshTabFilters_PurchaseOrderLine_DeliveryTab,
    ''' so running that first gives the query a chosen status. Error rows are matched on
    ''' PurchaseOrderLineID.
    ''' </summary>
    Public Sub Refresh_PurchaseOrderLine_DeliveryGrid()
      With _cfg.Fields
        If (.PurchaseOrderID.HasValue) Then
          ' get the stored items
          PurchaseOrderLine_DeliveryGrid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.Get(.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.SelectedValue, .PurchaseOrderID)

          ' Throws before touching the grid, so a failed filtered read leaves the earlier rows and
          ' errors in place.
          If (Not PurchaseOrderLine_DeliveryGrid_DATA.CacheItem.Success) Then
            Throw New ScreenDataException(PurchaseOrderLine_DeliveryGrid_DATA.CacheItem)
          End If

          .PurchaseOrderLine_DeliveryGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

          Dim dt As DataTable = PurchaseOrderLine_DeliveryGrid_DATA.CacheItem.Data

          ' Add dynamic validity, deleted and changed columns.
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          ' Add static error columns
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' merge the error rows of the last save back into the refreshed data
          If (.PurchaseOrderLine_DeliveryGrid.ErrorData IsNot Nothing) Then

            Dim errMessages As New List(Of String)
            For Each errorRow As DataRow In .PurchaseOrderLine_DeliveryGrid.ErrorData.Rows

              ' the error data might have rows which no longer exist.

              ' if this row has an existing PK, find the corresponding row in the
              ' refreshed data table and merge in this error row's data.
              Dim gridRowID As Integer? = errorRow.Field(Of Integer?)(Fields.PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID.ColumnName)
              If (gridRowID.HasValue) Then
                ' Look for the matching row and merge the error row into it.
                Dim rowMatches As IEnumerable(Of DataRow) = (
                  From row As DataRow In dt.Rows
                  Where row.Field(Of Integer?)(Fields.PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID.ColumnName) = gridRowID
                  Select row
                  )
                If (Not rowMatches.Any()) Then
                  ' this row no longer exists, inform the user
                  Dim displayMessage As String = errorRow.Field(Of String)(Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  errMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.PurchaseOrderLine_DeliveryGrid_Columns.PurchaseOrderLineID.ColumnName, gridRowID, vbCrLf, displayMessage.Substring(displayMessage.IndexOf("*")) + vbCrLf))
                Else
                  ' The matched row takes all the error row's values by position, overwriting the
                  ' freshly loaded ones.
                  dt.Rows(dt.Rows.IndexOf(rowMatches(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' add the error row to the top of the table
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray = errorRow.ItemArray
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next
            If (errMessages.Count > 0) Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errMessages.ToArray)))
            End If
            ' if any error rows could be displayed on the grid,
            ' show the error button permanently
            If (.PurchaseOrderLine_DeliveryGrid.ErrorData.Rows.Count > errMessages.Count) Then
              Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Update
            Else
              Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            End If
            .PurchaseOrderLine_DeliveryGrid.IsDirty = True
          Else
            Fields.PurchaseOrderLine_DeliveryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            .PurchaseOrderLine_DeliveryGrid.IsDirty = False
          End If
          .PurchaseOrderLine_DeliveryGrid.ErrorData = Nothing
          .PurchaseOrderLine_DeliveryGrid.RefreshGrid(dt)

          .PurchaseOrderLine_DeliveryGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
        Else
          ' Disable the Grid.
          .PurchaseOrderLine_DeliveryGrid.ControlPermissions.DesignPermissionType = PermissionType.Read
        End If

        .PurchaseOrderLine_DeliveryGrid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
    ''' <summary>
    ''' Credit lines are fetched with Nothing as the first argument and the order ID as the second;
    ''' error rows are matched on PurchaseOrderCreditLineID.
    ''' </summary>
    Public Sub Refresh_PurchaseOrderCreditLineGrid()
      With _cfg.Fields
        If (.PurchaseOrderID.HasValue) Then
          ' get the stored items
          PurchaseOrderCreditLineGrid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrderCreditLine.Get(Nothing, .PurchaseOrderID)

          If (Not PurchaseOrderCreditLineGrid_DATA.CacheItem.Success) Then
            Throw New ScreenDataException(PurchaseOrderCreditLineGrid_DATA.CacheItem)
          End If

          .PurchaseOrderCreditLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

          Dim dt As DataTable = PurchaseOrderCreditLineGrid_DATA.CacheItem.Data

          ' Add dynamic validity, deleted and changed columns.
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          ' Add static error columns
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' merge the error rows of the last save back into the refreshed data
          If (.PurchaseOrderCreditLineGrid.ErrorData IsNot Nothing) Then

            Dim errMessages As New List(Of String)
            For Each errorRow As DataRow In .PurchaseOrderCreditLineGrid.ErrorData.Rows

              ' the error data might have rows which no longer exist.

              ' if this row has an existing PK, find the corresponding row in the
              ' refreshed data table and merge in this error row's data.
              Dim gridRowID As Integer? = errorRow.Field(Of Integer?)(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID.ColumnName)
              If (gridRowID.HasValue) Then
                ' Look for the matching row and merge the error row into it.
                Dim rowMatches As IEnumerable(Of DataRow) = (
                  From row As DataRow In dt.Rows
                  Where row.Field(Of Integer?)(Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID.ColumnName) = gridRowID
                  Select row
                  )
                If (Not rowMatches.Any()) Then
                  ' this row no longer exists, inform the user
                  Dim displayMessage As String = errorRow.Field(Of String)(Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  errMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.PurchaseOrderCreditLineGrid_Columns.PurchaseOrderCreditLineID.ColumnName, gridRowID, vbCrLf, displayMessage.Substring(displayMessage.IndexOf("*")) + vbCrLf))
                Else
                  ' A match replaces the reloaded credit line entirely with the error row, keeping
                  ' the failed edits visible with their error text.
                  dt.Rows(dt.Rows.IndexOf(rowMatches(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' add the error row to the top of the table
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray = errorRow.ItemArray
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next
            If (errMessages.Count > 0) Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errMessages.ToArray)))
            End If
            ' if any error rows could be displayed on the grid,
            ' show the error button permanently
            If (.PurchaseOrderCreditLineGrid.ErrorData.Rows.Count > errMessages.Count) Then
              Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Update
            Else
              Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            End If
            .PurchaseOrderCreditLineGrid.IsDirty = True
          Else
            Fields.PurchaseOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            .PurchaseOrderCreditLineGrid.IsDirty = False
          End If
          .PurchaseOrderCreditLineGrid.ErrorData = Nothing
          .PurchaseOrderCreditLineGrid.RefreshGrid(dt)

          .PurchaseOrderCreditLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
        Else
          ' Disable the Grid.
          .PurchaseOrderCreditLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Read
        End If

        .PurchaseOrderCreditLineGrid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
    ''' <summary>
    ''' Reconciliation rows are fetched with only the third argument, the order ID, set. Error rows
    ''' are matched on InvoiceID, so one whose InvoiceID is null is treated as new and inserted at
    ''' the top.
    ''' </summary>
    Public Sub Refresh_SupplierInvoiceReconciliationGrid()
      With _cfg.Fields
        If (.PurchaseOrderID.HasValue) Then
          ' get the stored items
          SupplierInvoiceReconciliationGrid_DATA.CacheItem = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Get(Nothing, Nothing, .PurchaseOrderID, Nothing)

          If (Not SupplierInvoiceReconciliationGrid_DATA.CacheItem.Success) Then
            Throw New ScreenDataException(SupplierInvoiceReconciliationGrid_DATA.CacheItem)
          End If

          .SupplierInvoiceReconciliationGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

          Dim dt As DataTable = SupplierInvoiceReconciliationGrid_DATA.CacheItem.Data

          ' Add dynamic validity, deleted and changed columns.
          dt.Columns.Add(New DataColumn(Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          ' Add static error columns
          dt.Columns.Add(New DataColumn(Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' merge the error rows of the last save back into the refreshed data
          If (.SupplierInvoiceReconciliationGrid.ErrorData IsNot Nothing) Then

            Dim errMessages As New List(Of String)
            For Each errorRow As DataRow In .SupplierInvoiceReconciliationGrid.ErrorData.Rows

              ' the error data might have rows which no longer exist.

              ' if this row has an existing PK, find the corresponding row in the
              ' refreshed data table and merge in this error row's data.
              Dim gridRowID As Integer? = errorRow.Field(Of Integer?)(Fields.SupplierInvoiceReconciliationGrid_Columns.InvoiceID.ColumnName)
              If (gridRowID.HasValue) Then
                ' Look for the matching row and merge the error row into it.
                Dim rowMatches As IEnumerable(Of DataRow) = (
                  From row As DataRow In dt.Rows
                  Where row.Field(Of Integer?)(Fields.SupplierInvoiceReconciliationGrid_Columns.InvoiceID.ColumnName) = gridRowID
                  Select row
                  )
                If (Not rowMatches.Any()) Then
                  ' this row no longer exists, inform the user
                  Dim displayMessage As String = errorRow.Field(Of String)(Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  errMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.SupplierInvoiceReconciliationGrid_Columns.InvoiceID.ColumnName, gridRowID, vbCrLf, displayMessage.Substring(displayMessage.IndexOf("*")) + vbCrLf))
                Else
                  ' A matched invoice row is overwritten by position with the error row's values.
                  dt.Rows(dt.Rows.IndexOf(rowMatches(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' add the error row to the top of the table
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray = errorRow.ItemArray
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next
            If (errMessages.Count > 0) Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errMessages.ToArray)))
            End If
            ' if any error rows could be displayed on the grid,
            ' show the error button permanently
            If (.SupplierInvoiceReconciliationGrid.ErrorData.Rows.Count > errMessages.Count) Then
              Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Update
            Else
              Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            End If
            .SupplierInvoiceReconciliationGrid.IsDirty = True
          Else
            Fields.SupplierInvoiceReconciliationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
            .SupplierInvoiceReconciliationGrid.IsDirty = False
          End If
          .SupplierInvoiceReconciliationGrid.ErrorData = Nothing
          .SupplierInvoiceReconciliationGrid.RefreshGrid(dt)

          .SupplierInvoiceReconciliationGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
        Else
          ' Disable the Grid.
          .SupplierInvoiceReconciliationGrid.ControlPermissions.DesignPermissionType = PermissionType.Read
        End If

        .SupplierInvoiceReconciliationGrid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Loads the delivery status list and binds it to the filter combo, with DELIVERYSTATUSID as
    ''' the value and DELIVERYSTATUSNAME as the display text. Unlike the grid refreshes, this method
    ''' catches its own failures: any exception marks the configuration to abort and close, and the
    ''' Finally block then reports a critical screen error.
    ''' </summary>
    Public Sub RefreshTabFilters_PurchaseOrderLine_DeliveryTab()
      Try
        With _cfg.Fields
          TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM = RENNONOR.DataLayer.DeliveryStatus.Get()
          If (Not TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM.Success) Then
            Throw New ScreenDataException(TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM)
          End If
          ' Suppression wraps only Initialize, so filling the combo does not fire its selection
          ' handlers and trigger a grid refresh partway through.
          CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
          .PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox.Initialize(TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA.DeliveryStatusID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DeliveryStatus.Fields.DELIVERYSTATUSID, QUAVIRA.Common.DAL.Silos.DeliveryStatus.Fields.DELIVERYSTATUSNAME)
          CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        End With
      Catch screenDataEx As ScreenDataException
        ' ScreenDataException and every other exception both go to SetAbortAndClose, through
        ' separate overloads or conversions.
        _cfg.SetAbortAndClose(screenDataEx)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Tests the configuration flag, not a local, so an abort already set before this call also
        ' raises the critical error here.
        If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
#End Region

#Region "Check Methods"

    ''' <summary>
    ''' Always returns True; this tab has no filter checks.
    ''' </summary>
    Public Function PurchaseOrderLine_DeliveryTabFilters_IsValid() As Boolean
      With _cfg.Fields
        ' No Code
        Return True
      End With
    End Function

#End Region

#Region "Business Methods"
    ''' <summary>
    ''' Getting screen's sub-title.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      ' Returns the subtitle that RefreshControls copies from SUBTITLETEXT only when an order ID
      ' exists; for a new order it stays Nothing after the first refresh.
      Return _cfg.Fields.SubtitleText
    End Function
#End Region

#Region "Reports"

    Public Sub PurchaseOrderReportTab_BindReport()
      With _cfg.Fields

        Try
          ' Needs an order ID: Value on an empty Integer? throws InvalidOperationException, which
          ' this Catch does not take and which passes to the caller.
          .PurchaseOrderReport_TabReport = New QUAVIRA.Common.Reports.PurchaseOrder.Custom.Report(.PurchaseOrderID.Value)

        Catch ex As CacheItemException
          ' On a data failure the report is set to Nothing, so no earlier order's report stays
          ' bound, and the user sees the exception's message.
          .PurchaseOrderReport_TabReport = Nothing
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        End Try

      End With
    End Sub

#End Region

#Region "Save Methods"
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        ' Gathers header validation messages to show in one box; as written the list stays empty,
        ' so the function returns True without a message.
        Dim validation_messages As New List(Of String)

        If (validation_messages.Count > 0) Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, validation_messages))
        End If
        Return (validation_messages.Count = 0)
      End With
    End Function
    ''' <summary>
    ''' Sends the header values from both state fields and controls to the order save, and returns
    ''' its success flag.
    ''' </summary>
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim SaveProcResult As ProcResult = RENNONOR.DataLayer.PurchaseOrder.Save(.AdminNoteTextBox.Value,
                                                                             .CurrencyID,
                                                                             .DeliveryLocationID,
                                                                             .ExchangeRateTextBox.Value,
                                                                             .InBondDelivery.Value,
                                                                             .PurchaseByUID,
                                                                             .PurchaseOrderID,
                                                                             .ScheduledDeliveryDateDatePicker.Value,
                                                                             .StockTypeID,
                                                                             .SupplierID,
                                                                             .SupplierNoteTextBox.Value)

        If (SaveProcResult.Success) Then
          ' The returned value replaces PurchaseOrderID, so after a new order is saved
          ' LoadScreenData and the grid refreshes have an ID to query.
          .PurchaseOrderID = SaveProcResult.ReturnValue
          Me.IsDirty = False
        Else
          ' Only failures that are not validation failures are logged, but every failure is shown
          ' to the user.
          If (SaveProcResult.IsNotValidation) Then
            MainForm.LogScreenProcResultError(SaveProcResult)
          End If
          MessageBoxHelper.ShowOK(SaveProcResult.UserErrorMessage(Nothing))
        End If
        ' Copied on success and on failure, so the configuration always reflects the latest save
        ' attempt.
        _cfg.HasRowVersionValidation = SaveProcResult.HasRowVersionValidation

        Return SaveProcResult.Success
      End With
    End Function

    ''' <summary>
    ''' Only deletions are sent: each row flagged ISDELETED is deleted by its PURCHASEORDERLINEID. A
    ''' failed delete gets the error text and flag and is copied into ErrorData, which
    ''' Refresh_PurchaseOrderLineGrid merges back. The result is the grid's IsSuccess after this
    ''' run's counters.
    ''' </summary>
    Public Function PurchaseOrderLineGrid_Save() As Boolean
      Try
        With _cfg.Fields

          If (.PurchaseOrderLineGrid.IsDirty) Then
            ' Zeroes the counters first, so SuccessCount and ErrorCount describe this save only.
            .PurchaseOrderLineGrid.ResetCounts()

            ' Comparing a Boolean? with True drops rows whose flag is null, so only rows marked
            ' deleted are sent; the Select returns each row unchanged.
            For Each deletedRow As DataRow In .PurchaseOrderLineGrid.Data.AsEnumerable().Where(Function(row) row.Field(Of Boolean?)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(row As DataRow) row)
              Dim procResult As ProcResult = RENNONOR.DataLayer.PurchaseOrderLine.Delete(deletedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_List.Fields.PURCHASEORDERLINEID))
              If (Not procResult.Success) Then
                If (procResult.IsNotValidation) Then
                  MainForm.LogScreenProcResultError(procResult)
                End If
                ' The text and flag are written on the grid's own row before ImportRow, so the
                ' copy in ErrorData carries them too.
                deletedRow.SetField(Of String)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage())
                deletedRow.SetField(Of Boolean)(Fields.PurchaseOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                ' ErrorData is created once per save as an empty Clone of the grid data, giving it
                ' the same columns in the same order, which the refresh's positional ItemArray
                ' copy needs.
                If (.PurchaseOrderLineGrid.ErrorData Is Nothing) Then .PurchaseOrderLineGrid.ErrorData = .PurchaseOrderLineGrid.Data.Clone()
                .PurchaseOrderLineGrid.ErrorData.ImportRow(deletedRow)
                .PurchaseOrderLineGrid.ErrorCount += 1
              Else
                .PurchaseOrderLineGrid.SuccessCount += 1
              End If
            Next
          End If
          ' When the grid is not dirty nothing is sent, and the result is IsSuccess as it already
          ' stood.
          Return .PurchaseOrderLineGrid.IsSuccess

        End With
      Finally
      End Try
    End Function

#End Region

  End Class

End Namespace
