' Carries a sales order ID and a sales order line ID for spawning the editor. Both flags start
' False. Setting either ID to a non-Nothing value turns HasSpawnCallValue on, and nothing turns it
' back off, so setting an ID back to Nothing leaves it True. HasVisibleFilterSpawnCallValue is
' only ever set by the constructor.
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine_GiftVoucher.Editor

Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SalesOrderID As Integer?
    Public Property SalesOrderID As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property
    Private _SalesOrderLineID As Integer?
    Public Property SalesOrderLineID As Integer?
        Get
            Return _SalesOrderLineID
        End Get
        Set(value As Integer?)
            _SalesOrderLineID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

End Class

End Namespace
