' Two public, assignable string fields, each initialised to its own name.
Namespace DAL.Silos.DeliveryServiceLevel

    Public Module Fields

        Public DELIVERYSERVICELEVELID As String = "DELIVERYSERVICELEVELID"
        Public DELIVERYSERVICELEVELNAME As String = "DELIVERYSERVICELEVELNAME"

    End Module

End Namespace
