' Validates filters on the delivery check-in report tab, accepting any fields argument
' unconditionally.
Namespace PurchaseOrder_DeliveryCheckIn.List
   Module TAB_DELIVERYCHECKINREPORT_FILTER_DATA
   
      Function IsValid(fields As Fields) As Boolean
         Return True
      End Function
   
   End Module
End Namespace
