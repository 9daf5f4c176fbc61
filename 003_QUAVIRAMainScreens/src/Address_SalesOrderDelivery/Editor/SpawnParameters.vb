' Carries optional address and sales order keys for a spawned screen, and raises a flag once
' either key is given a non-null value.
Namespace Address_SalesOrderDelivery.Editor
Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region " Properties "

    Public Property HasSpawnCallValue() As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property AddressID() As Integer?
        Get
            Return Me._AddressID
        End Get
        Set(ByVal Val As Integer?)
            Me._AddressID = Val
            ' Assigning Nothing never resets the flag, so it stays True after any key is set, even
            ' if both keys later go back to Nothing.
            If Val IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _AddressID As Integer? = Nothing

    Public Property SalesOrderID() As Integer?
        Get
            Return Me._SalesOrderID
        End Get
        Set(ByVal Val As Integer?)
            Me._SalesOrderID = Val
            If Val IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Private _SalesOrderID As Integer? = Nothing

#End Region

End Class
End Namespace
