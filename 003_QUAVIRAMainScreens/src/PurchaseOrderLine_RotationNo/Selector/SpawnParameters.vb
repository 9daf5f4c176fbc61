' Carries the optional values a caller passes when spawning this selector, and records whether any
' of them was supplied. Each ID setter raises HasSpawnCallValue as soon as a non-Nothing value is
' assigned. Assigning Nothing afterwards does not lower the flag, so it means at least one value
' was set at some point.
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Extensions

Namespace PurchaseOrderLine_RotationNo.Selector
    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters


#Region " TOP LEVEL VARIABLES "
        ''' <summary>
        ''' Starts False; within this class only the three ID setters below change it, and none ever
        ''' resets it.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Never assigned inside this class, so it stays False unless outside code sets it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _Main_LocationID As Integer? = Nothing
        Public Property Main_LocationID As Integer?
            Get
                Return _Main_LocationID
            End Get
            Set(value As Integer?)
                _Main_LocationID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Private _Main_ProductID As Integer? = Nothing
        Public Property Main_ProductID As Integer?
            Get
                Return _Main_ProductID
            End Get
            Set(value As Integer?)
                _Main_ProductID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
        Private _PurchaseOrderLineID As Integer? = Nothing
        Public Property PurchaseOrderLineID As Integer?
            Get
                Return _PurchaseOrderLineID
            End Get
            Set(value As Integer?)
                _PurchaseOrderLineID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

#End Region



End Class

End Namespace
