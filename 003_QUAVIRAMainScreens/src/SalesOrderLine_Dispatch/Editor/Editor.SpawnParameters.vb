' Carries the sales order line ID given when the editor is spawned, and raises HasSpawnCallValue
' once a real value arrives.
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine_Dispatch.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False _
            Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False _
            Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _SalesOrderLineID As Integer? = Nothing

        Public Property SalesOrderLineID As Integer?
            Get
                Return _SalesOrderLineID
            End Get
            Set(value As Integer?)
                _SalesOrderLineID = value
                ' The flag is only ever raised here, so setting Nothing later leaves it True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
