' Moves one purchase order between the data layer and the editor's Fields. RefreshControls caches
' the row and copies its values into the fields and the two display text boxes. Main_Save posts
' the delivery through Movement_PurchaseStockDelivery. IsDirty marks unsaved changes and is
' cleared after each completed refresh and each successful save. Data errors surface as
' ScreenDataException for Configuration.Refresh to handle.
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace PurchaseOrder_DeliveryCheckIn.Editor
Public Class DataBinder

#Region "Properties"

  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

#End Region

  Sub New(ByVal configuration As Configuration)

    _cfg = configuration
    Me.IsDirty = False

  End Sub

  Private Sub LoadScreenData()

    With _cfg.Fields

      If .PurchaseOrderID.HasValue Then
        Dim ci = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID)
        ' A failed fetch and a result that is not exactly one row throw with different flags;
        ' Configuration.Refresh catches both.
        If Not ci.Success Then Throw New ScreenDataException(ci, False, False)
        If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True, False)
        SCREENDATA.CacheItem = ci
      Else
        ' Without an order ID the cache is cleared, which is why the reads in RefreshControls are
        ' guarded by PurchaseOrderID.
        SCREENDATA.CacheItem = Nothing

      End If
    End With

  End Sub

  Public Sub RefreshControls()

    With _cfg.Fields

      WFSV.IsSuppressEvents = True
      Try

      'State
      If (Not _cfg.IsInitialised) Then
        ' Before initialisation every field is cleared and the order ID is taken from
        ' SpawnParameters, so the row loaded below is the spawned order.
        .DeliveryLocationID = New Integer?
        .PurchaseOrderID = New Integer?
        .PurchaseOrderNo = New Integer?
        .SupplierID = New Integer?
        .DeliveryFromDate = New Date?
        .DeliveryQty = New Integer?
        .DeliveryToDate = New Date?
        .FaultyQty = New Integer?
        .NonDeliveryQty = New Integer?
        .Notes = Nothing
        .PurchaseOrderLineID = New Integer?
        .RejectQty = New Integer?
        .PurchaseOrderNoTextTextBox.Value = Nothing
        .SupplierNameTextBox.Value = Nothing
        .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
      End If

      LoadScreenData()

      ' Stops before reading the cache when the screen is set to abort; the Finally still runs and
      ' IsDirty keeps its previous value.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      'Base Values
      If (.PurchaseOrderID.HasValue) Then .DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID, True)
      If (.PurchaseOrderID.HasValue) Then .PurchaseOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERNO, True)
      If (.PurchaseOrderID.HasValue) Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.SUPPLIERID, True)
      If (.PurchaseOrderID.HasValue) Then .PurchaseOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT, True)
      If (.PurchaseOrderID.HasValue) Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.SUPPLIERNAME, True)

      Finally
      ' Restores event handling even if LoadScreenData throws.
      WFSV.IsSuppressEvents = False
      End Try

      Me.IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()
  End Sub

#Region "Screen Data Commands"

  Public Function Main_PreSave() As Boolean

    With _cfg.Fields

      Dim ValidationMessages As New List(Of String)

      ' All messages appear in one OK box, one per line, and saving goes ahead only when the list
      ' is empty.
      If (ValidationMessages.Count > 0) Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, ValidationMessages), False)

      Return (ValidationMessages.Count = 0)

    End With

  End Function

  Public Function Main_Save() As Boolean

    Dim er As ProcResult

    With _cfg.Fields

      er = RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(
        .DeliveryFromDate,
        .DeliveryLocationID,
        .DeliveryQty,
        Nothing,
        Nothing,
        .DeliveryToDate,
        .FaultyQty,
        .NonDeliveryQty,
        .Notes,
        .PurchaseOrderID,
        .PurchaseOrderLineID,
        .PurchaseOrderNo,
        .RejectQty,
        .SupplierID
      )

      If er.Success Then

        ' On success the returned value replaces PurchaseOrderID.
        .PurchaseOrderID = er.ReturnValue
        Me.IsDirty = False

      Else

        ' Only non-validation failures are logged, while the user sees the error message on every
        ' failure.
        If er.IsNotValidation Then
          MainForm.LogScreenProcResultError(er)
        End If

        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(er.UserErrorMessage(Nothing, Nothing), False)

      End If

      ' Copied after success and failure alike, so it reflects the latest save attempt.
      _cfg.HasRowVersionValidation = er.HasRowVersionValidation

      Return er.Success

    End With

  End Function

#End Region

End Class
End Namespace
