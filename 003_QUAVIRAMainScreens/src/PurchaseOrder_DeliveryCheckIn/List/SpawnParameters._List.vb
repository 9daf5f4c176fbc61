' Carries optional values supplied when the delivery check-in list is opened from elsewhere,
' exposing each as a nullable property. Every setter stores its value and, when it is non-null,
' raises HasSpawnCallValue. The date, location, order number and supplier setters also raise
' HasVisibleFilterSpawnCallValue. Assigning Nothing never lowers either flag, so the flags record
' whether a value was ever supplied rather than whether one is currently set.
Imports CloudStreet.WinForms.Interfaces

Namespace PurchaseOrder_DeliveryCheckIn.List
   Public Class SpawnParameters
      Implements ISpawnParameters

      ''' <summary>
      ''' Raises only HasSpawnCallValue, never the visible-filter flag.
      ''' </summary>
      Public Property DeliveryCheckInReport_PurchaseOrderID As System.Nullable(Of Integer)
         Get
            Return _DeliveryCheckInReport_PurchaseOrderID
         End Get
         Set(value As System.Nullable(Of Integer))
            _DeliveryCheckInReport_PurchaseOrderID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
         End Set
      End Property

      Public Property DeliveryFromDate As System.Nullable(Of DateTime)
         Get
            Return _DeliveryFromDate
         End Get
         Set(value As System.Nullable(Of DateTime))
            ' For example, setting a date and then Nothing leaves the property empty while both
            ' flags stay True.
            _DeliveryFromDate = value
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
         End Set
      End Property

      Public Property DeliveryLocationID As System.Nullable(Of Integer)
         Get
            Return _DeliveryLocationID
         End Get
         Set(value As System.Nullable(Of Integer))
            _DeliveryLocationID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
         End Set
      End Property

      Public Property DeliveryToDate As System.Nullable(Of DateTime)
         Get
            Return _DeliveryToDate
         End Get
         Set(value As System.Nullable(Of DateTime))
            _DeliveryToDate = value
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
         End Set
      End Property

      ''' <summary>
      ''' Only a True value raises HasSpawnCallValue; False or Nothing leave both flags unchanged,
      ''' and this property never touches the visible-filter flag.
      ''' </summary>
      Public Property IsDeliveryCheckInReportTab As System.Nullable(Of Boolean)
         Get
            Return _IsDeliveryCheckInReportTab
         End Get
         Set(value As System.Nullable(Of Boolean))
            _IsDeliveryCheckInReportTab = value
            ' With Nothing, the equality test would itself yield Nothing, which If treats as
            ' false; the explicit IsNot check keeps that case plain.
            If value IsNot Nothing AndAlso value = True Then HasSpawnCallValue = True
         End Set
      End Property

      Public Property PurchaseOrderNo As System.Nullable(Of Integer)
         Get
            Return _PurchaseOrderNo
         End Get
         Set(value As System.Nullable(Of Integer))
            _PurchaseOrderNo = value
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
         End Set
      End Property

      Public Property SupplierID As System.Nullable(Of Integer)
         Get
            Return _SupplierID
         End Get
         Set(value As System.Nullable(Of Integer))
            _SupplierID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
         End Set
      End Property

      ''' <summary>
      ''' Satisfies ISpawnParameters; unlike the value setters, assigning it directly can also reset
      ''' the flag to False.
      ''' </summary>
      Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
         Get
            Return _HasSpawnCallValue
         End Get
         Set(value As Boolean)
            _HasSpawnCallValue = value
         End Set
      End Property

      ''' <summary>
      ''' Raised only by the date, location, order number and supplier setters.
      ''' </summary>
      Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
         Get
            Return _HasVisibleFilterSpawnCallValue
         End Get
         Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
         End Set
      End Property

      Private _HasSpawnCallValue As Boolean
      Private _HasVisibleFilterSpawnCallValue As Boolean

      Private _DeliveryCheckInReport_PurchaseOrderID As System.Nullable(Of Integer)
      Private _DeliveryFromDate As System.Nullable(Of DateTime)
      Private _DeliveryLocationID As System.Nullable(Of Integer)
      Private _DeliveryToDate As System.Nullable(Of DateTime)
      ''' <summary>
      ''' Starts as False rather than Nothing, so an unset read returns False; this initial value
      ''' bypasses the setter and so raises no flag.
      ''' </summary>
      Private _IsDeliveryCheckInReportTab As System.Nullable(Of Boolean) = False
      Private _PurchaseOrderNo As System.Nullable(Of Integer)
      Private _SupplierID As System.Nullable(Of Integer)

   End Class

End Namespace
