Namespace DAL.Silos.Address_SalesOrderDeliveryList
    Public Module Fields
        ''' <summary>
        ''' Each value equals its own name. These are shared fields, not Const, so an assignment
        ''' anywhere changes every reader.
        ''' </summary>
        Public ADDRESSID As String = "ADDRESSID"
        Public SALESORDERID As String = "SALESORDERID"
        Public SHORTADDRESS As String = "SHORTADDRESS"
    End Module
End Namespace
