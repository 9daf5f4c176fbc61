' Carries the optional sales order and line IDs passed when the editor is spawned. Giving either
' one a value sets HasSpawnCallValue.
Imports CS = CloudStreet.WinForms

Namespace SalesOrderLine_DutyPaid.Editor
Public Class SpawnParameters
    Implements CS.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements CS.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CS.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _SalesOrderID As Integer? = Nothing
    Public Property SalesOrderID As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value
            ' This setter only ever sets the flag to True, so assigning Nothing afterwards leaves
            ' it True.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Private _SalesOrderLineID As Integer? = Nothing
    Public Property SalesOrderLineID As Integer?
        Get
            Return _SalesOrderLineID
        End Get
        Set(value As Integer?)
            _SalesOrderLineID = value
            ' Same rule as SalesOrderID: either ID alone marks the spawn call as carrying a value.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
