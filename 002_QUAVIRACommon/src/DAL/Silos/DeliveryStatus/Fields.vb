' Two public, assignable strings, each set to its own name.
Namespace DAL.Silos.DeliveryStatus

    Public Module Fields

        Public DELIVERYSTATUSID As String = "DELIVERYSTATUSID"
        Public DELIVERYSTATUSNAME As String = "DELIVERYSTATUSNAME"

    End Module

End Namespace
