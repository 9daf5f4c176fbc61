Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrder.Details
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Starts False; within this class only the SalesOrderID setter raises it, and only when given
    ''' a value.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets this flag, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    ''' <summary>
    ''' Nothing here means no sales order ID has been supplied.
    ''' </summary>
    Private _mySalesOrderID As Integer? = Nothing
    Public Property SalesOrderID As Integer?
        Get
            Return Me._mySalesOrderID
        End Get
        Set(ByVal value As Integer?)
            Me._mySalesOrderID = value
            ' Only a value turns the flag on. Setting Nothing never resets it to False.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property
End Class
End Namespace
