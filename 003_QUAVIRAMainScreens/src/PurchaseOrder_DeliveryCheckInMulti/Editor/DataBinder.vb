' Fills the multi-delivery check-in editor's fields from the cached purchase order or from the
' values the screen was opened with. RefreshControls suppresses control events via WFSV and clears
' the fields on a first refresh. It then sets each ID and textbox from SCREENDATA.CacheItem when
' Fields.PurchaseOrderID has a value, or from the configuration's SpawnParameters while the
' configuration is not yet initialised. Depot and supplier names are looked up from their IDs.
' Configuration and its Fields object are shared with the other editor classes.
Option Strict On
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Providers.Preferences
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrder_DeliveryCheckInMulti.Editor

Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

  Public Sub New (configuration As Configuration)
    _cfg = configuration
    Me.IsDirty = False
  End Sub

  Private Sub LoadScreenData ()
  End Sub

  Public Sub RefreshControls ()
    ' Local Variables
    Dim fields As Fields = _cfg.Fields

    ' Setup flags
    WFSV.IsSuppressEvents = True
    ' The Finally block also runs on the abort Exit Sub, so event suppression is lifted on every
    ' exit, including when a data-layer lookup throws.
    Try

    ' Reset Controls
    If Not _cfg.IsInitialised Then
      fields.DeliveryLocationID = Nothing
      fields.PurchaseOrderID = Nothing
      fields.SupplierID = Nothing
      fields.PurchaseOrderNoTextBox.Value = Nothing
      fields.DeliveryFromDateTextBox.Value = Nothing
      fields.DeliveryToDateTextBox.Value = Nothing
      fields.OrderCountTextBox.Value = Nothing
      fields.LocationNameTextBox.Value = Nothing
      fields.SupplierTextBox.Value = Nothing
    End If

    ' Load Screen Data
    LoadScreenData()

    ' Determine if we need to abort the screen
    If _cfg.IsAbortAndClose Then

      ' Reset Flags
      WFSV.IsSuppressEvents = False

      ' Return to calling method
      Exit Sub
    End If

    ' Setup Form / Control Values
    If fields.PurchaseOrderID.HasValue Then
      ' Setup Location Filter
      fields.DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID, True)
    End If
    ' Each field follows one pattern: it takes the cache value when a purchase order is set, takes
    ' the spawn value on a first refresh without one, and otherwise keeps its value. Example: on a
    ' first refresh with no purchase order and spawn DeliveryLocationID 7, DeliveryLocationID
    ' becomes 7, which the depot-name lookup below then uses.
    If fields.PurchaseOrderID.HasValue = False AndAlso _cfg.IsInitialised = False Then _
        fields.DeliveryLocationID = _cfg.SpawnParameters.DeliveryLocationID

    If fields.PurchaseOrderID.HasValue Then
      fields.SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.SUPPLIERID, True)
    End If
    If fields.PurchaseOrderID.HasValue = False AndAlso _cfg.IsInitialised = False Then _
      fields.SupplierID = _cfg.SpawnParameters.SupplierID

    If fields.PurchaseOrderID.HasValue Then _
        fields.PurchaseOrderNoTextBox.Value = (SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERNO, True))
    If fields.PurchaseOrderID.HasValue = False AndAlso _cfg.IsInitialised = False Then _
      fields.PurchaseOrderNoTextBox.Value = _cfg.SpawnParameters.PurchaseOrderNo

    If fields.PurchaseOrderID.HasValue = False AndAlso _cfg.IsInitialised = False Then _
          fields.DeliveryFromDateTextBox.Value = _cfg.SpawnParameters.DeliveryFromDate

    If fields.PurchaseOrderID.HasValue = False AndAlso _cfg.IsInitialised = False Then _
          fields.DeliveryToDateTextBox.Value = _cfg.SpawnParameters.DeliveryToDate

    If fields.PurchaseOrderID.HasValue = False AndAlso fields.DeliveryLocationID.HasValue Then _
          fields.LocationNameTextBox.Value = RENNONOR.DataLayer.Location.Get(False, False, fields.DeliveryLocationID, False).GetSingleValue(Of String)(Silos.Location.Fields.LOCATIONNAME, True)

    If fields.PurchaseOrderID.HasValue = False AndAlso fields.SupplierID.HasValue Then _
      fields.SupplierTextBox.Value = RENNONOR.DataLayer.Supplier.Get(fields.SupplierID).GetSingleValue(Of String)(Silos.Supplier.Fields.SUPPLIERNAME, True)

    Finally
    ' Reset Flags
    WFSV.IsSuppressEvents = False
    End Try
    ' The abort path exits before this line, so IsDirty is cleared only after a full refresh.
    Me.IsDirty = False
    fields = Nothing

  End Sub

  Public Sub SetControlInitialValues ()
  End Sub

  ''' <summary>
  ''' Shows any collected messages in one box, one per line, and returns False so the save stops;
  ''' with no messages it returns True.
  ''' </summary>
  Public Function Main_PreSave () As Boolean
    ' Local Variables
    Dim fields As Fields = _cfg.Fields
    Dim errors As List(Of String) = New List(Of String)

    ' Display Errors
    If errors.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)

    ' Return False if Validation Errors or Warnings found.
    Return errors.Count = 0
  End Function

End Class

End Namespace
