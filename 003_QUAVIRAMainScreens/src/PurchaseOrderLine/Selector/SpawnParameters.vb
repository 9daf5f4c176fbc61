' Holds the values a caller passes when it opens the selector: a purchase order, a supplier and a
' line ID. Each setter raises HasSpawnCallValue when it receives a non-Nothing value, so the
' screen can tell whether it was opened with any starting value.
#Region " Imports "

Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Types
Imports CloudStreet.WinForms.Interfaces

#End Region

Namespace PurchaseOrderLine.Selector

#Region " SpawnParameters Class " 

    Public Class SpawnParameters
        Implements ISpawnParameters

#Region " CloudStreet Generated Spawn Property Variables "

        ''' <summary>
        ''' This flag only ever goes from False to True through the setters below. For example,
        ''' setting Main_SupplierID to 5 and then back to Nothing leaves it True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' None of the setters shown here changes this flag. It stays False unless it is assigned
        ''' directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _Main_PurchaseOrderID As Integer? = Nothing
        Public Property Main_PurchaseOrderID As Integer?
            Get
                Return Me._Main_PurchaseOrderID
            End Get
            Set(value As Integer?)
                Me._Main_PurchaseOrderID = value
                ' "value Is Nothing = False" evaluates (value Is Nothing) first and then compares
                ' the result to False. It is True only when a value was supplied.
                If value Is Nothing = False Then Me.HasSpawnCallValue = True
            End Set
        End Property

        Private _Main_SupplierID As Integer? = Nothing
        Public Property Main_SupplierID As Integer?
            Get
                Return Me._Main_SupplierID
            End Get
            Set(value As Integer?)
                Me._Main_SupplierID = value
                If value Is Nothing = False Then Me.HasSpawnCallValue = True
            End Set
        End Property

        Private _PurchaseOrderLineID As Integer? = Nothing
        Public Property PurchaseOrderLineID As Integer?
            Get
                Return Me._PurchaseOrderLineID
            End Get
            Set(value As Integer?)
                Me._PurchaseOrderLineID = value
                If value Is Nothing = False Then Me.HasSpawnCallValue = True
            End Set
        End Property

#End Region

    End Class

#End Region

End Namespace
